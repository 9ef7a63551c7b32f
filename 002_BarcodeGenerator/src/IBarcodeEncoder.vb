''' <summary>
''' Contract that turns a string and options into a BarcodeResult for rendering.
''' </summary>
Friend Interface IBarcodeEncoder
    Function Encode(value As String, options As BarcodeOptions) As BarcodeResult
End Interface
