Imports System.Drawing
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports BarcodeGenerator
Imports Xunit
Imports ZXing

''' <summary>
''' Round-trip tests for the generator: most render a symbol, read it back with ZXing and compare
''' the text, while others inspect SVG, PDF or raw-pattern output, or check the error code, severity
''' and callback on failing input.
''' </summary>
Public Class BarcodeGeneratorTests

    ''' <summary>
    ''' Reads PNG or BMP bytes back with ZXing. Code 39 symbols must carry a valid mod-43 check
    ''' character unless code39CheckDigit is False; the reader verifies and strips it. GS1-128
    ''' reads as "]C1" with GS (29) for each FNC1 separator.
    ''' </summary>
    Private Shared Function Decode(imageBytes As Byte(), Optional code39CheckDigit As Boolean = True) As Result
        Using stream As New MemoryStream(imageBytes), bitmap As New Bitmap(stream)
            Dim reader As New BarcodeReader()
            ' Every call uses the same reader settings except the Code 39 check flag; AssumeGS1 is
            ' what makes GS1-128 reads begin with ]C1.
            reader.Options.TryHarder = True
            reader.Options.AssumeCode39CheckDigit = code39CheckDigit
            reader.Options.AssumeGS1 = True
            ' ZXing returns Nothing when it finds no symbol, so callers that go straight to .Text
            ' fail with an exception rather than an assertion.
            Return reader.Decode(bitmap)
        End Using
    End Function

    ''' <summary>
    ''' A large canvas with no caption, so the dense symbols (long PDF417, 52x52 Data Matrix,
    ''' full-range Aztec) get more room and no text overlaps them.
    ''' </summary>
    Private Shared Function Large() As BarcodeOptions
        Return New BarcodeOptions With {.Width = 600, .Height = 600, .ShowText = False}
    End Function

    <Fact>
    Public Sub GenerateSvg_DrawsBarsAndText()
        ' For the data 590123412345 the EAN-13 weighted sum is 5+27+0+3+2+9+4+3+2+9+4+15 = 83, and
        ' 10 - 3 gives check digit 7, so the right-hand digit group printed under the bars is
        ' 123457.
        Dim response = BarcodeGenerator.GenerateSvg("590123412345", BarcodeType.Ean13)
        Assert.True(response.Success, response.ErrorInfo.Message)
        Assert.StartsWith("<svg", response.Value)
        Assert.Contains("<rect", response.Value)
        Assert.Contains(">123457</text>", response.Value)
    End Sub

    ''' <summary>
    ''' Each row is symbology, input and the text ZXing should read back. The tab is a control
    ''' character that Code 128 carries only in code set A, and the all-digit row fits code set C.
    ''' GS1 rows read as ]C1, then the AI digits, with GS after each variable-length field (10 and
    ''' 91) before the next AI.
    ''' </summary>
    <Theory>
    <InlineData(BarcodeType.Code39, "CODE 39-TEST", "CODE 39-TEST")>
    <InlineData(BarcodeType.Code128, "Code128 abc 123456", "Code128 abc 123456")>
    <InlineData(BarcodeType.Code128, "ab" & vbTab & "Cd12345678", "ab" & vbTab & "Cd12345678")>
    <InlineData(BarcodeType.Code128, "00123456", "00123456")>
    <InlineData(BarcodeType.Gs1_128, "(10)AB(21)X", "]C110AB" & ChrW(29) & "21X")>
    <InlineData(BarcodeType.Gs1_128, "(91)AB(21)X", "]C191AB" & ChrW(29) & "21X")>
    <InlineData(BarcodeType.Pdf417, "PDF417 Label; Lot #42 <ok>", "PDF417 Label; Lot #42 <ok>")>
    Public Sub GeneratePngBytes_DecodesToInput(barcodeType As BarcodeType, value As String, expected As String)
        Dim response = BarcodeGenerator.GeneratePngBytes(value, barcodeType)
        Assert.True(response.Success, response.ErrorInfo.Message)
        Dim result = Decode(response.Value)
        ' Decode gives Nothing for an unreadable image, so NotNull reports that case before the
        ' text comparison.
        Assert.NotNull(result)
        Assert.Equal(expected, result.Text)
    End Sub

    <Fact>
    Public Sub Pdf417_MixedCompactionAndUtf8_Decodes()
        ' Mixes a 20-digit run, ASCII words, two-byte and three-byte UTF-8 characters and a
        ' 300-character tail, so the PDF417 encoder must switch compaction modes and still return
        ' the exact string.
        Dim value = "Order 4711: 12345678901234567890 Straße, 東京 " & New String("x"c, 300)
        Dim response = BarcodeGenerator.GeneratePngBytes(value, BarcodeType.Pdf417, Large())
        Assert.True(response.Success, response.ErrorInfo.Message)
        Assert.Equal(value, Decode(response.Value).Text)
    End Sub

    <Fact>
    Public Sub GenerateBmpBytes_DecodesToInput()
        Dim response = BarcodeGenerator.GenerateBmpBytes("BMP-128", BarcodeType.Code128)
        Assert.True(response.Success, response.ErrorInfo.Message)
        ' A BMP file starts with the ASCII signature BM.
        Assert.Equal("BM", Encoding.ASCII.GetString(response.Value, 0, 2))
        Assert.Equal("BMP-128", Decode(response.Value).Text)
    End Sub

    <Fact>
    Public Sub GeneratePdfBytes_WritesOnePagePdf()
        Dim response = BarcodeGenerator.GeneratePdfBytes("PDF-39", BarcodeType.Code39)
        Assert.True(response.Success, response.ErrorInfo.Message)
        Dim text = Encoding.ASCII.GetString(response.Value)
        ' %PDF-1.4 is the header, " re" is the PDF rectangle operator used for drawn bars, and
        ' %%EOF ends the file, which may be followed by a newline, hence TrimEnd.
        Assert.StartsWith("%PDF-1.4", text)
        Assert.Contains(" re", text)
        Assert.EndsWith("%%EOF", text.TrimEnd())
    End Sub

    <Fact>
    Public Sub GenerateRawPattern_Pdf417RowsAreFramedAndTripled()
        Dim response = BarcodeGenerator.GenerateRawPattern("RAW", BarcodeType.Pdf417)
        Assert.True(response.Success, response.ErrorInfo.Message)
        ' One line per module row, with 1 for a dark module and 0 for a light one.
        Dim lines = response.Value.Split({Environment.NewLine}, StringSplitOptions.None)
        ' Each symbol row is emitted three times, so the line count is a multiple of three; at
        ' least 9 lines means at least three symbol rows.
        Assert.Equal(0, lines.Length Mod 3)
        Assert.True(lines.Length >= 9)
        For Each line In lines
            ' The 17-module start pattern, two 17-module row indicators and the 18-module stop
            ' pattern add up to 69, and each data column adds 17, so every width is 69 + 17n.
            Assert.StartsWith("11111111010101000", line)
            Assert.EndsWith("111111101000101001", line)
            Assert.Equal(0, (line.Length - 69) Mod 17)
        Next
        ' The first and third lines are copies of the same symbol row.
        Assert.Equal(lines(0), lines(2))
    End Sub

    <Fact>
    Public Sub Save_WritesPngAndRejectsUnknownExtension()
        ' A new folder name on each run; the test never creates it, so the first Save passes only
        ' if Save creates the directory itself.
        Dim folder = Path.Combine(Path.GetTempPath(), "bcg-tests-" & Guid.NewGuid().ToString("N"))
        Try
            Dim file = Path.Combine(folder, "label.png")
            Dim response = BarcodeGenerator.Save("SAVE128", BarcodeType.Code128, file)
            Assert.True(response.Success, response.ErrorInfo.Message)
            Assert.Equal("SAVE128", Decode(IO.File.ReadAllBytes(file)).Text)

            Dim gif = BarcodeGenerator.Save("SAVE128", BarcodeType.Code128, Path.Combine(folder, "label.gif"))
            ' The .gif path must fail with UnsupportedOutputFormat, so the extension decides which
            ' format is written.
            Assert.Equal(BarcodeErrorCode.UnsupportedOutputFormat, gif.ErrorInfo.Code)
        Finally
            ' Recursive delete in Finally removes the folder and its files even when an assertion
            ' fails.
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub Validate_AcceptsAndRejectsWithValidationSeverity()
        Assert.True(BarcodeGenerator.Validate("ABC-123", BarcodeType.Code39).Value)
        ' With AutoCheckDigit off, this 12-digit value ending in 0 is rejected with
        ' CheckDigitMismatch at Validation severity.
        Dim failed = BarcodeGenerator.Validate("590123412340", BarcodeType.Ean13, New BarcodeOptions With {.AutoCheckDigit = False})
        Assert.False(failed.Success)
        Assert.Equal(BarcodeErrorCode.CheckDigitMismatch, failed.ErrorInfo.Code)
        Assert.Equal(BarcodeErrorSeverity.Validation, failed.ErrorInfo.Severity)
    End Sub

    ''' <summary>
    ''' Text outside a symbology's set travels as a payload: Base64 in Code 128, hex in Code 39.
    ''' The scanned text decodes back to the original.
    ''' </summary>
    <Fact>
    Public Sub DecodeUtf8Base64Payload_RestoresCode128Unicode()
        ' Arabic letters are outside Code 128's set, so with default options the generator writes
        ' a UTF8B64: payload and adds a warning instead of failing.
        Dim response = BarcodeGenerator.GeneratePngBytes("مرحبا", BarcodeType.Code128)
        Assert.True(response.Success, response.ErrorInfo.Message)
        Assert.NotEmpty(response.Warnings)
        Dim scanned = Decode(response.Value).Text
        Assert.StartsWith("UTF8B64:", scanned)
        Assert.Equal("مرحبا", BarcodeGenerator.DecodeUtf8Base64Payload(scanned))
    End Sub

    <Fact>
    Public Sub DecodeUnicodePayload_RestoresCode39Unicode()
        ' é is not in Code 39's set, so the value becomes its UTF-8 bytes in hex: é is C3 A9 and 1
        ' is 31, giving UTF8HEX-C3A931.
        Dim response = BarcodeGenerator.GeneratePngBytes("é1", BarcodeType.Code39)
        Assert.True(response.Success, response.ErrorInfo.Message)
        ' The reader is told not to expect a mod-43 check character for this symbol.
        Dim scanned = Decode(response.Value, code39CheckDigit:=False).Text
        Assert.Equal("UTF8HEX-C3A931", scanned)
        Assert.Equal("é1", BarcodeGenerator.DecodeUnicodePayload(scanned))
    End Sub

    ''' <summary>
    ''' Empty input gives InvalidInput for each symbology. In Direct mode Code 39 rejects lowercase
    ''' abc and Code 128 rejects é. PDF417 accepts UTF-8 elsewhere in these tests but rejects é
    ''' under Reject.
    ''' </summary>
    <Theory>
    <InlineData(BarcodeType.Code39, "abc", UnicodeEncodingMode.Direct, BarcodeErrorCode.InvalidCharacter)>
    <InlineData(BarcodeType.Code39, "", UnicodeEncodingMode.Auto, BarcodeErrorCode.InvalidInput)>
    <InlineData(BarcodeType.Code128, "é", UnicodeEncodingMode.Direct, BarcodeErrorCode.InvalidCharacter)>
    <InlineData(BarcodeType.Code128, "", UnicodeEncodingMode.Auto, BarcodeErrorCode.InvalidInput)>
    <InlineData(BarcodeType.Pdf417, "é", UnicodeEncodingMode.Reject, BarcodeErrorCode.InvalidCharacter)>
    <InlineData(BarcodeType.Pdf417, "", UnicodeEncodingMode.Auto, BarcodeErrorCode.InvalidInput)>
    Public Sub Code39Code128Pdf417_ErrorPathsGiveTheirCodes(barcodeType As BarcodeType, value As String, mode As UnicodeEncodingMode, expected As BarcodeErrorCode)
        Dim response = BarcodeGenerator.Validate(value, barcodeType, New BarcodeOptions With {.UnicodeMode = mode})
        Assert.False(response.Success)
        Assert.Equal(expected, response.ErrorInfo.Code)
    End Sub

    <Fact>
    Public Sub Pdf417_TooMuchData_GivesInvalidLength()
        ' 1200 seeded random bytes become 1600 Base64 characters (4 per 3 bytes), and the fixed
        ' seed gives the same input on each run, so the length failure is repeatable.
        Dim bytes = New Byte(1199) {}
        Dim random As New Random(1)
        random.NextBytes(bytes)
        Dim response = BarcodeGenerator.Validate(Convert.ToBase64String(bytes), BarcodeType.Pdf417)
        Assert.Equal(BarcodeErrorCode.InvalidLength, response.ErrorInfo.Code)
    End Sub

    ''' <summary>
    ''' Codabar "+", a Data Matrix that needs 52x52 and a full-range Aztec symbol.
    ''' </summary>
    <Theory>
    <InlineData(BarcodeType.Codabar, "12+34", 1)>
    <InlineData(BarcodeType.DataMatrix, "ABCDEFGHIJ", 19)>
    <InlineData(BarcodeType.Aztec, "AZTEC FULL 123 ", 10)>
    Public Sub CodabarPlusDataMatrix52AndFullAztec_Decode(barcodeType As BarcodeType, unit As String, repeat As Integer)
        ' Repeats the unit: Data Matrix gets 10 x 19 = 190 characters and Aztec 15 x 10 = 150,
        ' while Codabar uses its unit once to cover the + character.
        Dim value = String.Concat(Enumerable.Repeat(unit, repeat))
        Dim response = BarcodeGenerator.GeneratePngBytes(value, barcodeType, Large())
        Assert.True(response.Success, response.ErrorInfo.Message)
        Assert.Equal(value, Decode(response.Value).Text)
    End Sub

    ''' <summary>
    ''' A UPC-E number system of 2, data too long for the symbol, and Save with
    ''' ThrowOnError, which must report the encoding failure once with its own code.
    ''' </summary>
    <Fact>
    Public Sub UpcETooLongDataAndSave_ErrorPathsGiveTheirCodes()
        ' UPC-E allows only number systems 0 and 1, so a leading 2 is InvalidInput, and the
        ' message names the number system.
        Dim upcE = BarcodeGenerator.GeneratePngBytes("2123456", BarcodeType.UpcE)
        Assert.Equal(BarcodeErrorCode.InvalidInput, upcE.ErrorInfo.Code)
        Assert.Contains("number system", upcE.ErrorInfo.Message)
        ' Each pair is symbology and value; GS1 AI 01 needs 14 digits and gets 13, and AI 10
        ' allows at most 20 characters and gets 21.
        For Each tooLong In {Tuple.Create(BarcodeType.QrCode, New String("A"c, 3000)), Tuple.Create(BarcodeType.Aztec, New String("A"c, 5000)),
                             Tuple.Create(BarcodeType.DataMatrix, New String("A"c, 2000)), Tuple.Create(BarcodeType.Gs1_128, "(01)0950110153000"),
                             Tuple.Create(BarcodeType.Gs1_128, "(10)" & New String("A"c, 21))}
            Assert.Equal(BarcodeErrorCode.InvalidLength, BarcodeGenerator.Validate(tooLong.Item2, tooLong.Item1).ErrorInfo.Code)
        Next

        Dim folder = Path.Combine(Path.GetTempPath(), "bcg-tests-" & Guid.NewGuid().ToString("N"))
        Dim reported As New List(Of BarcodeErrorCode)()
        Try
            ' ThrowOnError turns the failure into a BarcodeException, and OnError records each
            ' reported code, so Single proves the error was reported exactly once.
            Dim options As New BarcodeOptions With {.ThrowOnError = True, .OnError = Sub(e) reported.Add(e.Code)}
            ' The last digit is 4, but the check for 629104150021 is 3 (weighted sum 57), so the
            ' failure is a check-digit mismatch.
            Dim thrown = Assert.Throws(Of BarcodeException)(Function() BarcodeGenerator.Save("6291041500214", BarcodeType.Ean13, Path.Combine(folder, "x.png"), options))
            Assert.Equal(BarcodeErrorCode.CheckDigitMismatch, thrown.BarcodeError.Code)
            Assert.Equal(BarcodeErrorCode.CheckDigitMismatch, Assert.Single(reported))
        Finally
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub CompactThermal_TextSitsBelowTheBars()
        ' CompactThermal with Interleaved 2 of 5; the checks below work on the PNG's pixel rows.
        Dim options As New BarcodeOptions With {.VisualStyle = BarcodeVisualStyle.CompactThermal}
        Using stream As New MemoryStream(BarcodeGenerator.GeneratePngBytes("12345678", BarcodeType.Interleaved2Of5, options).Value), bitmap As New Bitmap(stream)
            Dim dark As Func(Of Integer, Integer, Boolean) = Function(x, y) bitmap.GetPixel(x, y).GetBrightness() < 0.5F
            ' A row near the top crosses only bars: its dark columns are the bars, its light ones the spaces.
            Dim bars = Enumerable.Range(0, bitmap.Width).Where(Function(x) dark(x, bitmap.Height \ 4)).ToList()
            Dim spaces = Enumerable.Range(0, bitmap.Width).Except(bars).ToList()
            Dim rows = Enumerable.Range(0, bitmap.Height)
            ' A row belongs to the bars when every bar column is dark in it, and it holds text
            ' when any space column is dark, since digits fall where bars are absent.
            Dim barRows = rows.Where(Function(y) bars.All(Function(x) dark(x, y))).ToList()
            Dim textRows = rows.Where(Function(y) spaces.Any(Function(x) dark(x, y))).ToList()
            Assert.NotEmpty(textRows)
            ' The lowest full bar row must lie above the first text row; the message prints both
            ' values on failure.
            Assert.True(barRows.Max() < textRows.Min(), barRows.Max() & " / " & textRows.Min())
        End Using
    End Sub

    <Fact>
    Public Sub Retail_TextOnTop_GuardBarsEndWithTheOtherBars()
        ' EAN-13 guard bars usually extend into the text area below; with the text on top, every
        ' bar should end at one height.
        Dim options As New BarcodeOptions With {.TextPosition = TextPosition.Top}
        Dim svg = BarcodeGenerator.GenerateSvg("590123412345", BarcodeType.Ean13, options).Value
        ' Each rect's bottom is y + height; a single distinct value means all bars end on the same
        ' line.
        Dim svgBottoms = Regex.Matches(svg, "<rect x=""\d+"" y=""(\d+)"" width=""\d+"" height=""(\d+)""").Cast(Of Match)().
            Select(Function(m) CInt(m.Groups(1).Value) + CInt(m.Groups(2).Value))
        Assert.Single(svgBottoms.Distinct())
        Using stream As New MemoryStream(BarcodeGenerator.GeneratePngBytes("590123412345", BarcodeType.Ean13, options).Value), bitmap As New Bitmap(stream)
            Dim dark As Func(Of Integer, Integer, Boolean) = Function(x, y) bitmap.GetPixel(x, y).GetBrightness() < 0.5F
            ' For each column that is dark at mid-height, take its lowest dark pixel; the PNG must
            ' also show one shared bottom edge.
            Dim pngBottoms = Enumerable.Range(0, bitmap.Width).Where(Function(x) dark(x, bitmap.Height \ 2)).
                Select(Function(x) Enumerable.Range(0, bitmap.Height).Last(Function(y) dark(x, y)))
            Assert.Single(pngBottoms.Distinct())
        End Using
    End Sub
End Class
