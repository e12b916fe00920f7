''' <summary>The plug-in's converter objects, handed to the host through MotionConv and TelemConv.</summary>
Public Class Dirt3ExtraData_Motion_V1
    Inherits GARRIMEX.Conversions.MotionConverterBase
End Class

Public Class Dirt3Steam_Telem_V1
    Inherits GARRIMEX.Conversions.TelemConverterBase
End Class
