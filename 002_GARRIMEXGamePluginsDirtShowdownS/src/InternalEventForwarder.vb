''' <summary>
''' Receives the game's motion packets on port 10001 of this machine, the port that PreLaunchTasks
''' writes into the game's settings, and decodes each into the shared stores. When UDPRelayPort is
''' above 0, every packet also goes on unchanged to that port of this machine.
''' </summary>
Public Class InternalEventForwarder
    Const GamePort As Integer = 10001
    ' 38 little-endian 32-bit floats, sent by the game with extradata 1.
    Const PacketSize As Integer = 152

    Public sw As Stopwatch
    Public IsTelemPluginConnected As Boolean
    Public IsMotionPluginConnected As Boolean

    Private _Listener As Net.Sockets.UdpClient
    Private _Relay As New Net.Sockets.UdpClient

    Public Sub Start()
        sw.Start()
        SyncLock Me
            If _Listener IsNot Nothing Then Return
            _Listener = New Net.Sockets.UdpClient(New Net.IPEndPoint(Net.IPAddress.Loopback, GamePort))
            Dim objListener As Net.Sockets.UdpClient = _Listener
            Dim objThread As New Threading.Thread(Sub() Receive(objListener))
            objThread.IsBackground = True
            objThread.Start()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Closes the socket once neither plug-in object uses it, so that a later Start listens again.
    ''' </summary>
    Public Sub StopData()
        SyncLock Me
            If IsTelemPluginConnected Or IsMotionPluginConnected Or _Listener Is Nothing Then Return
            _Listener.Close()
            _Listener = Nothing
        End SyncLock
    End Sub

    Private Sub Receive(ByVal objListener As Net.Sockets.UdpClient)
        Dim objSender As Net.IPEndPoint = Nothing
        Try
            Do
                Dim bytData As Byte() = objListener.Receive(objSender)
                ' A shorter datagram is not a motion packet: drop it.
                If bytData.Length < PacketSize Then Continue Do
                Dim f(37) As Single
                For i As Integer = 0 To 37
                    f(i) = BitConverter.ToSingle(bytData, i * 4)
                Next

                SharedTelemData.CurrentLapTime = f(1)
                SharedTelemData.RawSpeed = f(7)
                SharedTelemData.Throttle = f(29)
                SharedTelemData.Steering = f(30)
                SharedTelemData.Brake = f(31)
                SharedTelemData.Clutch = f(32)
                SharedTelemData.Gear = f(33)
                SharedTelemData.Laps = f(36)
                ' The game sends the engine rate as RPM divided by 10.
                SharedTelemData.RPM = f(37) * 10

                SharedMotionData.VelocityX = f(8)
                SharedMotionData.VelocityY = f(9)
                SharedMotionData.VelocityZ = f(10)
                SharedMotionData.RollVectorX = f(11)
                SharedMotionData.RollVectorY = f(12)
                SharedMotionData.RollVectorZ = f(13)
                SharedMotionData.PitchVectorX = f(14)
                SharedMotionData.PitchVectorY = f(15)
                SharedMotionData.PitchVectorZ = f(16)
                SharedMotionData.RearLeftSuspensionPosition = f(17)
                SharedMotionData.RearRightSuspensionPosition = f(18)
                SharedMotionData.FrontLeftSuspensionPosition = f(19)
                SharedMotionData.FrontRightSuspensionPosition = f(20)
                SharedMotionData.RearLeftWheelSpeed = f(25)
                SharedMotionData.RearRightWheelSpeed = f(26)
                SharedMotionData.FrontLeftWheelSpeed = f(27)
                SharedMotionData.FrontRightWheelSpeed = f(28)
                SharedMotionData.LateralGForce = f(34)
                SharedMotionData.LongitudinalGForce = f(35)

                If UDPRelayPort > 0 Then _Relay.Send(bytData, bytData.Length, "127.0.0.1", UDPRelayPort)
            Loop
        Catch ex As Exception
            ' StopData closed the socket.
        End Try
    End Sub
End Class
