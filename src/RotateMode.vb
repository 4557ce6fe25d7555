''' <summary>
''' Quarter-turn rotations whose underlying integer values equal their angle in degrees.
''' </summary>
Public Enum RotateMode
    Angle_0 = 0
    Angle_90 = 90
    Angle_180 = 180
    Angle_270 = 270
End Enum
