Namespace Models
''' <summary>
''' Clockwise rotation of an element's content inside its box. The values are the degrees.
''' </summary>
Public Enum ElementRotation
    Rotate0 = 0
    Rotate90 = 90
    Rotate180 = 180
    Rotate270 = 270
End Enum
End Namespace
