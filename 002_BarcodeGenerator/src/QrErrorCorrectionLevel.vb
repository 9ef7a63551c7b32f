''' <summary>
''' The four QR error-correction levels, from L (lowest) to H (highest).
''' </summary>
Public Enum QrErrorCorrectionLevel
    L
    M
    Q
    H
End Enum
