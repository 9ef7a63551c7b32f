''' <summary>
''' Barcode symbologies plus Auto; SvgRenderer gives EAN/UPC, ITF-14 and GS1-128 special layouts.
''' </summary>
Public Enum BarcodeType
    Code39
    Code128
    Ean13
    Ean8
    UpcA
    UpcE
    Interleaved2Of5
    Itf14
    Codabar
    Msi
    QrCode
    Pdf417
    DataMatrix
    Aztec
    Gs1_128
    Auto
    Code93
    MaxiCode
End Enum
