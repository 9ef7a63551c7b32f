Namespace Models
''' <summary>
''' Dash pattern of a line or of a rectangle's border.
''' </summary>
Public Enum LineStyle
    Solid = 0
    Dash = 1
    Dot = 2
    DashDot = 3
End Enum
End Namespace
