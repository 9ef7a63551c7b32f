Imports System.IO
Imports BarcodeGenerator
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Rendering
Imports Generator = BarcodeGenerator.BarcodeGenerator

Namespace Printing
''' <summary>
''' Lays a template out in printer dots for a command language. Every element is placed where the
''' production raster puts it (ProductionPrintRasterService.PlaceRectangle). Unrotated plain-ASCII
''' text, unrotated linear barcodes the language has, solid boxes and solid lines become printer
''' commands; everything else (images, rotated elements, other text and symbologies, dashes) is
''' sent as a graphic of the element's rendered dots.
''' </summary>
Friend MustInherit Class LabelCommandWriter
    Private ReadOnly _raster As ProductionPrintRasterService
    Private ReadOnly _resolver As New TemplateVariableResolver()
    Private ReadOnly _output As New MemoryStream()
    Private _page As LabelPage

    Protected Sub New(raster As ProductionPrintRasterService, profile As PrinterCalibrationProfile)
        _raster = raster
        Me.Profile = profile
    End Sub

    Protected ReadOnly Property Profile As PrinterCalibrationProfile

    Protected ReadOnly Property DpiY As Integer
        Get
            Return Profile.EffectiveDpiY(_page.Dpi)
        End Get
    End Property

    Public Function Write(template As LabelTemplate, data As LabelData, copies As Integer) As Byte()
        _page = If(template.Page, New LabelPage())
        data = If(data, New LabelData())
        Dim width As Integer = Math.Max(1, UnitConverter.MmToPixels(_page.WidthMm, Profile.EffectiveDpiX(_page.Dpi)))
        Dim height As Integer = Math.Max(1, UnitConverter.MmToPixels(_page.HeightMm, DpiY))
        BeginLabel(width, height)
        If template.Elements IsNot Nothing Then
            For Each element As LabelElement In template.Elements
                If element Is Nothing OrElse Not element.Visible Then Continue For
                Dim rect As Rectangle = ProductionPrintRasterService.PlaceRectangle(Profile, _page, element.Xmm, element.Ymm, element.WidthMm, element.HeightMm)
                If Not WriteNative(element, rect, data) Then WriteGraphic(template, element, data, rect)
            Next
        End If
        If _page.ShowGuideBorder Then PrintBox(New Rectangle(0, 0, width, height), Math.Max(1, _page.GuideBorderThicknessDots), False, 0)
        EndLabel(Math.Max(1, copies))
        Return _output.ToArray()
    End Function

    Private Function WriteNative(element As LabelElement, rect As Rectangle, data As LabelData) As Boolean
        If element.Rotation <> ElementRotation.Rotate0 Then Return False
        If TypeOf element Is TextElement Then Return WriteText(DirectCast(element, TextElement), rect, data)
        If TypeOf element Is BarcodeElement Then Return WriteBarcode(DirectCast(element, BarcodeElement), rect, data)
        If TypeOf element Is RectangleElement Then
            Dim box As RectangleElement = DirectCast(element, RectangleElement)
            If box.BorderLineStyle <> LineStyle.Solid OrElse rect.Width <= 0 OrElse rect.Height <= 0 Then Return False
            Dim filled As Boolean = IsDark(box.FillColor)
            If Not filled AndAlso box.BorderThicknessDots <= 0 Then Return True
            Dim radius As Integer = CInt(Math.Round(UnitConverter.MmToPixels(Math.Max(0D, box.CornerRadiusMm), Profile.EffectiveDpiX(_page.Dpi)) * Profile.ScalePercent / 100D))
            Return PrintBox(rect, Math.Min(Math.Max(1, box.BorderThicknessDots), Math.Min(rect.Width, rect.Height)), filled, radius)
        End If
        If TypeOf element Is LineElement Then
            Dim line As LineElement = DirectCast(element, LineElement)
            If line.LineStyle <> LineStyle.Solid Then Return False
            PrintLine(rect, Math.Max(1, line.ThicknessDots))
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The font height in dots is the point size at the vertical DPI and scale; the auto-fit modes
    ''' lower it a dot at a time, not below MinFontSizePt, until the text fits the box.
    ''' </summary>
    Private Function WriteText(element As TextElement, rect As Rectangle, data As LabelData) As Boolean
        Dim text As String = _resolver.Resolve(element.TextExpression, data)
        If String.IsNullOrEmpty(text) Then Return True
        If element.RightToLeft OrElse text.Any(Function(c) c < " "c OrElse c > "~"c) OrElse rect.Width <= 0 OrElse rect.Height <= 0 Then Return False

        Dim sizePt As Single = element.FontSizePt
        If element.AutoFitMode <> TextAutoFitMode.None AndAlso element.MaxFontSizePt > 0 Then sizePt = Math.Min(sizePt, element.MaxFontSizePt)
        Dim heightDots As Integer = PointsToDots(sizePt)
        Dim minDots As Integer = PointsToDots(element.MinFontSizePt)
        Dim lines As Integer
        Do
            lines = If(element.AutoFitMode = TextAutoFitMode.ShrinkToFit, 1, Math.Max(1, rect.Height \ heightDots))
            If element.AutoFitMode = TextAutoFitMode.None OrElse heightDots <= minDots Then Exit Do
            If heightDots <= rect.Height AndAlso TextWidth(text, heightDots) <= rect.Width * lines Then Exit Do
            heightDots -= 1
        Loop

        Dim usedLines As Integer = Math.Max(1, Math.Min(lines, CInt(Math.Ceiling(TextWidth(text, heightDots) / CDbl(rect.Width)))))
        Dim spare As Integer = rect.Height - usedLines * heightDots
        Dim y As Integer = rect.Y
        Select Case element.TextAlign
            Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight : y += Math.Max(0, spare \ 2)
            Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight : y += Math.Max(0, spare)
        End Select
        Dim align As StringAlignment = StringAlignment.Near
        Select Case element.TextAlign
            Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter : align = StringAlignment.Center
            Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight : align = StringAlignment.Far
        End Select
        PrintText(New Rectangle(rect.X, y, rect.Width, rect.Height), lines, heightDots, align, text)
        Return True
    End Function

    ''' <summary>
    ''' The narrow bar is the widest whole number of dots at which the generator's modules fit the
    ''' box inside the quiet zones; the symbol is centred there and the human-readable line takes a
    ''' quarter more than its font height below the bars.
    ''' </summary>
    Private Function WriteBarcode(element As BarcodeElement, rect As Rectangle, data As LabelData) As Boolean
        Dim value As String = _resolver.Resolve(element.ValueExpression, data)
        Dim symbology As BarcodeType = element.EffectiveSymbology(value)
        If Not HasBarcode(symbology) Then Return False
        Dim pattern As BarcodeResponse(Of String) = Generator.GenerateRawPattern(value, symbology, New BarcodeOptions() With {.AutoCheckDigit = element.AutoCheckDigit, .ShowText = False})
        If Not pattern.Success OrElse String.IsNullOrEmpty(pattern.Value) OrElse pattern.Value.Contains(vbLf) Then Return False

        Dim modules As Integer = pattern.Value.Length
        Dim available As Integer = rect.Width - 2 * Math.Max(0, element.QuietZonePixels)
        Dim narrow As Integer = available \ modules
        Dim textDots As Integer = If(element.ShowText, PointsToDots(element.FontSize), 0)
        Dim barHeight As Integer = rect.Height - CInt(Math.Ceiling(textDots * 1.25))
        If narrow < 1 OrElse barHeight < 1 Then Return False

        ' EAN and UPC printers add the check digit themselves.
        Dim digits As Integer = If(symbology = BarcodeType.Ean13, 12, If(symbology = BarcodeType.Ean8, 7, If(symbology = BarcodeType.UpcA, 11, 0)))
        If digits > 0 AndAlso value.Length > digits Then value = value.Substring(0, digits)
        Dim x As Integer = rect.X + Math.Max(0, element.QuietZonePixels) + (available - narrow * modules) \ 2
        PrintBarcode(x, rect.Y, symbology, value, narrow, barHeight, textDots)
        Return True
    End Function

    ''' <summary>
    ''' The element alone, rendered and calibrated like the whole label, cut to its place and
    ''' reduced to black and white by the profile. A line's box is widened to its thickness.
    ''' </summary>
    Private Sub WriteGraphic(template As LabelTemplate, element As LabelElement, data As LabelData, rect As Rectangle)
        If TypeOf element Is LineElement Then
            Dim thickness As Integer = Math.Max(1, DirectCast(element, LineElement).ThicknessDots)
            rect = Rectangle.FromLTRB(rect.Left, rect.Top, Math.Max(rect.Right, rect.Left + thickness), Math.Max(rect.Bottom, rect.Top + thickness))
        End If
        Dim alone As LabelTemplate = ProductionPrintRasterService.WithPage(template, {element}, _page.Dpi, "#FFFFFF")
        alone.Page.ShowGuideBorder = False
        Dim black As Boolean(,)
        Using bitmap As Bitmap = _raster.RenderCalibrated(alone, data, Profile)
            rect.Intersect(New Rectangle(0, 0, bitmap.Width, bitmap.Height))
            black = ProductionPrintRasterService.BlackDots(bitmap, rect, Profile)
        End Using
        Dim rows As Integer = black.GetLength(0)
        Dim columns As Integer = black.GetLength(1)
        Dim bytesPerRow As Integer = (columns + 7) \ 8
        Dim bits(bytesPerRow * rows - 1) As Byte
        Dim any As Boolean = False
        For y As Integer = 0 To rows - 1
            For x As Integer = 0 To columns - 1
                If Not black(y, x) Then Continue For
                bits(y * bytesPerRow + (x >> 3)) = bits(y * bytesPerRow + (x >> 3)) Or CByte(&H80 >> (x And 7))
                any = True
            Next
        Next
        If any Then PrintGraphic(rect.X, rect.Y, bytesPerRow, rows, bits)
    End Sub

    Private Function PointsToDots(points As Single) As Integer
        Return Math.Max(1, CInt(Math.Round(points * DpiY * Profile.ScalePercent / 100D / 72D)))
    End Function

    ''' <summary>
    ''' A fill prints only when it is darker than the profile's threshold; blank is no fill.
    ''' </summary>
    Private Function IsDark(colorText As String) As Boolean
        If String.IsNullOrWhiteSpace(colorText) Then Return False
        Try
            Dim c As Color = ColorTranslator.FromHtml(colorText.Trim())
            Return c.A >= 128 AndAlso 0.299 * c.R + 0.587 * c.G + 0.114 * c.B < Profile.MonochromeThreshold
        Catch ex As Exception
            Return False
        End Try
    End Function

    Protected Shared Function Number(value As Integer) As String
        Return value.ToString(CultureInfo.InvariantCulture)
    End Function

    Protected Sub Emit(command As String)
        Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(command & vbCrLf)
        _output.Write(bytes, 0, bytes.Length)
    End Sub

    Protected Sub EmitBytes(bytes As Byte())
        _output.Write(bytes, 0, bytes.Length)
    End Sub

    Protected MustOverride Sub BeginLabel(widthDots As Integer, heightDots As Integer)
    Protected MustOverride Sub EndLabel(copies As Integer)
    Protected MustOverride Function TextWidth(text As String, heightDots As Integer) As Integer
    ''' <summary>Text in the box: its top is the first line's top, lines is the most it may wrap to.</summary>
    Protected MustOverride Sub PrintText(box As Rectangle, lines As Integer, heightDots As Integer, align As StringAlignment, text As String)
    Protected MustOverride Function HasBarcode(symbology As BarcodeType) As Boolean
    ''' <summary>Bars from (x, y); textDots 0 prints no human-readable line.</summary>
    Protected MustOverride Sub PrintBarcode(x As Integer, y As Integer, symbology As BarcodeType, value As String, narrow As Integer, barHeight As Integer, textDots As Integer)
    ''' <summary>False when the language cannot draw this box, which then goes as a graphic.</summary>
    Protected MustOverride Function PrintBox(rect As Rectangle, thickness As Integer, filled As Boolean, radiusDots As Integer) As Boolean
    ''' <summary>Height 0 is horizontal and width 0 vertical, the thickness below or right of the edge.</summary>
    Protected MustOverride Sub PrintLine(rect As Rectangle, thickness As Integer)
    ''' <summary>Rows of packed dots, high bit first, a set bit black.</summary>
    Protected MustOverride Sub PrintGraphic(x As Integer, y As Integer, bytesPerRow As Integer, rows As Integer, bits As Byte())
End Class
End Namespace
