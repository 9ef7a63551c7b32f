' Implements IBarcodeEncoder for a type that cannot be encoded: each Encode call ignores its
' inputs and throws NotSupportedException with the message given to the constructor.
Imports System

Friend Class UnsupportedEncoder
    Implements IBarcodeEncoder

    Private ReadOnly _type As BarcodeType
    Private ReadOnly _message As String

    Public Sub New(barcodeType As BarcodeType, message As String)
        _type = barcodeType
        _message = message
    End Sub

    Public Function Encode(value As String, options As BarcodeOptions) As BarcodeResult Implements IBarcodeEncoder.Encode
        Throw New NotSupportedException(_message)
    End Function
End Class
