''' <summary>
''' Lists barcode failure categories, with None for no error and Unknown as a catch-all.
''' </summary>
Public Enum BarcodeErrorCode
    None
    EmptyInput
    InvalidBarcodeType
    InvalidInput
    InvalidLength
    InvalidCharacter
    CheckDigitMismatch
    UnsupportedSymbology
    UnsupportedOutputFormat
    EncodingFailed
    RenderingFailed
    FileWriteFailed
    Unknown
End Enum
