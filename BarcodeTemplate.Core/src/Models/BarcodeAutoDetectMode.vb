Namespace Models
''' <summary>
''' Lets a barcode element pick its symbology from the resolved value. The element's Symbology is
''' the fallback when the value fits no rule.
''' </summary>
Public Enum BarcodeAutoDetectMode
    ''' <summary>Always the element's Symbology.</summary>
    Off = 0
    ''' <summary>Digits only with a valid check digit: 8 gives EAN-8, 12 UPC-A, 13 EAN-13 and
    ''' 14 ITF-14.</summary>
    RetailNumeric = 1
    ''' <summary>The retail rules first; then text with characters outside printable ASCII gives
    ''' QR Code, and other text Code 128.</summary>
    Smart = 2
End Enum
End Namespace
