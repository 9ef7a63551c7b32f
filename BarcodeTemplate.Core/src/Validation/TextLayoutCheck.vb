Imports System.Drawing.Text
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Rendering

Namespace Validation
''' <summary>
''' Measures text as BitmapLabelRenderer lays it out, to tell whether it fits its element's box,
''' and tells Arabic text apart.
''' </summary>
Friend NotInheritable Class TextLayoutCheck
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The size the text ends at when nothing larger fits: FontSizePt without auto fit, else
    ''' MinFontSizePt (or the starting size when that is smaller), as the renderer steps down.
    ''' </summary>
    Friend Shared Function SmallestSize(element As TextElement, mode As TextAutoFitMode) As Single
        Dim sizePt As Single = Math.Max(1.0F, element.FontSizePt)
        If mode = TextAutoFitMode.None Then Return sizePt
        If element.MaxFontSizePt > 0 Then sizePt = Math.Min(sizePt, element.MaxFontSizePt)
        Return Math.Min(sizePt, Math.Max(1.0F, element.MinFontSizePt))
    End Function

    ''' <summary>
    ''' True when the text at SmallestSize needs no more than the box: wrapped to its width, or on
    ''' its own lines for ShrinkToFit. At 90 and 270 degrees the box is turned.
    ''' </summary>
    Friend Shared Function Fits(element As TextElement, text As String, mode As TextAutoFitMode, dpi As Integer) As Boolean
        If String.IsNullOrEmpty(text) Then Return True
        dpi = Math.Max(1, dpi)
        Dim bounds As Rectangle = UnitConverter.MmRectToPixelRect(element.Xmm, element.Ymm, element.WidthMm, element.HeightMm, dpi)
        Dim angle As Integer = ((CInt(element.Rotation) Mod 360) + 360) Mod 360
        Dim swap As Boolean = angle = 90 OrElse angle = 270
        Dim width As Integer = If(swap, bounds.Height, bounds.Width)
        Dim height As Integer = If(swap, bounds.Width, bounds.Height)
        If width <= 0 OrElse height <= 0 Then Return False

        Dim style As FontStyle = FontStyle.Regular
        If element.Bold Then style = style Or FontStyle.Bold
        If element.Italic Then style = style Or FontStyle.Italic
        If element.Underline Then style = style Or FontStyle.Underline
        Dim sizePx As Single = Math.Max(1.0F, SmallestSize(element, mode) * dpi / 72.0F)

        Using bitmap As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bitmap), format As New StringFormat(), font As Font = CreateFont(element.FontName, sizePx, style)
            g.PageUnit = GraphicsUnit.Pixel
            g.TextRenderingHint = TextRenderingHint.AntiAliasGridFit
            format.Trimming = StringTrimming.None
            If mode = TextAutoFitMode.ShrinkToFit Then format.FormatFlags = format.FormatFlags Or StringFormatFlags.NoWrap
            If element.RightToLeft Then format.FormatFlags = format.FormatFlags Or StringFormatFlags.DirectionRightToLeft
            Dim needed As SizeF = If(mode = TextAutoFitMode.ShrinkToFit,
                                     g.MeasureString(text, font, New PointF(0, 0), format),
                                     g.MeasureString(text, font, width, format))
            Return needed.Width <= width AndAlso needed.Height <= height
        End Using
    End Function

    ''' <summary>
    ''' True when the first letter is Arabic script, as in an Arabic product name or currency.
    ''' </summary>
    Friend Shared Function StartsArabic(text As String) As Boolean
        For Each c As Char In If(text, "")
            If Char.IsLetter(c) Then
                Return (c >= ChrW(&H600) AndAlso c <= ChrW(&H6FF)) OrElse (c >= ChrW(&H750) AndAlso c <= ChrW(&H77F)) OrElse
                       (c >= ChrW(&HFB50) AndAlso c <= ChrW(&HFDFF)) OrElse (c >= ChrW(&HFE70) AndAlso c <= ChrW(&HFEFF))
            End If
        Next
        Return False
    End Function

    Private Shared Function CreateFont(fontName As String, sizePx As Single, style As FontStyle) As Font
        Try
            Return New Font(If(String.IsNullOrWhiteSpace(fontName), "Arial", fontName.Trim()), sizePx, style, GraphicsUnit.Pixel)
        Catch ex As ArgumentException
            Return New Font(FontFamily.GenericSansSerif, sizePx, style, GraphicsUnit.Pixel)
        End Try
    End Function
End Class
End Namespace
