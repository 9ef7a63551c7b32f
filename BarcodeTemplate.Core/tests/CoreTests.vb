Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports BarcodeGenerator
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Rendering
Imports BarcodeTemplate.Core.Samples
Imports BarcodeTemplate.Core.Serialization
Imports Xunit
Imports ZXing

Public Class CoreTests

    ''' <summary>
    ''' With autoRotate False the reader scans the bitmap only as drawn; True also turns on rotation
    ''' and TryHarder, so a symbol turned on the label can still be found. A Nothing result means no
    ''' symbol was read, and the tests rely on that to show a barcode is turned or missing.
    ''' </summary>
    Private Shared Function Decode(bitmap As Bitmap, autoRotate As Boolean) As Result
        Dim reader As New BarcodeReader()
        reader.AutoRotate = autoRotate
        reader.Options.TryHarder = autoRotate
        Return reader.Decode(bitmap)
    End Function

    ''' <summary>
    ''' Bounds of the pixels inside area that match the test (dark ones by default).
    ''' </summary>
    Private Shared Function InkBounds(bitmap As Bitmap, area As Rectangle, Optional test As Func(Of Color, Boolean) = Nothing) As Rectangle
        ' The default test counts a pixel as ink when R+G+B is below 384, about half of the 765
        ' maximum, so (127,127,127) at 381 counts and mid grey (128,128,128) at 384 does not. CInt
        ' widens the first Byte so the sum is an Integer and cannot overflow a Byte.
        If test Is Nothing Then test = Function(c) CInt(c.R) + c.G + c.B < 384
        ' The first match overwrites all four extremes; right staying at -1 is the only sign that
        ' no pixel matched.
        Dim left = Integer.MaxValue, top = Integer.MaxValue, right = -1, bottom = -1
        ' The area is clamped to the bitmap so a box that runs past an edge cannot make GetPixel
        ' throw; Bottom and Right are exclusive, hence the -1.
        For y = Math.Max(0, area.Top) To Math.Min(bitmap.Height, area.Bottom) - 1
            For x = Math.Max(0, area.Left) To Math.Min(bitmap.Width, area.Right) - 1
                If test(bitmap.GetPixel(x, y)) Then
                    left = Math.Min(left, x) : top = Math.Min(top, y)
                    right = Math.Max(right, x) : bottom = Math.Max(bottom, y)
                End If
            Next
        Next
        ' The +1 turns the last matching pixel into an exclusive edge, so a single match at (3, 4)
        ' gives a 1 x 1 rectangle at (3, 4); no match gives Rectangle.Empty, which callers test
        ' with IsEmpty.
        Return If(right < 0, Rectangle.Empty, Rectangle.FromLTRB(left, top, right + 1, bottom + 1))
    End Function

    ''' <summary>
    ''' Elements are added in the order given, and the serializer test depends on that order
    ''' surviving a round trip.
    ''' </summary>
    Private Shared Function Page(widthMm As Decimal, heightMm As Decimal, dpi As Integer, ParamArray elements As LabelElement()) As LabelTemplate
        Dim template As New LabelTemplate() With {.Page = New LabelPage() With {.WidthMm = widthMm, .HeightMm = heightMm, .Dpi = dpi}}
        template.Elements.AddRange(elements)
        Return template
    End Function

    Private Shared Function Render(template As LabelTemplate, Optional data As LabelData = Nothing) As Bitmap
        ' When data is Nothing the default record is used, so the retail sample's barcode and both
        ' text boxes have values to draw.
        Return New BitmapLabelRenderer().Render(template, If(data, New LabelData() With {.Barcode = "6291041500213", .ProductName = "Sample Product", .Price = 1.5D, .Currency = "BD"}))
    End Function

    ''' <summary>
    ''' Base64 of a 2 x 1 PNG: a black dot, then a white one.
    ''' </summary>
    Private Shared Function BlackWhitePng() As String
        ' The PNG bytes are taken from the stream before either Using block disposes the bitmap or
        ' the stream.
        Using image As New Bitmap(2, 1), stream As New MemoryStream()
            image.SetPixel(0, 0, Color.Black) : image.SetPixel(1, 0, Color.White)
            image.Save(stream, Imaging.ImageFormat.Png)
            Return Convert.ToBase64String(stream.ToArray())
        End Using
    End Function

    ''' <summary>
    ''' Every public instance property is compared with Object.Equals, and the message names the
    ''' type, the property and both values. Page and Elements are skipped because they are objects
    ''' in their own right; the serializer test compares them with separate calls.
    ''' </summary>
    Private Shared Sub AssertSameProperties(expected As Object, actual As Object)
        For Each prop In expected.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance)
            If prop.Name = "Page" OrElse prop.Name = "Elements" Then Continue For
            Dim a = prop.GetValue(expected, Nothing), b = prop.GetValue(actual, Nothing)
            Assert.True(Equals(a, b), expected.GetType().Name & "." & prop.Name & ": " & Convert.ToString(a) & " <> " & Convert.ToString(b))
        Next
    End Sub

    <Fact>
    Public Sub Serializer_RoundTripKeepsEveryElementKindAndProperty()

        ' Each property is set away from what looks like a default, so a round trip that drops or
        ' resets any of them fails. The text holds a line break, braces, <, &, > and quotes so
        ' that escaping is also covered.
        Dim template = Page(62.5D, 40.25D, 300,
            New TextElement() With {.Name = "Title", .Xmm = 1.25D, .Ymm = 2D, .WidthMm = 30D, .HeightMm = 8.5D, .Rotation = ElementRotation.Rotate180,
                .Locked = True, .Visible = False, .TextExpression = "Line 1" & vbCrLf & "{ProductNameAr} <&> ""q""", .FontName = "Tahoma", .FontSizePt = 9.3F,
                .AutoFitMode = TextAutoFitMode.ReduceFontToFit, .MinFontSizePt = 4.1F, .MaxFontSizePt = 12.7F, .Bold = True, .Italic = True, .Underline = True,
                .TextAlign = ContentAlignment.BottomRight, .ForeColor = "#112233", .RightToLeft = True},
            New BarcodeElement() With {.Name = "EAN", .ValueExpression = "{Barcode}", .AutoDetectMode = BarcodeAutoDetectMode.Smart, .Symbology = BarcodeType.Ean13,
                .VisualStyle = BarcodeVisualStyle.Retail, .ShowText = False, .QuietZonePixels = 7, .AutoCheckDigit = False, .FontName = "Courier New", .FontSize = 6.5F,
                .Rotation = ElementRotation.Rotate90},
            New ImageElement() With {.Name = "Logo", .ImageFilePath = "logo.png", .ImageBase64 = BlackWhitePng(), .KeepAspectRatio = False,
                .FitMode = ImageFitMode.Fill, .PrintMode = ImagePrintMode.Monochrome, .InterpolationQuality = ImageInterpolationQuality.NearestNeighbor,
                .MonochromeMode = ImageMonochromeMode.Dither, .Threshold = 90, .Brightness = -20, .Contrast = 35, .Gamma = 1.8D, .Invert = True,
                .CropLeftPercent = 1.5D, .CropTopPercent = 2D, .CropRightPercent = 3D, .CropBottomPercent = 4.75D},
            New RectangleElement() With {.Name = "Frame", .BorderThicknessDots = 3, .BorderLineStyle = LineStyle.DashDot, .BorderColor = "#FF0000",
                .FillColor = "#EEEEEE", .CornerRadiusMm = 1.5D},
            New LineElement() With {.Name = "Rule", .WidthMm = 20D, .HeightMm = 0D, .ThicknessDots = 2, .LineStyle = LineStyle.Dot, .LineColor = "Blue"})
        ' The Arabic name checks that non-ASCII text keeps its characters through serialization.
        template.TemplateCode = "INV_01" : template.TemplateNameEn = "Invoice" : template.TemplateNameAr = "فاتورة"
        With template.Page
            .PrintMarginLeftMm = 1.5D : .PrintMarginTopMm = 2D : .PrintMarginRightMm = 0.25D : .PrintMarginBottomMm = 3D
            .RespectPrinterPrintableArea = True : .BackgroundColor = "#FFFFEE" : .ShowGuideBorder = True : .GuideBorderThicknessDots = 3
        End With

        Dim serializer As New XmlTemplateSerializer()
        Dim restored As LabelTemplate = serializer.Deserialize(serializer.Serialize(template))

        AssertSameProperties(template, restored)
        AssertSameProperties(template.Page, restored.Page)
        ' The element types must come back in the same order, which the index-by-index comparison
        ' below depends on.
        Assert.Equal(template.Elements.Select(Function(e) e.GetType()), restored.Elements.Select(Function(e) e.GetType()))
        For i = 0 To template.Elements.Count - 1
            AssertSameProperties(template.Elements(i), restored.Elements(i))
        Next

        ' Well-formed XML with a different root is refused with InvalidDataException and does not
        ' yield an empty template.
        Assert.Throws(Of InvalidDataException)(Function() serializer.Deserialize("<Other />"))
    End Sub

    <Fact>
    Public Sub Resolver_FillsEveryVariableWithItsFormatInAnyCulture()
        ' ExpDate is Nothing, so {ExpDate:dd/MM/yyyy} must resolve to an empty string and not to a
        ' default date.
        Dim data As New LabelData() With {.Barcode = "6291041500213", .ItemCode = "ITEM001", .ProductName = "Milk", .ProductNameAr = "حليب",
            .Price = 1.5D, .Currency = "BD", .CompanyName = "Dairy Co", .Quantity = 2D, .Weight = 0.75D, .BatchNo = "B-9",
            .ProDate = New Date(2025, 1, 2), .ExpDate = Nothing}
        ' The key is "Lot" but the expression uses {lot:0.00}, so Extra values are looked up
        ' without regard to case; 7.5 formats as 7.50.
        data.Extra("Lot") = 7.5D
        Dim expression = "{Barcode}|{ItemCode}|{ProductName}|{ProductNameAr}|{Price}|{Price:0.000}|{Currency} {Price:0.000}|{CompanyName}|" &
                         "{Quantity}|{Weight}|{BatchNo}|{ProDate:dd/MM/yyyy}|{ProDate:yyyy-MM}|{ExpDate:dd/MM/yyyy}|{lot:0.00}|{Unknown}"

        Dim saved = Thread.CurrentThread.CurrentCulture
        Try
            ' Under de-DE the decimal separator is a comma, so the expected "1.5" and "1.500" hold
            ' only if the resolver formats numbers apart from the thread culture. The Finally
            ' block restores the culture so other tests do not run under it.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
            ' Traced: {Price} gives 1.5, {Price:0.000} gives 1.500, ProDate gives 02/01/2025 and
            ' 2025-01, the empty ExpDate leaves || and {Unknown} is kept as written.
            Assert.Equal("6291041500213|ITEM001|Milk|حليب|1.5|1.500|BD 1.500|Dairy Co|2|0.75|B-9|02/01/2025|2025-01||7.50|{Unknown}",
                         New TemplateVariableResolver().Resolve(expression, data))
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub EffectiveSymbology_DetectsFromTheValueWithSymbologyAsFallback()
        Dim retail As New BarcodeElement() With {.AutoDetectMode = BarcodeAutoDetectMode.RetailNumeric, .Symbology = BarcodeType.Code39}
        Assert.Equal(BarcodeType.Ean13, retail.EffectiveSymbology("6291041500213"))
        Assert.Equal(BarcodeType.UpcA, retail.EffectiveSymbology("036000291452"))
        Assert.Equal(BarcodeType.Code39, retail.EffectiveSymbology("6291041500214"))
        ' With Symbology Auto, eight digits give Ean8, ASCII with letters gives Code128 and Arabic
        ' text gives QrCode.
        Dim smart As New BarcodeElement() With {.Symbology = BarcodeType.Auto}
        Assert.Equal(BarcodeType.Ean8, smart.EffectiveSymbology("96385074"))
        Assert.Equal(BarcodeType.Code128, smart.EffectiveSymbology("ITEM-001"))
        Assert.Equal(BarcodeType.QrCode, smart.EffectiveSymbology("حليب"))
        ' An explicit Pdf417 is kept even for a value that would otherwise detect as Ean13.
        Assert.Equal(BarcodeType.Pdf417, New BarcodeElement() With {.Symbology = BarcodeType.Pdf417}.EffectiveSymbology("6291041500213"))
    End Sub

    <Fact>
    Public Sub Render_Retail50x30SampleScansAndFillsThePageDots()
        ' 50 x 30 mm at 203 dpi is 399.6 x 239.8 dots, which rounds to the asserted 400 x 240.
        Using bitmap = Render(SampleTemplateFactory.CreateRetail50x30())
            Assert.Equal(New Size(400, 240), bitmap.Size)
            Assert.Equal("6291041500213", Decode(bitmap, False).Text)
            ' The product name and the price are drawn in their own boxes.
            For Each label In SampleTemplateFactory.CreateRetail50x30().Elements.OfType(Of TextElement)()
                ' Each text element's own box is converted at 203 dpi, so ink found there proves
                ' the text is drawn inside its box and not merely somewhere on the label.
                Dim box = UnitConverter.MmRectToPixelRect(label.Xmm, label.Ymm, label.WidthMm, label.HeightMm, 203)
                Assert.False(InkBounds(bitmap, box).IsEmpty, label.Name)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Render_TextStaysInItsBoxAtItsAlignment()
        ' The element box in dots; at 203 dpi a 40 mm width is about 320 dots.
        Dim box = UnitConverter.MmRectToPixelRect(5D, 5D, 40D, 8D, 203)
        ' Each tuple holds an alignment, a RightToLeft flag and whether the ink should sit right
        ' of centre. MiddleLeft with RightToLeft on must still land left, so RightToLeft does not
        ' mirror the alignment.
        For Each c In {Tuple.Create(ContentAlignment.MiddleRight, False, True), Tuple.Create(ContentAlignment.MiddleLeft, True, False)}
            Dim text As New TextElement() With {.TextExpression = "{ProductName}", .Xmm = 5D, .Ymm = 5D, .WidthMm = 40D, .HeightMm = 8D,
                                                .FontSizePt = 10.0F, .TextAlign = c.Item1, .RightToLeft = c.Item2}
            Using bitmap = Render(Page(50D, 20D, 203, text))
                Dim ink = InkBounds(bitmap, New Rectangle(0, 0, bitmap.Width, bitmap.Height))
                Assert.False(ink.IsEmpty)
                Assert.True(box.Contains(ink), ink.ToString())
                ' The ink's left edge lies past the box centre minus half the ink width exactly
                ' when the ink's centre is right of the box centre. For a box at 40 wide 320 and
                ' ink 100 wide, the cut is 40 + 160 - 50 = 150.
                Assert.Equal(c.Item3, ink.Left > box.Left + box.Width \ 2 - ink.Width \ 2)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub Render_AutoFitKeepsLongTextWholeInsideTheBox()
        ' 30 x 6 mm at 203 dpi is about 240 x 48 dots; the 48-dot height is the one the later
        ' comment measures 20 pt against.
        Dim box = UnitConverter.MmRectToPixelRect(5D, 5D, 30D, 6D, 203)
        Dim ink As New Dictionary(Of TextAutoFitMode, Rectangle)()
        For Each mode In {TextAutoFitMode.ShrinkToFit, TextAutoFitMode.ReduceFontToFit}
            ' The maximum font equals the starting 20 pt and the minimum is 2 pt, so either fit
            ' mode has room to shrink until the text fits.
            Dim text As New TextElement() With {.TextExpression = "ABCDEFGHIJKLMNOPQRSTUVWXYZ 0123456789", .Xmm = 5D, .Ymm = 5D, .WidthMm = 30D, .HeightMm = 6D,
                                                .FontSizePt = 20.0F, .MaxFontSizePt = 20.0F, .MinFontSizePt = 2.0F, .AutoFitMode = mode, .TextAlign = ContentAlignment.MiddleCenter}
            Using bitmap = Render(Page(40D, 16D, 203, text))
                ink(mode) = InkBounds(bitmap, New Rectangle(0, 0, bitmap.Width, bitmap.Height))
            End Using
            ' 20 pt (56 dots) is taller than the 48-dot box, so the text must be fitted to stay whole inside it.
            Assert.True(ink(mode).Top > box.Top AndAlso ink(mode).Bottom < box.Bottom AndAlso ink(mode).Left >= box.Left AndAlso ink(mode).Right <= box.Right, mode.ToString() & ink(mode).ToString())
        Next
        ' ShrinkToFit keeps one line, which spans the box; ReduceFontToFit wraps to two.
        Assert.True(ink(TextAutoFitMode.ShrinkToFit).Height < box.Height \ 2 AndAlso ink(TextAutoFitMode.ShrinkToFit).Width > box.Width * 3 \ 4)
        ' A height over 1.5 times the single line's height shows that ReduceFontToFit produced a
        ' second line.
        Assert.True(ink(TextAutoFitMode.ReduceFontToFit).Height > ink(TextAutoFitMode.ShrinkToFit).Height * 3 \ 2)
    End Sub

    <Fact>
    Public Sub Render_Rotate90TurnsTheSymbolInsideItsBox()
        ' A 16 x 46 mm box is tall and narrow, so a Rotate90 symbol has to run its bars across the
        ' label to fill it.
        Dim barcode As New BarcodeElement() With {.ValueExpression = "ROT-90", .Xmm = 3D, .Ymm = 2D, .WidthMm = 16D, .HeightMm = 46D,
                                                  .Rotation = ElementRotation.Rotate90, .ShowText = False}
        Using bitmap = Render(Page(22D, 50D, 203, barcode))
            Dim box = UnitConverter.MmRectToPixelRect(3D, 2D, 16D, 46D, 203)
            ' The ink of the turned symbol must stay wholly inside the element's own box.
            Assert.True(box.Contains(InkBounds(bitmap, New Rectangle(0, 0, bitmap.Width, bitmap.Height))))
            ' The bars now run across the label, so only a rotated read finds them.
            Assert.Null(Decode(bitmap, False))
            Assert.Equal("ROT-90", Decode(bitmap, True).Text)
        End Using
    End Sub

    <Fact>
    Public Sub Render_RefusedBarcodeValueShowsAnErrorBox()
        ' Only strong red counts, so black bars and grey anti-aliasing are never taken for the
        ' error box.
        Dim isRed As Func(Of Color, Boolean) = Function(c) c.R > 200 AndAlso c.G < 80 AndAlso c.B < 80
        Dim box = UnitConverter.MmRectToPixelRect(5D, 5D, 40D, 15D, 203)
        ' "ABC" cannot be encoded as EAN-13 and must be refused; the valid 13-digit value must
        ' render and scan normally.
        For Each value In {"ABC", "6291041500213"}
            Dim barcode As New BarcodeElement() With {.ValueExpression = "{Barcode}", .Symbology = BarcodeType.Ean13, .Xmm = 5D, .Ymm = 5D, .WidthMm = 40D, .HeightMm = 15D}
            Using bitmap = Render(Page(50D, 25D, 203, barcode), New LabelData() With {.Barcode = value})
                Dim refused = value <> "6291041500213"
                ' Red ink inside the element box appears exactly when the value is refused, and a
                ' refused label gives no decodable symbol.
                Assert.Equal(refused, Not InkBounds(bitmap, box, isRed).IsEmpty)
                Assert.Equal(refused, Decode(bitmap, False) Is Nothing)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub Render_ShapesAndImagesCoverTheirDots()
        ' 254 dpi gives 10 dots per millimetre.
        Dim template = Page(20D, 20D, 254,
            New LineElement() With {.Xmm = 1D, .Ymm = 2D, .WidthMm = 10D, .HeightMm = 0D, .ThicknessDots = 3},
            New RectangleElement() With {.Xmm = 12D, .Ymm = 1D, .WidthMm = 6D, .HeightMm = 6D, .BorderThicknessDots = 2, .FillColor = "#FF0000"},
            New ImageElement() With {.Xmm = 1D, .Ymm = 10D, .WidthMm = 8D, .HeightMm = 4D, .KeepAspectRatio = False, .Invert = True,
                                     .InterpolationQuality = ImageInterpolationQuality.NearestNeighbor, .ImageBase64 = BlackWhitePng()})
        Using bitmap = Render(template)
            ' Brightness below 0.3 counts as dark; pure red has brightness 0.5, so the red fill is
            ' not dark.
            Dim dark As Func(Of Integer, Integer, Boolean) = Function(x, y) bitmap.GetPixel(x, y).GetBrightness() < 0.3F
            ' The line starts at 2 mm, which is dot 20; rows 20 to 22 are dark and rows 19 and 23
            ' are not, so the 3-dot thickness grows downward from Ymm and is not centred on it.
            Assert.Equal({False, True, True, True, False}, Enumerable.Range(19, 5).Select(Function(y) dark(50, y)))
            ' The rectangle's left edge at 12 mm is dot 120, so dots 120 and 121 form the 2-dot
            ' border and dot 122 is already the non-dark fill.
            Assert.Equal({True, True, False}, Enumerable.Range(120, 3).Select(Function(x) dark(x, 40)))
            ' Dot (150, 40) is inside the fill, which must be exactly #FF0000 with no blending.
            Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb(), bitmap.GetPixel(150, 40).ToArgb())
            ' The 2 x 1 image is stretched over dots 10 to 90 with nearest neighbour, so dot 20
            ' comes from the black pixel and dot 70 from the white one. Invert swaps them, giving
            ' light at 20 and dark at 70.
            Assert.Equal({False, True}, {dark(20, 120), dark(70, 120)})
        End Using
    End Sub
End Class
