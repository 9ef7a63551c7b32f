' Encodes GS1 application-identifier text as a Code 128 symbol in subset B. Gs1Parser splits the
' bracketed input into elements, each either an FNC1 separator or literal text, and every text
' character maps to the codeword ASCII minus 32. Codewords are checksummed mod 103 and closed with
' the stop code before Code128Encoder renders them.
Imports System.Globalization

Friend Class Gs1128Encoder
    Implements IBarcodeEncoder

    Public Function Encode(value As String, options As BarcodeOptions) As BarcodeResult Implements IBarcodeEncoder.Encode
        If String.IsNullOrWhiteSpace(value) Then Throw New ArgumentException("GS1-128 value is required.", NameOf(value))

        Dim elements = Gs1Parser.ParseBracketed(value.Trim())
        Dim codewords As New List(Of Integer)()
        codewords.Add(Code128Encoder.StartB)
        codewords.Add(Code128Encoder.Fnc1) ' Initial FNC1 for GS1-128 application identifier data.

        For Each element In elements
            If element.IsFnc1 Then
                codewords.Add(Code128Encoder.Fnc1)
            Else
                For Each ch In element.Text
                    Dim code = AscW(ch)
                    ' Only codes 32..127 map to codewords 0..95, so anything outside that range is
                    ' rejected instead of producing an invalid codeword.
                    If code < 32 OrElse code > 127 Then
                        Throw New ArgumentException($"GS1-128 accepts printable ASCII data only. Character U+{code.ToString("X4", CultureInfo.InvariantCulture)} is not valid in direct GS1-128 data.")
                    End If
                    codewords.Add(code - 32)
                Next
            End If
        Next

        ' The weighted sum gives the start codeword weight 1 and every later codeword its list
        ' index, so the leading FNC1 weighs 1 and the first data character weighs 2; for example,
        ' '1' (49 becomes codeword 17) at index 2 adds 34.
        Dim checksum = codewords(0)
        For i = 1 To codewords.Count - 1
            checksum += codewords(i) * i
        Next

        ' The checksum is appended before the stop code and is excluded from its own sum.
        codewords.Add(checksum Mod 103)
        codewords.Add(Code128Encoder.StopCode)

        Return New BarcodeResult With {
            .Kind = BarcodeContentKind.Linear1D,
            .Type = BarcodeType.Gs1_128,
            .LinearModules = Code128Encoder.RenderCodewords(codewords),
            .HumanText = value,
            .EncodedText = Gs1Parser.Flatten(elements, "<FNC1>"),
            .Warnings = New List(Of String)()
        }
    End Function
End Class
