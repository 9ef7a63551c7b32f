''' <summary>
''' Checks a 14-digit GTIN-style value and draws it with Interleaved2Of5Encoder.EncodeDigits,
''' rejecting non-digits outright with no payload fallback. A 13-digit value can be completed with a
''' computed GTIN check digit, and the final check digit is verified only when ValidateInput is set.
''' </summary>
Friend Class Itf14Encoder
    Implements IBarcodeEncoder

    Public Function Encode(value As String, options As BarcodeOptions) As BarcodeResult Implements IBarcodeEncoder.Encode
        Dim digits = TextNormalizer.NormalizeDigits(If(value, String.Empty)).Trim()
        If digits.Length = 0 Then Throw New ArgumentException("ITF-14 value is required.", NameOf(value))

        For Each ch In digits
            If ch < "0"c OrElse ch > "9"c Then Throw New ArgumentException("ITF-14 accepts numeric digits only.")
        Next

        ' Only a 13-digit input with AutoCheckDigit gains a digit; any other length goes to the
        ' strict length test unchanged.
        If digits.Length = 13 AndAlso options.AutoCheckDigit Then digits &= CheckDigits.GtinCheckDigit(digits).ToString(Globalization.CultureInfo.InvariantCulture)
        If digits.Length <> 14 Then Throw New ArgumentException("ITF-14 requires 13 digits plus automatic check digit, or 14 digits including check digit.")
        ' Fourteen digits are already even, so no padding is needed before interleaving.
        If options.ValidateInput AndAlso Not CheckDigits.IsValidEanUpc(digits) Then Throw New ArgumentException("ITF-14 check digit is invalid.")

        Return New BarcodeResult With {
            .Kind = BarcodeContentKind.Linear1D,
            .Type = BarcodeType.Itf14,
            .LinearModules = Interleaved2Of5Encoder.EncodeDigits(digits),
            .HumanText = digits,
            .EncodedText = digits,
            .Warnings = New List(Of String)()
        }
    End Function
End Class
