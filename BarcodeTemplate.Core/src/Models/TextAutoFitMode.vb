Namespace Models
''' <summary>
''' What a text element does when its text does not fit its box.
''' </summary>
Public Enum TextAutoFitMode
    ''' <summary>Drawn at FontSizePt, wrapped and clipped to the box.</summary>
    None = 0
    ''' <summary>Kept on its lines (no wrapping) and scaled down as a whole until it fits, but
    ''' not below MinFontSizePt.</summary>
    ShrinkToFit = 1
    ''' <summary>Wrapped, and the font size is lowered step by step from FontSizePt until the
    ''' text fits, but not below MinFontSizePt.</summary>
    ReduceFontToFit = 2
End Enum
End Namespace
