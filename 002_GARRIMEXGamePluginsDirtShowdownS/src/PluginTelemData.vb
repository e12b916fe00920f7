' Turns data from shared telemetry and motion records into the host's telemetry sample. Initialize
' must run first: it makes sure a forwarder exists, gives it a new stopwatch, starts it and sets
' its telemetry-connected flag. Each GetNextSample call copies the latest shared values, and
' UnInitialize clears the flag and stops the data.
Imports InSimDotNet
Imports InSimDotNet.Out
Imports GARRIMEX.GamePluginInterface.GamePluginInterface
Imports GARRIMEX.GamePluginInterface
Imports GARRIMEX.Conversions

Public Class PluginTelemData
    Inherits TelemetryData

    Dim _AutoMaxRPM As Integer = 5000

    Const ShiftLightRPMThreshold As Integer = 300

    Public Sub New()
        ' Not event driven, so values are read on each GetNextSample call.
        IsEventDriven = False
    End Sub

    Public Overrides Sub Initialize()
        'Set up the internal server and send an init command
        If (DirtInternalServer Is Nothing) Then DirtInternalServer = New InternalEventForwarder()
        DirtInternalServer.sw = New Stopwatch()
        DirtInternalServer.Start()
        DirtInternalServer.IsTelemPluginConnected = True
    End Sub

    Public Overrides Sub GetNextSample()
        ' Stamped with the local clock at read time, not a time taken from the game.
        Time = DateTime.Now
        Brake = SharedTelemData.Brake
        Gear = SharedTelemData.Gear
        RPM = SharedTelemData.RPM
        Throttle = SharedTelemData.Throttle
        RawSpeed = SharedTelemData.RawSpeed
        Steering = SharedTelemData.Steering
        Clutch = SharedTelemData.Clutch
        Laps = SharedTelemData.Laps
        CurrentLapTime = SharedTelemData.CurrentLapTime

        ' Wheel speeds and suspension come from the shared motion record, not the telemetry
        ' record.
        RawFrontLeftSpeed = SharedMotionData.FrontLeftWheelSpeed
        RawFrontRightSpeed = SharedMotionData.FrontRightWheelSpeed
        RawRearLeftSpeed = SharedMotionData.RearLeftWheelSpeed
        RawRearRightSpeed = SharedMotionData.RearRightWheelSpeed

        FrontLeftSuspensionPosition = SharedMotionData.FrontLeftSuspensionPosition
        FrontRightSuspensionPosition = SharedMotionData.FrontRightSuspensionPosition
        RearLeftSuspensionPosition = SharedMotionData.RearLeftSuspensionPosition
        RearRightSuspensionPosition = SharedMotionData.RearRightSuspensionPosition

    End Sub

    Public Overrides Sub UnInitialize()
        ' DirtInternalServer is used with no null check, so Initialize must have run first.
        DirtInternalServer.IsTelemPluginConnected = False
        DirtInternalServer.StopData()
    End Sub
End Class
