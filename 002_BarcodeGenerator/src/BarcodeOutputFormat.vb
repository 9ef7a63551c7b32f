''' <summary>
''' Output formats: SVG, PNG, BMP, PDF, or the raw module pattern.
''' </summary>
Public Enum BarcodeOutputFormat
    Svg
    Png
    Bmp
    Pdf
    RawPattern
End Enum
