Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.IO
Imports System.Runtime.InteropServices
Imports BarcodeGenerator
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports Generator = BarcodeGenerator.BarcodeGenerator

Namespace Rendering
''' <summary>
''' Draws a template at its page's DPI, one bitmap pixel per printer dot. Elements are drawn in
''' list order, so Elements(0) is at the back; hidden elements are skipped. Each element's content
''' is laid out in its box and turned clockwise by its Rotation about the box centre (at 90 and
''' 270 degrees the content is laid out in the box with width and height swapped).
''' </summary>
Public Class BitmapLabelRenderer
    Implements ILabelRenderer

    ''' <summary>
    ''' One resolver serves all text and barcode elements drawn by this renderer instance.
    ''' </summary>
    Private ReadOnly _resolver As New TemplateVariableResolver()

    ''' <summary>
    ''' Builds the bitmap, clears it to the background colour, draws the visible elements and then
    ''' the optional guide border. The caller owns the returned bitmap; if drawing fails, the bitmap
    ''' is disposed and the exception is passed on.
    ''' </summary>
    Public Function Render(template As LabelTemplate, data As LabelData) As Bitmap Implements ILabelRenderer.Render
        If template Is Nothing Then Throw New ArgumentNullException(NameOf(template))
        Dim page As LabelPage = If(template.Page, New LabelPage())
        Dim dpi As Integer = Math.Max(1, page.Dpi)
        ' The size is kept at least 1 × 1 because Bitmap rejects a zero width or height.
        Dim width As Integer = Math.Max(1, UnitConverter.MmToPixels(page.WidthMm, dpi))
        Dim height As Integer = Math.Max(1, UnitConverter.MmToPixels(page.HeightMm, dpi))

        Dim bitmap As New Bitmap(width, height, PixelFormat.Format32bppArgb)
        Try
            ' Recording the DPI in the bitmap keeps its physical size equal to the page size when
            ' it is drawn or printed elsewhere.
            bitmap.SetResolution(dpi, dpi)
            Using g As Graphics = Graphics.FromImage(bitmap)
                g.PageUnit = GraphicsUnit.Pixel
                ' A blank or unreadable background colour falls back to white.
                g.Clear(ParseColor(page.BackgroundColor, Color.White))

                If template.Elements IsNot Nothing Then
                    For Each element As LabelElement In template.Elements
                        If element Is Nothing OrElse Not element.Visible Then Continue For
                        ' Without data, each element gets an empty LabelData, so the resolver
                        ' never receives Nothing.
                        DrawElement(g, element, If(data, New LabelData()), dpi)
                    Next
                End If

                If page.ShowGuideBorder Then
                    Dim thickness As Integer = Math.Max(1, page.GuideBorderThicknessDots)
                    Using pen As New Pen(Color.Black, thickness)
                        ' The pen is centred on the path, so a half-thickness inset keeps the
                        ' whole stroke on the bitmap. Example: thickness 4 on a 400-dot width
                        ' draws a path from 2 to 398 and covers dots 0 to 400.
                        g.DrawRectangle(pen, thickness / 2.0F, thickness / 2.0F, width - thickness, height - thickness)
                    End Using
                End If
            End Using
        Catch
            bitmap.Dispose()
            Throw
        End Try
        Return bitmap
    End Function

    Private Sub DrawElement(g As Graphics, element As LabelElement, data As LabelData, dpi As Integer)
        Dim bounds As Rectangle = UnitConverter.MmRectToPixelRect(element.Xmm, element.Ymm, element.WidthMm, element.HeightMm, dpi)
        ' bounds is the element's place on the page, while box starts at the origin with the
        ' content size, which is swapped for quarter turns.
        Dim box As New Rectangle(Point.Empty, ContentSize(element, dpi))

        ' Save and Restore undo the transform, clip, smoothing and interpolation settings that the
        ' draw methods change, so no element affects the next one.
        Dim state As GraphicsState = g.Save()
        Try
            ' Whole-pixel translations only, so an unrotated element keeps its exact dots.
            g.TranslateTransform(bounds.X + bounds.Width / 2.0F, bounds.Y + bounds.Height / 2.0F)
            ' Example: a 100 × 40 element at (10, 20) turned 90 degrees is laid out in a 40 × 100
            ' box. The box is moved by (-20, -50), turned about the centre (60, 40) and lands back
            ' on the page's 100 × 40 area.
            g.RotateTransform(RotationDegrees(element))
            g.TranslateTransform(-box.Width / 2.0F, -box.Height / 2.0F)
            g.SmoothingMode = SmoothingMode.None
            g.TextRenderingHint = TextRenderingHint.AntiAliasGridFit

            If TypeOf element Is TextElement Then
                DrawText(g, DirectCast(element, TextElement), data, box, dpi)
            ElseIf TypeOf element Is BarcodeElement Then
                DrawBarcode(g, DirectCast(element, BarcodeElement), data, box, dpi)
            ElseIf TypeOf element Is ImageElement Then
                DrawImage(g, DirectCast(element, ImageElement), box, dpi)
            ElseIf TypeOf element Is RectangleElement Then
                DrawRectangle(g, DirectCast(element, RectangleElement), box, dpi)
            ElseIf TypeOf element Is LineElement Then
                DrawLine(g, DirectCast(element, LineElement), box)
            End If
        Finally
            g.Restore(state)
        End Try
    End Sub

    Private Shared Function RotationDegrees(element As LabelElement) As Integer
        ' Maps any angle to 0-359; for example, -90 becomes 270 and 450 becomes 90.
        Return ((CInt(element.Rotation) Mod 360) + 360) Mod 360
    End Function

    ''' <summary>
    ''' The size in dots of the box an element's content is laid out in: its box on the page, with
    ''' width and height swapped at 90 and 270 degrees.
    ''' </summary>
    Friend Shared Function ContentSize(element As LabelElement, dpi As Integer) As Size
        Dim bounds As Rectangle = UnitConverter.MmRectToPixelRect(element.Xmm, element.Ymm, element.WidthMm, element.HeightMm, dpi)
        ' Only 90 and 270 swap the sides. Other angles, such as 45, keep the page box size and are
        ' turned inside it.
        If RotationDegrees(element) Mod 180 = 90 Then Return New Size(bounds.Height, bounds.Width)
        Return bounds.Size
    End Function

#Region "Text"

    Private Sub DrawText(g As Graphics, element As TextElement, data As LabelData, box As Rectangle, dpi As Integer)
        Dim text As String = _resolver.Resolve(element.TextExpression, data)
        ' Nothing is drawn for empty text or a box with no area.
        If String.IsNullOrEmpty(text) OrElse box.Width <= 0 OrElse box.Height <= 0 Then Return

        Using format As StringFormat = CreateTextFormat(element, element.AutoFitMode)
            Dim fits As Boolean
            ' The text is drawn at the returned size whether it fits or not; the clip below cuts
            ' off any overflow.
            Dim sizePt As Single = FitFontSize(g, text, element, element.AutoFitMode, format, box.Size, dpi, fits)
            Using font As Font = CreateFont(element.FontName, sizePt, TextStyle(element), dpi)
                Using brush As New SolidBrush(ParseColor(element.ForeColor, Color.Black))
                    ' The clip is set in the element's rotated space and is undone by
                    ' DrawElement's Restore.
                    g.SetClip(box, CombineMode.Intersect)
                    g.DrawString(text, font, brush, box, format)
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The point size the text is drawn at in the auto-fit mode, and whether it fits the box there:
    ''' wrapped to the box width, or on its own lines for ShrinkToFit. Without auto fit that is
    ''' FontSizePt; with it, the largest size from FontSizePt (at most MaxFontSizePt) down to
    ''' MinFontSizePt, in half-point steps, at which the text fits.
    ''' </summary>
    Friend Shared Function FitFontSize(g As Graphics, text As String, element As TextElement, mode As TextAutoFitMode, format As StringFormat,
                                       box As Size, dpi As Integer, ByRef fits As Boolean) As Single
        ' Example: FontSizePt 12, MaxFontSizePt 10, MinFontSizePt 6 with auto fit tries 10, 9.5, 9
        ' and so on, and stops at the first size that fits or at 6. Without auto fit, minPt equals
        ' the start size, so the loop measures only once.
        Dim sizePt As Single = Math.Max(1.0F, element.FontSizePt)
        Dim minPt As Single = sizePt
        If mode <> TextAutoFitMode.None Then
            If element.MaxFontSizePt > 0 Then sizePt = Math.Min(sizePt, element.MaxFontSizePt)
            ' minPt is never above the start size, which guarantees that the loop ends.
            minPt = Math.Min(sizePt, Math.Max(1.0F, element.MinFontSizePt))
        End If
        Do
            Using font As Font = CreateFont(element.FontName, sizePt, TextStyle(element), dpi)
                ' ShrinkToFit measures the text unbounded, because the NoWrap flag keeps its lines
                ' whole. The other modes wrap at the box width, which then mostly tests the
                ' height.
                Dim needed As SizeF = If(mode = TextAutoFitMode.ShrinkToFit, g.MeasureString(text, font, New PointF(0, 0), format), g.MeasureString(text, font, box.Width, format))
                fits = needed.Width <= box.Width AndAlso needed.Height <= box.Height
            End Using
            If fits OrElse sizePt <= minPt Then Return sizePt
            ' Math.Max makes the last step land exactly on the minimum. Example: with a minimum of
            ' 6.2, the steps go 6.5 and then 6.2, not 6.0.
            sizePt = Math.Max(minPt, sizePt - 0.5F)
        Loop
    End Function

    Private Shared Function TextStyle(element As TextElement) As FontStyle
        Dim style As FontStyle = FontStyle.Regular
        If element.Bold Then style = style Or FontStyle.Bold
        If element.Italic Then style = style Or FontStyle.Italic
        If element.Underline Then style = style Or FontStyle.Underline
        Return style
    End Function

    ''' <summary>
    ''' Right-to-left text keeps the visual alignment it asks for: Left stays on the left.
    ''' ShrinkToFit keeps the text on its own lines.
    ''' </summary>
    Friend Shared Function CreateTextFormat(element As TextElement, mode As TextAutoFitMode) As StringFormat
        Dim format As New StringFormat()
        Dim horizontal As StringAlignment = StringAlignment.Near
        ' Left-column alignments and unknown values keep Near.
        Select Case element.TextAlign
            Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                horizontal = StringAlignment.Center
            Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
                horizontal = StringAlignment.Far
        End Select
        Select Case element.TextAlign
            Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                format.LineAlignment = StringAlignment.Near
            Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                format.LineAlignment = StringAlignment.Far
            ' The middle row and unknown values are centred vertically.
            Case Else
                format.LineAlignment = StringAlignment.Center
        End Select
        If mode = TextAutoFitMode.ShrinkToFit Then format.FormatFlags = format.FormatFlags Or StringFormatFlags.NoWrap
        If element.RightToLeft Then
            format.FormatFlags = format.FormatFlags Or StringFormatFlags.DirectionRightToLeft
            ' DirectionRightToLeft reverses the meaning of Near and Far, so they are swapped to
            ' keep the requested side. Centre needs no change.
            If horizontal <> StringAlignment.Center Then horizontal = If(horizontal = StringAlignment.Near, StringAlignment.Far, StringAlignment.Near)
        End If
        format.Alignment = horizontal
        ' No trimming means overflow is never replaced by an ellipsis; only the clip hides it.
        format.Trimming = StringTrimming.None
        Return format
    End Function

    ''' <summary>
    ''' Points become dots at the page DPI; a font that is not installed falls back to the
    ''' system's sans-serif font.
    ''' </summary>
    Private Shared Function CreateFont(fontName As String, sizePt As Single, style As FontStyle, dpi As Integer) As Font
        ' Example: 10 pt at 203 dpi is 10 × 203 / 72 ≈ 28.2 pixels; sizes below one pixel are
        ' raised to 1.
        Dim sizePx As Single = Math.Max(1.0F, sizePt * dpi / 72.0F)
        Try
            ' A blank font name uses Arial.
            Return New Font(If(String.IsNullOrWhiteSpace(fontName), "Arial", fontName.Trim()), sizePx, style, GraphicsUnit.Pixel)
        Catch ex As ArgumentException
            Return New Font(FontFamily.GenericSansSerif, sizePx, style, GraphicsUnit.Pixel)
        End Try
    End Function

#End Region

#Region "Barcode"

    ''' <summary>
    ''' The generator draws the symbol at the box's exact size in dots, with the quiet zone as its
    ''' margin. A value it refuses, or a box too small for the symbol, gives an error box.
    ''' </summary>
    Private Sub DrawBarcode(g As Graphics, element As BarcodeElement, data As LabelData, box As Rectangle, dpi As Integer)
        ' Boxes with no area return before the generator is called.
        If box.Width <= 0 OrElse box.Height <= 0 Then Return
        Dim value As String = _resolver.Resolve(element.ValueExpression, data)
        ' The symbology is chosen from the resolved value, so an error box names the type that was
        ' actually tried.
        Dim symbology As BarcodeType = element.EffectiveSymbology(value)

        ' The PNG comes back at the box size in dots, so drawing it below needs no scaling.
        Dim response As BarcodeResponse(Of Byte()) = Generator.GeneratePngBytes(value, symbology, CreateBarcodeOptions(element, box.Size, dpi))
        If Not response.Success Then
            DrawErrorBox(g, box, symbology.ToString() & ": " & response.ErrorInfo.Message, dpi)
            Return
        End If

        Using stream As New MemoryStream(response.Value)
            Using symbol As Image = Image.FromStream(stream)
                ' Nearest-neighbour sampling with a half-pixel offset keeps the bar edges on whole
                ' dots, with no grey blur.
                g.InterpolationMode = InterpolationMode.NearestNeighbor
                g.PixelOffsetMode = PixelOffsetMode.Half
                g.DrawImage(symbol, box)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The options a barcode element is drawn with in a box of size dots. The generator sizes its
    ''' text in points on a 96 dpi canvas; this scale gives the element's point size at the DPI.
    ''' </summary>
    Friend Shared Function CreateBarcodeOptions(element As BarcodeElement, size As Size, dpi As Integer) As BarcodeOptions
        ' Example: FontSize 10 at 203 dpi gives Round(10 × 203 / 96) = 21.
        Return New BarcodeOptions() With {
            .Width = size.Width,
            .Height = size.Height,
            .Margin = Math.Max(0, element.QuietZonePixels),
            .ShowText = element.ShowText,
            .FontName = If(String.IsNullOrWhiteSpace(element.FontName), "Arial", element.FontName),
            .FontSize = Math.Max(1, CInt(Math.Round(Math.Max(1.0F, element.FontSize) * dpi / 96.0F))),
            .VisualStyle = element.VisualStyle,
            .AutoCheckDigit = element.AutoCheckDigit
        }
    End Function

    ''' <summary>
    ''' A red frame with a cross and the reason, so a refused value cannot pass unseen.
    ''' </summary>
    Private Shared Sub DrawErrorBox(g As Graphics, box As Rectangle, message As String, dpi As Integer)
        Using fill As New SolidBrush(Color.FromArgb(255, 235, 235))
            g.FillRectangle(fill, box)
        End Using
        Using pen As New Pen(Color.Red, 2.0F)
            ' The 2-dot pen is centred on the path, so the one-dot inset keeps the frame inside
            ' the box.
            g.DrawRectangle(pen, box.X + 1, box.Y + 1, Math.Max(1, box.Width - 2), Math.Max(1, box.Height - 2))
            g.DrawLine(pen, box.Left, box.Top, box.Right, box.Bottom)
            g.DrawLine(pen, box.Left, box.Bottom, box.Right, box.Top)
        End Using
        ' The message font is 6 pt at the page DPI, so it keeps the same physical size at any
        ' resolution.
        Using font As Font = CreateFont("Arial", 6.0F, FontStyle.Bold, dpi)
            Using brush As New SolidBrush(Color.DarkRed)
                Using format As New StringFormat() With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                    g.SetClip(box, CombineMode.Intersect)
                    g.DrawString(message, font, brush, box, format)
                End Using
            End Using
        End Using
    End Sub

#End Region

#Region "Image"

    Private Shared Sub DrawImage(g As Graphics, element As ImageElement, box As Rectangle, dpi As Integer)
        If box.Width <= 0 OrElse box.Height <= 0 Then Return
        Dim source As Bitmap
        Try
            ' Any load failure, such as bad Base64, an unreadable file or bytes that are not an
            ' image, gives an error box instead of stopping the whole label.
            source = LoadImage(element)
        Catch ex As Exception
            DrawErrorBox(g, box, "Image: " & ex.Message, dpi)
            Return
        End Try
        If source Is Nothing Then
            ' No picture yet: a grey crossed frame marks the place.
            Using pen As New Pen(Color.Gray, 1.0F) With {.DashStyle = DashStyle.Dash}
                g.DrawRectangle(pen, box.X, box.Y, Math.Max(1, box.Width - 1), Math.Max(1, box.Height - 1))
                g.DrawLine(pen, box.Left, box.Top, box.Right, box.Bottom)
                g.DrawLine(pen, box.Left, box.Bottom, box.Right, box.Top)
            End Using
            Return
        End If

        Using source
            Dim crop As Rectangle = CropRectangle(source.Size, element)
            ' The factors turn image pixels into printer dots for Center mode. Example: a 96 dpi
            ' image on a 300 dpi page gives 3.125 dots per pixel. A zero resolution is treated as
            ' 1.
            Dim target As Rectangle = PlaceImage(crop.Size, box, element, dpi / Math.Max(1.0F, source.HorizontalResolution), dpi / Math.Max(1.0F, source.VerticalResolution))
            If target.Width <= 0 OrElse target.Height <= 0 Then Return

            ' The image is processed at its final size in dots, so the colour matrix, gamma and
            ' monochrome steps work on the dots that will be printed.
            Using processed As New Bitmap(target.Width, target.Height, PixelFormat.Format32bppArgb)
                Using pg As Graphics = Graphics.FromImage(processed)
                    ' NearestNeighbor and Bilinear map directly; every other quality setting uses
                    ' HighQualityBicubic.
                    pg.InterpolationMode = If(element.InterpolationQuality = ImageInterpolationQuality.NearestNeighbor, InterpolationMode.NearestNeighbor,
                                           If(element.InterpolationQuality = ImageInterpolationQuality.Bilinear, InterpolationMode.Bilinear, InterpolationMode.HighQualityBicubic))
                    pg.PixelOffsetMode = PixelOffsetMode.Half
                    Using attributes As ImageAttributes = CreateImageAttributes(element)
                        ' Only the crop region of the source is drawn, and it is scaled to the
                        ' target size with the colour attributes applied.
                        pg.DrawImage(source, New Rectangle(0, 0, target.Width, target.Height), crop.X, crop.Y, crop.Width, crop.Height, GraphicsUnit.Pixel, attributes)
                    End Using
                End Using
                ' Thresholding after scaling means each black-or-white decision is made per
                ' printer dot.
                If element.PrintMode = ImagePrintMode.Monochrome Then ApplyMonochrome(processed, element)

                ' Fill and Center can give a target larger than the box; the clip trims whatever
                ' lies outside it.
                g.SetClip(box, CombineMode.Intersect)
                g.InterpolationMode = InterpolationMode.NearestNeighbor
                g.PixelOffsetMode = PixelOffsetMode.Half
                g.DrawImage(processed, target)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The embedded Base64 first, then the file. Nothing when the element has neither.
    ''' </summary>
    Private Shared Function LoadImage(element As ImageElement) As Bitmap
        Dim bytes As Byte() = Nothing
        ' Embedded Base64 takes priority when both sources are set.
        If Not String.IsNullOrWhiteSpace(element.ImageBase64) Then
            bytes = Convert.FromBase64String(element.ImageBase64)
        ElseIf Not String.IsNullOrWhiteSpace(element.ImageFilePath) AndAlso File.Exists(element.ImageFilePath) Then
            bytes = File.ReadAllBytes(element.ImageFilePath)
        End If
        If bytes Is Nothing Then Return Nothing

        ' A copy, so the stream can be closed at once.
        Using stream As New MemoryStream(bytes)
            Using loaded As Image = Image.FromStream(stream)
                Dim copy As New Bitmap(loaded)
                ' The resolution is copied from the loaded image, because PlaceImage's Center mode
                ' scales by it.
                copy.SetResolution(loaded.HorizontalResolution, loaded.VerticalResolution)
                Return copy
            End Using
        End Using
    End Function

    Private Shared Function CropRectangle(size As Size, element As ImageElement) As Rectangle
        Dim left As Decimal = Clamp(element.CropLeftPercent, 0D, 100D)
        Dim top As Decimal = Clamp(element.CropTopPercent, 0D, 100D)
        ' Right and bottom are clamped against what left and top leave, so opposite crops never
        ' add up to more than 100 percent.
        Dim right As Decimal = Clamp(element.CropRightPercent, 0D, 100D - left)
        Dim bottom As Decimal = Clamp(element.CropBottomPercent, 0D, 100D - top)
        Dim x As Integer = CInt(size.Width * left / 100D)
        Dim y As Integer = CInt(size.Height * top / 100D)
        ' Example: a 200 × 100 image with left 10, right 20, top 0 and bottom 50 gives the crop
        ' (20, 0, 140, 50).
        Dim w As Integer = Math.Max(1, CInt(size.Width * (100D - left - right) / 100D))
        Dim h As Integer = Math.Max(1, CInt(size.Height * (100D - top - bottom) / 100D))
        ' Math.Min keeps the start point inside the image and the width and height within its
        ' edges.
        Return New Rectangle(Math.Min(x, size.Width - 1), Math.Min(y, size.Height - 1), Math.Min(w, size.Width - x), Math.Min(h, size.Height - y))
    End Function

    Private Shared Function PlaceImage(imageSize As Size, box As Rectangle, element As ImageElement, dotsPerPixelX As Single, dotsPerPixelY As Single) As Rectangle
        ' Without KeepAspectRatio, every fit mode is treated as Stretch.
        Dim mode As ImageFitMode = If(element.KeepAspectRatio, element.FitMode, ImageFitMode.Stretch)
        Dim width As Single
        Dim height As Single
        Select Case mode
            Case ImageFitMode.Stretch
                Return box
            Case ImageFitMode.Center
                ' Center draws the image at its own physical size, converted to dots, not at the
                ' box size.
                width = imageSize.Width * dotsPerPixelX
                height = imageSize.Height * dotsPerPixelY
            Case Else
                Dim scaleX As Single = CSng(box.Width) / imageSize.Width
                Dim scaleY As Single = CSng(box.Height) / imageSize.Height
                ' Fill takes the larger scale and covers the box, with overflow clipped later;
                ' other modes take the smaller scale and show the whole image. Example: a 100 × 50
                ' image in a 200 × 200 box gives 400 × 200 for Fill and 200 × 100 otherwise.
                Dim scale As Single = If(mode = ImageFitMode.Fill, Math.Max(scaleX, scaleY), Math.Min(scaleX, scaleY))
                width = imageSize.Width * scale
                height = imageSize.Height * scale
        End Select
        Dim w As Integer = Math.Max(1, CInt(Math.Round(width)))
        Dim h As Integer = Math.Max(1, CInt(Math.Round(height)))
        ' Integer division centres the image in the box and gives a negative offset when the image
        ' is larger than the box.
        Return New Rectangle(box.X + (box.Width - w) \ 2, box.Y + (box.Height - h) \ 2, w, h)
    End Function

    ''' <summary>
    ''' One colour matrix: grey (for Grayscale and Monochrome), then contrast about mid-grey,
    ''' brightness, and inversion; gamma on top.
    ''' </summary>
    Private Shared Function CreateImageAttributes(element As ImageElement) As ImageAttributes
        ' GDI+ multiplies the row vector (r, g, b, a, 1) by the matrix, so Multiply(matrix, next)
        ' applies next after the steps already in matrix. Row 4 holds the offsets.
        Dim matrix As Single()() = IdentityMatrix()
        If element.PrintMode <> ImagePrintMode.Color Then
            Dim grey As Single()() = IdentityMatrix()
            For row As Integer = 0 To 2
                Dim weight As Single = If(row = 0, 0.299F, If(row = 1, 0.587F, 0.114F))
                For column As Integer = 0 To 2
                    ' Input channel row adds its luminance weight to every output channel, so r, g
                    ' and b each become 0.299r + 0.587g + 0.114b.
                    grey(row)(column) = weight
                Next
            Next
            matrix = Multiply(matrix, grey)
        End If

        ' Contrast -100 gives 0 (flat grey), 0 gives 1 (unchanged) and 100 gives 2.
        Dim contrast As Single = Math.Max(0.0F, (100 + Clamp(element.Contrast, -100, 100)) / 100.0F)
        Dim brightness As Single = Clamp(element.Brightness, -100, 100) / 100.0F
        Dim adjust As Single()() = IdentityMatrix()
        For i As Integer = 0 To 2
            adjust(i)(i) = contrast
            ' The offset 0.5 × (1 - contrast) keeps mid-grey fixed, since 0.5c + 0.5(1 - c) = 0.5.
            ' Brightness adds up to a full channel range either way.
            adjust(4)(i) = 0.5F * (1 - contrast) + brightness
        Next
        matrix = Multiply(matrix, adjust)

        If element.Invert Then
            Dim invert As Single()() = IdentityMatrix()
            For i As Integer = 0 To 2
                invert(i)(i) = -1
                ' A scale of -1 with an offset of 1 maps each channel c to 1 - c.
                invert(4)(i) = 1
            Next
            matrix = Multiply(matrix, invert)
        End If

        Dim attributes As New ImageAttributes()
        attributes.SetColorMatrix(New ColorMatrix(matrix))
        ' Gamma values of zero or below, and exactly 1, leave gamma unset.
        If element.Gamma > 0D AndAlso element.Gamma <> 1D Then attributes.SetGamma(CSng(element.Gamma))
        Return attributes
    End Function

    Private Shared Function IdentityMatrix() As Single()()
        Dim m(4)() As Single
        For i As Integer = 0 To 4
            m(i) = New Single(4) {}
            m(i)(i) = 1
        Next
        Return m
    End Function

    Private Shared Function Multiply(a As Single()(), b As Single()()) As Single()()
        Dim m(4)() As Single
        For i As Integer = 0 To 4
            m(i) = New Single(4) {}
            For j As Integer = 0 To 4
                For k As Integer = 0 To 4
                    ' This is a plain 5 × 5 matrix product with a on the left.
                    m(i)(j) += a(i)(k) * b(k)(j)
                Next
            Next
        Next
        Return m
    End Function

    ''' <summary>
    ''' Every dot becomes black or white, by threshold or by Floyd-Steinberg diffusion; dots that
    ''' are mostly transparent stay transparent.
    ''' </summary>
    Private Shared Sub ApplyMonochrome(bitmap As Bitmap, element As ImageElement)
        Dim area As New Rectangle(0, 0, bitmap.Width, bitmap.Height)
        Dim bits As BitmapData = bitmap.LockBits(area, ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
        Try
            ' In 32bppArgb each pixel is stored as blue, green, red, alpha, which is why the
            ' weights below run 0.114, 0.587, 0.299 over i, i+1, i+2.
            Dim stride As Integer = Math.Abs(bits.Stride)
            Dim bytes(stride * bitmap.Height - 1) As Byte
            Marshal.Copy(bits.Scan0, bytes, 0, bytes.Length)

            Dim threshold As Single = Clamp(element.Threshold, 0, 255)
            ' Levels are kept in a separate Single buffer, so diffused error can push a value
            ' outside 0-255 without being cut off before its own turn.
            Dim levels(bitmap.Width * bitmap.Height - 1) As Single
            For y As Integer = 0 To bitmap.Height - 1
                For x As Integer = 0 To bitmap.Width - 1
                    Dim i As Integer = y * stride + x * 4
                    levels(y * bitmap.Width + x) = 0.114F * bytes(i) + 0.587F * bytes(i + 1) + 0.299F * bytes(i + 2)
                Next
            Next

            Dim diffuse As Boolean = element.MonochromeMode = ImageMonochromeMode.Dither
            For y As Integer = 0 To bitmap.Height - 1
                For x As Integer = 0 To bitmap.Width - 1
                    Dim i As Integer = y * stride + x * 4
                    Dim level As Single = levels(y * bitmap.Width + x)
                    ' Example: with threshold 128, a level of 127.9 becomes black and 128 becomes
                    ' white.
                    Dim output As Byte = If(level < threshold, CByte(0), CByte(255))
                    If diffuse Then
                        ' Example: a level of 100 set to black leaves an error of 100. The dot to
                        ' the right gets 43.75, below-left 18.75, below 31.25 and below-right
                        ' 6.25.
                        Dim errorValue As Single = level - output
                        Spread(levels, bitmap.Width, bitmap.Height, x + 1, y, errorValue * 7 / 16)
                        Spread(levels, bitmap.Width, bitmap.Height, x - 1, y + 1, errorValue * 3 / 16)
                        Spread(levels, bitmap.Width, bitmap.Height, x, y + 1, errorValue * 5 / 16)
                        Spread(levels, bitmap.Width, bitmap.Height, x + 1, y + 1, errorValue / 16)
                    End If
                    bytes(i) = output
                    bytes(i + 1) = output
                    bytes(i + 2) = output
                    ' Alpha is snapped on its own at 128, so a black or white dot keeps only full
                    ' or no transparency.
                    bytes(i + 3) = If(bytes(i + 3) < 128, CByte(0), CByte(255))
                Next
            Next
            Marshal.Copy(bytes, 0, bits.Scan0, bytes.Length)
        Finally
            bitmap.UnlockBits(bits)
        End Try
    End Sub

    Private Shared Sub Spread(levels As Single(), width As Integer, height As Integer, x As Integer, y As Integer, amount As Single)
        ' Diffusion only moves right or down, so y is never negative; at column 0 the below-left
        ' share (x = -1) is dropped.
        If x < 0 OrElse x >= width OrElse y >= height Then Return
        levels(y * width + x) += amount
    End Sub

#End Region

#Region "Rectangle and line"

    Private Shared Sub DrawRectangle(g As Graphics, element As RectangleElement, box As Rectangle, dpi As Integer)
        If box.Width <= 0 OrElse box.Height <= 0 Then Return
        ' The radius is capped at half the shorter side. Example: a 100 × 40 box asking for 30
        ' dots gets 20, which gives round ends.
        Dim radius As Single = Math.Min(UnitConverter.MmToPixels(Math.Max(0D, element.CornerRadiusMm), dpi), Math.Min(box.Width, box.Height) / 2.0F)
        Dim thickness As Integer = Math.Max(0, element.BorderThicknessDots)
        ' Anti-aliasing is switched on only for rounded corners, so square rectangles keep crisp
        ' whole-dot edges.
        If radius > 0 Then g.SmoothingMode = SmoothingMode.AntiAlias

        ' A blank FillColor skips the fill; an unreadable one falls back to transparent.
        If Not String.IsNullOrWhiteSpace(element.FillColor) Then
            Using brush As New SolidBrush(ParseColor(element.FillColor, Color.Transparent))
                Using path As GraphicsPath = RoundedRectangle(New RectangleF(box.X, box.Y, box.Width, box.Height), radius)
                    g.FillPath(brush, path)
                End Using
            End Using
        End If

        If thickness > 0 Then
            ' The pen runs along the middle of the border band, which stays inside the box.
            Dim band As Single = Math.Min(thickness, Math.Min(box.Width, box.Height) / 2.0F)
            ' Example: thickness 4 on a 100 × 40 box draws the path 2 dots in at 96 × 36, and the
            ' 4-dot stroke reaches exactly to the box edge.
            Dim inner As New RectangleF(box.X + band / 2, box.Y + band / 2, Math.Max(0.0F, box.Width - band), Math.Max(0.0F, box.Height - band))
            Using pen As New Pen(ParseColor(element.BorderColor, Color.Black), band) With {.DashStyle = ToDashStyle(element.BorderLineStyle)}
                ' The path radius shrinks by half the band, so the outer edge of the stroke
                ' follows the fill's curve.
                Using path As GraphicsPath = RoundedRectangle(inner, Math.Max(0.0F, radius - band / 2))
                    g.DrawPath(pen, path)
                End Using
            End Using
        End If
    End Sub

    Private Shared Function RoundedRectangle(area As RectangleF, radius As Single) As GraphicsPath
        Dim path As New GraphicsPath()
        If radius <= 0 Then
            path.AddRectangle(area)
            Return path
        End If
        ' Each corner is a quarter arc of diameter d, drawn clockwise from the top-left (180
        ' degrees) through the top-right (270), bottom-right (0) and bottom-left (90).
        Dim d As Single = radius * 2
        path.AddArc(area.X, area.Y, d, d, 180, 90)
        path.AddArc(area.Right - d, area.Y, d, d, 270, 90)
        path.AddArc(area.Right - d, area.Bottom - d, d, d, 0, 90)
        path.AddArc(area.X, area.Bottom - d, d, d, 90, 90)
        path.CloseFigure()
        Return path
    End Function

    ''' <summary>
    ''' A horizontal line hangs below its Y and a vertical one lies right of its X, so a line of
    ''' n dots covers exactly n rows or columns.
    ''' </summary>
    Private Shared Sub DrawLine(g As Graphics, element As LineElement, box As Rectangle)
        Dim thickness As Integer = Math.Max(1, element.ThicknessDots)
        Using pen As New Pen(ParseColor(element.LineColor, Color.Black), thickness) With {.DashStyle = ToDashStyle(element.LineStyle)}
            If box.Height = 0 Then
                ' Example: thickness 3 at Top 10 centres the pen at 11.5 and covers rows 10, 11
                ' and 12.
                g.DrawLine(pen, box.Left, box.Top + thickness / 2.0F, box.Right, box.Top + thickness / 2.0F)
            ElseIf box.Width = 0 Then
                g.DrawLine(pen, box.Left + thickness / 2.0F, box.Top, box.Left + thickness / 2.0F, box.Bottom)
            Else
                ' Diagonal lines run from the top-left to the bottom-right corner and are
                ' smoothed; straight lines stay unsmoothed.
                g.SmoothingMode = SmoothingMode.AntiAlias
                g.DrawLine(pen, box.Left, box.Top, box.Right, box.Bottom)
            End If
        End Using
    End Sub

    Private Shared Function ToDashStyle(style As LineStyle) As DashStyle
        Select Case style
            Case LineStyle.Dash : Return DashStyle.Dash
            Case LineStyle.Dot : Return DashStyle.Dot
            Case LineStyle.DashDot : Return DashStyle.DashDot
            ' Unknown styles draw solid.
            Case Else : Return DashStyle.Solid
        End Select
    End Function

#End Region

    ''' <summary>
    ''' HTML colours such as #000000 or White; blank or unreadable text gives the fallback.
    ''' </summary>
    Private Shared Function ParseColor(value As String, fallback As Color) As Color
        If String.IsNullOrWhiteSpace(value) Then Return fallback
        Try
            ' FromHtml accepts #RRGGBB and named colours; any exception it throws falls back.
            Return ColorTranslator.FromHtml(value.Trim())
        Catch
            Return fallback
        End Try
    End Function

    Private Shared Function Clamp(value As Decimal, low As Decimal, high As Decimal) As Decimal
        ' Math.Max is applied last, so if low is above high, low wins.
        Return Math.Max(low, Math.Min(high, value))
    End Function

    Private Shared Function Clamp(value As Integer, low As Integer, high As Integer) As Integer
        Return Math.Max(low, Math.Min(high, value))
    End Function
End Class
End Namespace
