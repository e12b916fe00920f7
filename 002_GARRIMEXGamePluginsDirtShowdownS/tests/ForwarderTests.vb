' The game's port is fixed, so no two tests may run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ForwarderTests
    ''' <summary>A game packet whose float at index i is i + offset.</summary>
    Friend Shared Function Packet(ByVal offset As Single, Optional ByVal length As Integer = 152) As Byte()
        ' Example: offset 0.5 puts 37.5 at float 37, which Receive multiplies by 10 to give an RPM
        ' of 375.
        Dim bytData(length - 1) As Byte
        ' A length of 151 fills 37 floats in 148 bytes and leaves the last 3 bytes zero, short of
        ' PacketSize.
        For i As Integer = 0 To length \ 4 - 1
            BitConverter.GetBytes(i + offset).CopyTo(bytData, i * 4)
        Next
        Return bytData
    End Function

    Friend Shared Sub SendToGame(ByVal bytData As Byte())
        Using objClient As New UdpClient()
            ' This is the port that InternalEventForwarder listens on, so the datagram goes
            ' straight into Receive.
            objClient.Send(bytData, bytData.Length, "127.0.0.1", 10001)
        End Using
    End Sub

    Private Shared Function WaitForRPM(ByVal objTelem As PluginTelemData, ByVal dblRPM As Double) As Boolean
        ' Up to 100 polls 20 ms apart give the receive thread about two seconds.
        For i As Integer = 1 To 100
            objTelem.GetNextSample()
            ' Exact comparison holds because every expected value is a whole number, such as 37.5
            ' times 10.
            If objTelem.RPM = dblRPM Then Return True
            Threading.Thread.Sleep(20)
        Next
        Return False
    End Function

    <Fact>
    Public Sub PacketValuesReachBothSamplesAndShortDatagramsAreDropped()
        Dim objTelem As New PluginTelemData, objMotion As New PluginMotionData
        objTelem.Initialize()
        objMotion.Initialize()
        Try
            SendToGame(Packet(0.5))
            Assert.True(WaitForRPM(objTelem, 375))
            objMotion.GetNextSample()
            Assert.Equal({31.5, 34, 29.5, 7.5, 30.5, 32.5, 36, 1.5}, {objTelem.Brake, objTelem.Gear, objTelem.Throttle, objTelem.RawSpeed, objTelem.Steering, objTelem.Clutch, objTelem.Laps, objTelem.CurrentLapTime})
            Assert.Equal({25.5, 26.5, 27.5, 28.5}, {objTelem.RawRearLeftSpeed, objTelem.RawRearRightSpeed, objTelem.RawFrontLeftSpeed, objTelem.RawFrontRightSpeed})
            Assert.Equal({17.5, 18.5, 19.5, 20.5}, {objTelem.RearLeftSuspensionPosition, objTelem.RearRightSuspensionPosition, objTelem.FrontLeftSuspensionPosition, objTelem.FrontRightSuspensionPosition})
            ' Each value is its index plus 0.5: VelocityX comes from float 8, LateralGForce from
            ' float 34.
            Assert.Equal({8.5, 9.5, 10.5, 11.5, 12.5, 13.5, 14.5, 15.5, 16.5, 34.5, 35.5}, {objMotion.VelocityX, objMotion.VelocityY, objMotion.VelocityZ, objMotion.RollVectorX, objMotion.RollVectorY, objMotion.RollVectorZ, objMotion.PitchVectorX, objMotion.PitchVectorY, objMotion.PitchVectorZ, objMotion.LateralGForce, objMotion.LongitudinalGForce})

            ' The 151-byte datagram is below PacketSize and is dropped, so Brake must still hold
            ' 31.5.
            SendToGame(Packet(100.5, 151))
            Threading.Thread.Sleep(300)
            objTelem.GetNextSample()
            Assert.Equal(31.5, objTelem.Brake)
            ' A full packet afterwards shows the loop survived the short one: 237.5 times 10 is
            ' 2375.
            SendToGame(Packet(200.5))
            Assert.True(WaitForRPM(objTelem, 2375))
        Finally
            ' Both must UnInitialize before StopData closes the socket, which frees port 10001 for
            ' the next test.
            objTelem.UnInitialize()
            objMotion.UnInitialize()
        End Try
    End Sub

    <Fact>
    Public Sub SocketClosesOnlyWhenBothHaveUnInitializedAndStartListensAgain()
        Dim objTelem As New PluginTelemData, objMotion As New PluginMotionData
        objTelem.Initialize()
        objMotion.Initialize()
        ' Motion is still connected, so StopData returns early and the socket keeps receiving:
        ' 337.5 times 10 is 3375.
        objTelem.UnInitialize()
        SendToGame(Packet(300.5))
        Assert.True(WaitForRPM(objTelem, 3375))

        ' Both flags are now down, so the socket closes and the 400.5 packet is never read; RPM
        ' stays 3375.
        objMotion.UnInitialize()
        SendToGame(Packet(400.5))
        Threading.Thread.Sleep(300)
        objTelem.GetNextSample()
        Assert.Equal(3375, objTelem.RPM)

        ' Start sees that _Listener is Nothing and binds the port again, so 537.5 times 10 gives
        ' 5375.
        objTelem.Initialize()
        SendToGame(Packet(500.5))
        Assert.True(WaitForRPM(objTelem, 5375))
        objTelem.UnInitialize()
    End Sub
End Class
