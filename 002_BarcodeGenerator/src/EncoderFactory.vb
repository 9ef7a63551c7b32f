' Maps a BarcodeType to a new encoder instance on every call, so no encoder object is shared
' between calls. Values without a case get an UnsupportedEncoder instead of an exception.
Option Strict On
Option Explicit On

Friend NotInheritable Class EncoderFactory
    Private Sub New()
    End Sub

    Public Shared Function Create(barcodeType As BarcodeType) As IBarcodeEncoder
        Select Case barcodeType
            Case BarcodeType.Code39
                Return New Code39Encoder()
            Case BarcodeType.Code128
                ' Code128 and Interleaved2Of5 are built with False here, while Gs1_128 and Itf14
                ' get encoder classes of their own.
                Return New Code128Encoder(False)
            Case BarcodeType.Gs1_128
                Return New Gs1128Encoder()
            Case BarcodeType.Ean13
                Return New Ean13Encoder()
            Case BarcodeType.Ean8
                Return New Ean8Encoder()
            Case BarcodeType.UpcA
                Return New UpcAEncoder()
            Case BarcodeType.UpcE
                Return New UpcEEncoder()
            Case BarcodeType.Interleaved2Of5
                Return New Interleaved2Of5Encoder(False)
            Case BarcodeType.Itf14
                Return New Itf14Encoder()
            Case BarcodeType.Codabar
                Return New CodabarEncoder()
            Case BarcodeType.Msi
                Return New MsiEncoder()
            Case BarcodeType.QrCode
                Return New QrCodeEncoder()
            Case BarcodeType.Pdf417
                Return New Pdf417Encoder()
            Case BarcodeType.DataMatrix
                Return New DataMatrixEncoder()
            Case BarcodeType.Aztec
                Return New AztecEncoder()
            ' Any enum value without a case lands here, so Create never returns Nothing.
            Case Else
                Return New UnsupportedEncoder(barcodeType, "Unsupported barcode type.")
        End Select
    End Function
End Class
