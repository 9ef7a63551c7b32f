''' <summary>
''' Code 39 over its native set (0–9, A–Z, space and - . $ / + %), framed by "*" start/stop
''' characters. Other text is carried as a UTF-8 hex payload, which uses only native characters.
''' </summary>
Friend Class Code39Encoder
    Implements IBarcodeEncoder

    ''' <summary>
    ''' The native characters in check-value order: the mod-43 value of a character is its index.
    ''' "*" is the start/stop character and carries no value.
    ''' </summary>
    Private Const Alphabet As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ-. $/+%*"
    ''' <summary>
    ''' Widths of the nine elements per character, bar first, where n is narrow (1 module) and w is
    ''' wide (3 modules). Same order as Alphabet.
    ''' </summary>
    Private Shared ReadOnly Patterns() As String = {
        "nnnwwnwnn", "wnnwnnnnw", "nnwwnnnnw", "wnwwnnnnn", "nnnwwnnnw", "wnnwwnnnn", "nnwwwnnnn", "nnnwnnwnw", "wnnwnnwnn", "nnwwnnwnn", "wnnnnwnnw",
        "nnwnnwnnw", "wnwnnwnnn", "nnnnwwnnw", "wnnnwwnnn", "nnwnwwnnn", "nnnnnwwnw", "wnnnnwwnn", "nnwnnwwnn", "nnnnwwwnn", "wnnnnnnww", "nnwnnnnww",
        "wnwnnnnwn", "nnnnwnnww", "wnnnwnnwn", "nnwnwnnwn", "nnnnnnwww", "wnnnnnwwn", "nnwnnnwwn", "nnnnwnwwn", "wwnnnnnnw", "nwwnnnnnw", "wwwnnnnnn",
        "nwnnwnnnw", "wwnnwnnnn", "nwwnwnnnn", "nwnnnnwnw", "wwnnnnwnn", "nwwnnnwnn", "nwnwnwnnn", "nwnwnnnwn", "nwnnnwnwn", "nnnwnwnwn", "nwnnwnwnn"}

    Public Function Encode(value As String, options As BarcodeOptions) As BarcodeResult Implements IBarcodeEncoder.Encode
        If String.IsNullOrWhiteSpace(value) Then Throw New ArgumentException("Code 39 value is required.", NameOf(value))

        Dim warnings As New List(Of String)()
        ' Lowercase letters are not native: they are carried in the payload rather than uppercased,
        ' so the scanned text decodes back to the value as typed.
        Dim nativeOnly = True
        For Each ch In value
            If Alphabet.IndexOf(ch) < 0 OrElse ch = "*"c Then
                nativeOnly = False
                Exit For
            End If
        Next

        Dim data = value
        Dim encodedAsPayload = False
        If Not nativeOnly Then
            Select Case options.UnicodeMode
                Case UnicodeEncodingMode.Direct, UnicodeEncodingMode.Reject
                    Throw New ArgumentException("Code 39 cannot directly encode one or more characters. Use UnicodeMode.Auto for UTF-8 HEX payload encoding.")
                Case Else
                    data = TextNormalizer.ToUtf8HexPayload(value, "UTF8HEX-", warnings, "Code 39")
                    encodedAsPayload = True
            End Select
        End If

        ' The mod-43 check character is the sum of the character values, modulo 43. As with MSI,
        ' a payload gets none, so the scanned hex keeps its even length.
        If options.AutoCheckDigit AndAlso Not encodedAsPayload Then
            Dim sum = 0
            For Each ch In data
                sum += Alphabet.IndexOf(ch)
            Next
            data &= Alphabet(sum Mod 43)
        End If

        Dim encoded = "*" & data & "*"
        ' A single narrow space separates characters, with none after the last.
        Dim modules As New List(Of Boolean)()
        For i = 0 To encoded.Length - 1
            Dim pattern = Patterns(Alphabet.IndexOf(encoded(i)))
            For p = 0 To 8
                ModuleBuilder.AppendModules(modules, p Mod 2 = 0, If(pattern(p) = "w"c, 3, 1))
            Next
            If i < encoded.Length - 1 Then modules.Add(False)
        Next

        Return New BarcodeResult With {
            .Kind = BarcodeContentKind.Linear1D,
            .Type = BarcodeType.Code39,
            .LinearModules = modules,
            .HumanText = value,
            .EncodedText = encoded,
            .Warnings = warnings
        }
    End Function
End Class
