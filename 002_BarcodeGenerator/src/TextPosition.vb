''' <summary>
''' Text placement; SvgRenderer reserves no text area and draws no text for None.
''' </summary>
Public Enum TextPosition
    None
    Top
    Bottom
End Enum
