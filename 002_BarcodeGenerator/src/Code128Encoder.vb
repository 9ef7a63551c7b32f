''' <summary>
''' Code 128 with the code sets chosen for the input: C for runs of digits, A where control
''' characters come first, B otherwise. Text outside ASCII is carried as a UTF-8 Base64 payload.
''' </summary>
Friend Class Code128Encoder
    Implements IBarcodeEncoder

    ''' <summary>
    ''' Adds the initial FNC1 and reports the symbol as GS1-128.
    ''' </summary>
    Private ReadOnly _gs1 As Boolean
    ''' <summary>
    ''' Bar and space widths, bar first, for codeword values 0 to 106. Every pattern is 11 modules
    ''' wide except the Stop (106), which is 13.
    ''' </summary>
    Private Shared ReadOnly Patterns() As String = {
        "212222", "222122", "222221", "121223", "121322", "131222", "122213", "122312", "132212", "221213",
        "221312", "231212", "112232", "122132", "122231", "113222", "123122", "123221", "223211", "221132",
        "221231", "213212", "223112", "312131", "311222", "321122", "321221", "312212", "322112", "322211",
        "212123", "212321", "232121", "111323", "131123", "131321", "112313", "132113", "132311", "211313",
        "231113", "231311", "112133", "112331", "132131", "113123", "113321", "133121", "313121", "211331",
        "231131", "213113", "213311", "213131", "311123", "311321", "331121", "312113", "312311", "332111",
        "314111", "221411", "431111", "111224", "111422", "121124", "121421", "141122", "141221", "112214",
        "112412", "122114", "122411", "142112", "142211", "241211", "221114", "413111", "241112", "134111",
        "111242", "121142", "121241", "114212", "124112", "124211", "411212", "421112", "421211", "212141",
        "214121", "412121", "111143", "111341", "131141", "114113", "114311", "411113", "411311", "113141",
        "114131", "311141", "411131", "211412", "211214", "211232", "2331112"}

    Private Const StartA As Integer = 103
    Friend Const StartB As Integer = 104
    Private Const StartC As Integer = 105
    Private Const CodeA As Integer = 101
    Private Const CodeB As Integer = 100
    Private Const CodeC As Integer = 99
    Friend Const Fnc1 As Integer = 102
    Friend Const StopCode As Integer = 106

    Public Sub New(Optional gs1 As Boolean = False)
        _gs1 = gs1
    End Sub

    Public Function Encode(value As String, options As BarcodeOptions) As BarcodeResult Implements IBarcodeEncoder.Encode
        If String.IsNullOrWhiteSpace(value) Then Throw New ArgumentException("Code 128 value is required.", NameOf(value))

        Dim warnings As New List(Of String)()
        ' Sets A and B together hold every ASCII character, 0 to 127.
        Dim payload = TextNormalizer.PrepareForLimitedAscii(value, Function(ch) AscW(ch) <= 127, options, "Code 128", warnings)

        Dim codewords As New List(Of Integer)()
        Dim codeSet As Integer
        If DigitRun(payload, 0) >= 4 OrElse (DigitRun(payload, 0) = payload.Length AndAlso payload.Length Mod 2 = 0) Then
            codeSet = StartC
        Else
            codeSet = ChooseAOrB(payload, 0)
        End If
        codewords.Add(codeSet)
        If _gs1 Then codewords.Add(Fnc1)

        Dim i = 0
        While i < payload.Length
            Dim run = DigitRun(payload, i)
            If codeSet = StartC Then
                If run >= 2 Then
                    codewords.Add(Integer.Parse(payload.Substring(i, 2), Globalization.CultureInfo.InvariantCulture))
                    i += 2
                    Continue While
                End If
                codeSet = ChooseAOrB(payload, i)
                codewords.Add(If(codeSet = StartA, CodeA, CodeB))
            ElseIf run >= 6 OrElse (run >= 4 AndAlso i + run = payload.Length) Then
                ' Set C pays off for 4 digits at the end or 6 in the middle. An odd run leaves
                ' its first digit in the current set.
                If run Mod 2 = 1 Then
                    codewords.Add(AscW(payload(i)) - 32)
                    i += 1
                End If
                codeSet = StartC
                codewords.Add(CodeC)
                Continue While
            End If

            Dim code = AscW(payload(i))
            If codeSet = StartA AndAlso code >= 96 Then
                codeSet = StartB
                codewords.Add(CodeB)
            ElseIf codeSet = StartB AndAlso code < 32 Then
                codeSet = StartA
                codewords.Add(CodeA)
            End If
            ' Set A maps 32–95 to 0–63 and control characters 0–31 to 64–95; set B maps 32–127
            ' to 0–95.
            codewords.Add(If(code < 32, code + 64, code - 32))
            i += 1
        End While

        ' Weighted Mod 103 over the start value and each codeword times its position. It is part
        ' of the symbology, so AutoCheckDigit does not switch it off.
        Dim checksum = codewords(0)
        For k = 1 To codewords.Count - 1
            checksum += codewords(k) * k
        Next
        codewords.Add(checksum Mod 103)
        codewords.Add(StopCode)

        Return New BarcodeResult With {
            .Kind = BarcodeContentKind.Linear1D,
            .Type = If(_gs1, BarcodeType.Gs1_128, BarcodeType.Code128),
            .LinearModules = RenderCodewords(codewords),
            .HumanText = value,
            .EncodedText = payload,
            .Warnings = warnings
        }
    End Function

    ''' <summary>
    ''' Draws the complete codeword list, start to stop, with no quiet zone.
    ''' </summary>
    Friend Shared Function RenderCodewords(codewords As List(Of Integer)) As List(Of Boolean)
        Dim modules As New List(Of Boolean)()
        For Each codeword In codewords
            Dim pattern = Patterns(codeword)
            For p = 0 To pattern.Length - 1
                ModuleBuilder.AppendModules(modules, p Mod 2 = 0, AscW(pattern(p)) - AscW("0"c))
            Next
        Next
        Return modules
    End Function

    Private Shared Function DigitRun(text As String, start As Integer) As Integer
        Dim n = 0
        While start + n < text.Length AndAlso text(start + n) >= "0"c AndAlso text(start + n) <= "9"c
            n += 1
        End While
        Return n
    End Function

    ''' <summary>
    ''' Set A when a control character comes before any lowercase letter, otherwise set B.
    ''' </summary>
    Private Shared Function ChooseAOrB(text As String, start As Integer) As Integer
        For k = start To text.Length - 1
            Dim code = AscW(text(k))
            If code < 32 Then Return StartA
            If code >= 96 Then Return StartB
        Next
        Return StartB
    End Function
End Class
