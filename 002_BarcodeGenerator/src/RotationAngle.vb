''' <summary>
''' Quarter-turn rotations; each value counts 90-degree steps from zero.
''' </summary>
Public Enum RotationAngle
    Rotate0 = 0
    Rotate90 = 1
    Rotate180 = 2
    Rotate270 = 3
End Enum
