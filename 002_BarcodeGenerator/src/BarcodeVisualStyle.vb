''' <summary>
''' Layout presets for rendering; with Auto, SvgRenderer picks one from the barcode type.
''' </summary>
Public Enum BarcodeVisualStyle
    Auto
    ScannerSafe
    Retail
    Itf14Carton
    Gs1Label
    CompactThermal
End Enum
