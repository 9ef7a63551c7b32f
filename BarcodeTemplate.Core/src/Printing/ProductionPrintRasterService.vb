Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Rendering

Namespace Printing
''' <summary>
''' The label as a printer gets it: rendered at the effective head DPI of the printer's profile for
''' the mode, scaled from its top-left corner by ScalePercent, moved by the signed offsets, and
''' reduced to one bit per dot by the profile's threshold and dither mode.
''' </summary>
Public Class ProductionPrintRasterService
    Private ReadOnly _renderer As ILabelRenderer

    Public Sub New(renderer As ILabelRenderer)
        If renderer Is Nothing Then Throw New ArgumentNullException(NameOf(renderer))
        _renderer = renderer
    End Sub

    ''' <summary>
    ''' A 1 bit per pixel bitmap of the whole label at the printer's dots; the caller disposes it.
    ''' </summary>
    Public Function RenderMonochromeBitmap(template As LabelTemplate, data As LabelData, printerName As String, mode As PrinterMode) As Bitmap
        Dim profile As PrinterCalibrationProfile = EffectiveProfile(printerName, mode)
        Using colour As Bitmap = RenderCalibrated(template, data, profile)
            Return ToMonochrome(colour, profile)
        End Using
    End Function

    Friend Shared Function EffectiveProfile(printerName As String, mode As PrinterMode) As PrinterCalibrationProfile
        Return PrinterResolutionResolver.CreateEffectiveProfile(PrinterCalibrationProfileStore.LoadForPrinterSafe(printerName, mode), printerName, mode)
    End Function

    ''' <summary>
    ''' The label in colour at the profile's dots, calibrated. The content is rendered at the
    ''' horizontal DPI times the scale, so text and barcodes are drawn at their final size rather
    ''' than stretched; a different vertical DPI stretches the rows.
    ''' </summary>
    Friend Function RenderCalibrated(template As LabelTemplate, data As LabelData, profile As PrinterCalibrationProfile) As Bitmap
        If template Is Nothing Then Throw New ArgumentNullException(NameOf(template))
        Dim page As LabelPage = If(template.Page, New LabelPage())
        Dim dpiX As Integer = profile.EffectiveDpiX(page.Dpi)
        Dim dpiY As Integer = profile.EffectiveDpiY(page.Dpi)
        Dim width As Integer = Math.Max(1, UnitConverter.MmToPixels(page.WidthMm, dpiX))
        Dim height As Integer = Math.Max(1, UnitConverter.MmToPixels(page.HeightMm, dpiY))

        Using content As Bitmap = _renderer.Render(WithPage(template, template.Elements, RenderDpi(profile, page), page.BackgroundColor), data)
            Dim label As New Bitmap(width, height, PixelFormat.Format32bppArgb)
            label.SetResolution(dpiX, dpiY)
            Using g As Graphics = Graphics.FromImage(label)
                g.Clear(Color.White)
                g.InterpolationMode = InterpolationMode.NearestNeighbor
                g.PixelOffsetMode = PixelOffsetMode.Half
                Dim x As Integer = UnitConverter.MmToPixels(profile.XOffsetMm, dpiX)
                Dim y As Integer = UnitConverter.MmToPixels(profile.YOffsetMm, dpiY)
                g.DrawImage(content, New Rectangle(x, y, content.Width, CInt(Math.Round(content.Height * dpiY / CDbl(dpiX)))))
            End Using
            Return label
        End Using
    End Function

    ''' <summary>
    ''' Where RenderCalibrated puts a rectangle given in millimetres on the page, in the final dots.
    ''' </summary>
    Friend Shared Function PlaceRectangle(profile As PrinterCalibrationProfile, page As LabelPage, xMm As Decimal, yMm As Decimal, widthMm As Decimal, heightMm As Decimal) As Rectangle
        Dim dpiX As Integer = profile.EffectiveDpiX(page.Dpi)
        Dim ky As Double = profile.EffectiveDpiY(page.Dpi) / CDbl(dpiX)
        Dim r As Rectangle = UnitConverter.MmRectToPixelRect(xMm, yMm, widthMm, heightMm, RenderDpi(profile, page))
        Dim x As Integer = UnitConverter.MmToPixels(profile.XOffsetMm, dpiX)
        Dim y As Integer = UnitConverter.MmToPixels(profile.YOffsetMm, profile.EffectiveDpiY(page.Dpi))
        Return Rectangle.FromLTRB(x + r.Left, y + CInt(Math.Round(r.Top * ky)), x + r.Right, y + CInt(Math.Round(r.Bottom * ky)))
    End Function

    Friend Shared Function RenderDpi(profile As PrinterCalibrationProfile, page As LabelPage) As Integer
        Return Math.Max(1, CInt(Math.Round(profile.EffectiveDpiX(page.Dpi) * profile.ScalePercent / 100D)))
    End Function

    ''' <summary>
    ''' The template with another DPI and element list; the elements themselves are shared.
    ''' </summary>
    Friend Shared Function WithPage(template As LabelTemplate, elements As IEnumerable(Of LabelElement), dpi As Integer, backgroundColor As String) As LabelTemplate
        Dim page As LabelPage = If(template.Page, New LabelPage())
        Dim copy As New LabelTemplate() With {
            .TemplateCode = template.TemplateCode,
            .TemplateNameEn = template.TemplateNameEn,
            .TemplateNameAr = template.TemplateNameAr,
            .Page = New LabelPage() With {
                .WidthMm = page.WidthMm, .HeightMm = page.HeightMm, .Dpi = dpi,
                .PrintMarginLeftMm = page.PrintMarginLeftMm, .PrintMarginTopMm = page.PrintMarginTopMm,
                .PrintMarginRightMm = page.PrintMarginRightMm, .PrintMarginBottomMm = page.PrintMarginBottomMm,
                .RespectPrinterPrintableArea = page.RespectPrinterPrintableArea,
                .BackgroundColor = backgroundColor,
                .ShowGuideBorder = page.ShowGuideBorder, .GuideBorderThicknessDots = page.GuideBorderThicknessDots}
        }
        If elements IsNot Nothing Then copy.Elements.AddRange(elements)
        Return copy
    End Function

    Friend Shared Function ToMonochrome(source As Bitmap, profile As PrinterCalibrationProfile) As Bitmap
        Dim black As Boolean(,) = BlackDots(source, New Rectangle(0, 0, source.Width, source.Height), profile)
        Dim width As Integer = source.Width
        Dim height As Integer = source.Height
        Dim result As New Bitmap(width, height, PixelFormat.Format1bppIndexed)
        result.SetResolution(source.HorizontalResolution, source.VerticalResolution)
        Dim palette As ColorPalette = result.Palette
        palette.Entries(0) = Color.Black
        palette.Entries(1) = Color.White
        result.Palette = palette

        Dim bits As BitmapData = result.LockBits(New Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, PixelFormat.Format1bppIndexed)
        Try
            Dim stride As Integer = Math.Abs(bits.Stride)
            Dim bytes(stride * height - 1) As Byte
            ' Bit set = palette entry 1 = white; the first dot of a row is the high bit.
            For y As Integer = 0 To height - 1
                For x As Integer = 0 To width - 1
                    If Not black(y, x) Then bytes(y * stride + (x >> 3)) = bytes(y * stride + (x >> 3)) Or CByte(&H80 >> (x And 7))
                Next
            Next
            Marshal.Copy(bytes, 0, bits.Scan0, bytes.Length)
        Finally
            result.UnlockBits(bits)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' (row, column) of the area: True where the dot prints black. Transparent dots count as the
    ''' white paper. Floyd-Steinberg carries each dot's error to its right and lower neighbours.
    ''' </summary>
    Friend Shared Function BlackDots(source As Bitmap, area As Rectangle, profile As PrinterCalibrationProfile) As Boolean(,)
        area.Intersect(New Rectangle(0, 0, source.Width, source.Height))
        Dim width As Integer = Math.Max(0, area.Width)
        Dim height As Integer = Math.Max(0, area.Height)
        Dim black(height - 1, width - 1) As Boolean
        If width = 0 OrElse height = 0 Then Return black

        Dim levels(height - 1, width - 1) As Single
        Dim bits As BitmapData = source.LockBits(area, ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
        Try
            Dim stride As Integer = Math.Abs(bits.Stride)
            Dim bytes(stride * height - 1) As Byte
            Marshal.Copy(bits.Scan0, bytes, 0, bytes.Length)
            For y As Integer = 0 To height - 1
                For x As Integer = 0 To width - 1
                    Dim i As Integer = y * stride + x * 4
                    Dim alpha As Single = bytes(i + 3) / 255.0F
                    levels(y, x) = alpha * (0.114F * bytes(i) + 0.587F * bytes(i + 1) + 0.299F * bytes(i + 2)) + (1 - alpha) * 255
                Next
            Next
        Finally
            source.UnlockBits(bits)
        End Try

        Dim threshold As Single = profile.MonochromeThreshold
        Dim diffuse As Boolean = profile.DitherMode = MonochromeDitherMode.FloydSteinberg
        For y As Integer = 0 To height - 1
            For x As Integer = 0 To width - 1
                Dim level As Single = levels(y, x)
                black(y, x) = level < threshold
                If Not diffuse Then Continue For
                Dim errorValue As Single = level - If(black(y, x), 0, 255)
                If x + 1 < width Then levels(y, x + 1) += errorValue * 7 / 16
                If y + 1 >= height Then Continue For
                If x > 0 Then levels(y + 1, x - 1) += errorValue * 3 / 16
                levels(y + 1, x) += errorValue * 5 / 16
                If x + 1 < width Then levels(y + 1, x + 1) += errorValue / 16
            Next
        Next
        Return black
    End Function
End Class
End Namespace
