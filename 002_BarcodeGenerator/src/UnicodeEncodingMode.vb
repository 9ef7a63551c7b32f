''' <summary>
''' Choices for handling Unicode input, from Auto through Reject.
''' </summary>
Public Enum UnicodeEncodingMode
    Auto
    Direct
    Utf8Base64
    Reject
End Enum
