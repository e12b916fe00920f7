''' <summary>
''' The motion counterpart of PluginTelemData: not event driven, and each GetNextSample copies the
''' latest values from the shared motion store.
''' </summary>
Public Class PluginMotionData
    Inherits GARRIMEX.Conversions.MotionData

    Public Sub New()
        ' With IsEventDriven False, values reach this object only when GetNextSample copies them
        ' from the shared store.
        IsEventDriven = False
    End Sub

    Public Overrides Sub Initialize()
        ' The forwarder lives in a module field, so it is created by the first Initialize and
        ' reused by later ones.
        If (DirtInternalServer Is Nothing) Then DirtInternalServer = New InternalEventForwarder()
        ' A new Stopwatch replaces the old one on every Initialize, so Start times from zero
        ' again.
        DirtInternalServer.sw = New Stopwatch()
        DirtInternalServer.Start()
        ' UnInitialize clears this flag before calling StopData, so the socket closes only once
        ' the telemetry flag is down too.
        DirtInternalServer.IsMotionPluginConnected = True
    End Sub

    Public Overrides Sub GetNextSample()
        ' This stamps the moment of sampling, not the moment the packet arrived.
        Time = DateTime.Now
        VelocityX = SharedMotionData.VelocityX
        VelocityY = SharedMotionData.VelocityY
        VelocityZ = SharedMotionData.VelocityZ
        RollVectorX = SharedMotionData.RollVectorX
        RollVectorY = SharedMotionData.RollVectorY
        RollVectorZ = SharedMotionData.RollVectorZ
        PitchVectorX = SharedMotionData.PitchVectorX
        PitchVectorY = SharedMotionData.PitchVectorY
        PitchVectorZ = SharedMotionData.PitchVectorZ
        LateralGForce = SharedMotionData.LateralGForce
        LongitudinalGForce = SharedMotionData.LongitudinalGForce
    End Sub

    Public Overrides Sub UnInitialize()
        DirtInternalServer.IsMotionPluginConnected = False
        DirtInternalServer.StopData()
    End Sub
End Class
