''' <summary>
''' What the plug-in's classes share: one forwarder, the port it relays to and the latest values from
''' the game's packets.
''' </summary>
Module InternalServer
    Public UDPRelayPort As Integer
    Public DirtInternalServer As InternalEventForwarder

    Public Class SharedTelemData
        Public Shared Brake, Gear, RPM, Throttle, RawSpeed, Steering, Clutch, Laps, CurrentLapTime As Single
    End Class

    Public Class SharedMotionData
        Public Shared RearLeftWheelSpeed, RearRightWheelSpeed, FrontLeftWheelSpeed, FrontRightWheelSpeed As Single
        Public Shared RearLeftSuspensionPosition, RearRightSuspensionPosition, FrontLeftSuspensionPosition, FrontRightSuspensionPosition As Single
        Public Shared VelocityX, VelocityY, VelocityZ, RollVectorX, RollVectorY, RollVectorZ As Single
        Public Shared PitchVectorX, PitchVectorY, PitchVectorZ, LateralGForce, LongitudinalGForce As Single
    End Class
End Module
