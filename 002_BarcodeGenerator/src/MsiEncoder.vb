''' <summary>
''' Draws MSI symbols from a start pattern "110", one 12-module pattern per digit and a stop pattern
''' "1001", all appended through ModuleBuilder.AppendPattern. Non-digit input becomes a UTF-8
''' decimal-byte payload unless UnicodeMode is Direct or Reject. A check digit is appended only to
''' plain digit input when AutoCheckDigit is set, and the resulting digits serve as both the human
''' and the encoded text.
''' </summary>
Friend Class MsiEncoder
    Implements IBarcodeEncoder

    ''' <summary>
    ''' Each digit is written as four bit groups, most significant first, with "100" for a 0 bit and
    ''' "110" for a 1 bit; for example, 8 is binary 1000, giving "110" followed by three "100"
    ''' groups.
    ''' </summary>
    Private Shared ReadOnly Patterns() As String = {"100100100100", "100100100110", "100100110100", "100100110110", "100110100100", "100110100110", "100110110100", "100110110110", "110100100100", "110100100110"}

    Public Function Encode(value As String, options As BarcodeOptions) As BarcodeResult Implements IBarcodeEncoder.Encode
        Dim original = If(value, String.Empty).Trim()
        ' Emptiness is tested on the raw trimmed text before normalization, unlike the Interleaved
        ' 2 of 5 encoder, which tests afterwards.
        If original.Length = 0 Then Throw New ArgumentException("MSI value is required.", NameOf(value))

        Dim warnings As New List(Of String)()
        Dim digits = TextNormalizer.NormalizeDigits(original)
        Dim digitsOnly = True
        For Each ch In digits
            If ch < "0"c OrElse ch > "9"c Then
                digitsOnly = False
                Exit For
            End If
        Next

        Dim encodedAsPayload = False
        If Not digitsOnly Then
            Select Case options.UnicodeMode
                Case UnicodeEncodingMode.Direct, UnicodeEncodingMode.Reject
                    Throw New ArgumentException("MSI accepts numeric digits only. Use UnicodeMode.Auto for UTF-8 decimal-byte payload encoding.")
                Case Else
                    digits = TextNormalizer.ToUtf8DecimalBytePayload(original, "999", warnings, "MSI")
                    encodedAsPayload = True
            End Select
        End If

        ' The check digit comes from MsiMod10WithoutCheckDigit over the digits so far; payload
        ' text is left without one, so "1234" becomes five digits and 60 data modules.
        If options.AutoCheckDigit AndAlso Not encodedAsPayload Then digits &= CheckDigits.MsiMod10WithoutCheckDigit(digits).ToString(Globalization.CultureInfo.InvariantCulture)

        Dim modules As New List(Of Boolean)()
        ModuleBuilder.AppendPattern(modules, "110", "1"c)
        For Each ch In digits
            ' The pattern index is the character's code minus that of '0', so each character here
            ' must be a decimal digit.
            ModuleBuilder.AppendPattern(modules, Patterns(AscW(ch) - AscW("0"c)), "1"c)
        Next
        ModuleBuilder.AppendPattern(modules, "1001", "1"c)

        Return New BarcodeResult With {
            .Kind = BarcodeContentKind.Linear1D,
            .Type = BarcodeType.Msi,
            .LinearModules = modules,
            .HumanText = digits,
            .EncodedText = digits,
            .Warnings = warnings
        }
    End Function
End Class
