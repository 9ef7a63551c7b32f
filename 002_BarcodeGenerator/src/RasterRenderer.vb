' Turns an encoded barcode into a top-down, row-major RGB byte buffer sized to the requested
' canvas. RenderRgb fills the background first. Linear symbols then go through CreateLinearLayout
' and either the generic bar loop or the retail path, which adds guard bars and digit groups;
' matrix symbols go through DrawMatrix. Every path paints solid rectangles with FillRect.
' Human-readable text comes last: the buffer is copied into a GDI+ bitmap, the string is drawn,
' and the pixels are copied back, swapping between the buffer's RGB order and the bitmap's BGR
' order each way. The Boolean from DrawLinear tells RenderRgb whether text was already drawn, so
' it is drawn once, and sizes come from the options' margin, font size and a visual style resolved
' from the barcode type when set to Auto.
Imports System.Globalization
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Runtime.InteropServices

''' <summary>
''' Renders barcode modules to a 24-bit RGB pixel buffer (per row, top-down). Text via System.Drawing.
''' </summary>
Friend NotInheritable Class RasterRenderer

    ''' <summary>
    ''' Private constructor keeps callers from creating instances; every method in the class is
    ''' Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Color value in the same R, G, B byte order as the output buffer; ParseColor produces it, and
    ''' FillRect and the text brushes consume it.
    ''' </summary>
    Friend Structure Rgb
        Public R As Byte
        Public G As Byte
        Public B As Byte

        Public Sub New(red As Byte, green As Byte, blue As Byte)
            Me.R = red
            Me.G = green
            Me.B = blue
        End Sub
    End Structure

    ''' <summary>
    ''' Geometry computed once by CreateLinearLayout and shared by the bar, guard, bearer and retail
    ''' text drawing, all in canvas pixels. Left is the x of module 0, each module is ModuleWidth
    ''' pixels wide, bars span DrawTop to DrawTop + DrawHeight, and TextArea is the height reserved
    ''' for text, zero when none is shown.
    ''' </summary>
    Private Structure LinearLayout
        Public Count As Integer
        Public TextArea As Integer
        Public DrawTop As Integer
        Public DrawHeight As Integer
        Public AvailableWidth As Integer
        Public ModuleWidth As Integer
        Public BarcodeWidth As Integer
        Public Left As Integer
        Public Margin As Integer
    End Structure

    ''' <summary>
    ''' Returns outWidth * outHeight * 3 bytes, row by row from the top, three bytes per pixel in R,
    ''' G, B order. A missing options object means defaults, and a width or height below 1 becomes
    ''' 1, so a 2 x 1 canvas yields 6 bytes.
    ''' </summary>
    Public Shared Function RenderRgb(result As BarcodeResult, options As BarcodeOptions,
                                     ByRef outWidth As Integer, ByRef outHeight As Integer) As Byte()
        If result Is Nothing Then Throw New ArgumentNullException(NameOf(result))
        If options Is Nothing Then options = New BarcodeOptions()

        ' The final canvas size is reported back through the ByRef parameters so the caller can
        ' interpret the flat buffer.
        outWidth = Math.Max(1, options.Width)
        outHeight = Math.Max(1, options.Height)

        Dim fore = ParseColor(options.ForeColor, &H0, &H0, &H0)    ' dark modules, black default
        Dim back = ParseColor(options.BackColor, &HFF, &HFF, &HFF)  ' light background, white default

        ' Pixel (x, y) starts at index (y * outWidth + x) * 3; every drawing helper below relies
        ' on this layout.
        Dim pixels(outWidth * outHeight * 3 - 1) As Byte
        ' Fill background for the entire canvas (including the quiet zone).
        For p = 0 To outWidth * outHeight - 1
            pixels(p * 3) = back.R
            pixels(p * 3 + 1) = back.G
            pixels(p * 3 + 2) = back.B
        Next

        ' DrawLinear returns True only when the retail path has already drawn its split digit
        ' text; in every other case the generic centered text is drawn afterwards.
        Dim drewText As Boolean = False
        If result.Kind = BarcodeContentKind.Linear1D Then
            drewText = DrawLinear(pixels, outWidth, outHeight, result, options, fore)
        Else
            DrawMatrix(pixels, outWidth, outHeight, result, options, fore)
        End If

        ' Text comes last because it round-trips through a bitmap built from the current buffer,
        ' so background and bars must already be in place.
        If Not drewText Then DrawHumanText(pixels, outWidth, outHeight, result, options, fore)
        Return pixels
    End Function

    ''' <summary>
    ''' Paints linear modules as vertical bars, with module i covering ModuleWidth columns from Left
    ''' + i * ModuleWidth. Retail types in Retail style go to DrawRetailLinear instead, and
    ''' Itf14Carton style adds a bearer frame after the bars.
    ''' </summary>
    Private Shared Function DrawLinear(pixels() As Byte, width As Integer, height As Integer,
                                       result As BarcodeResult, options As BarcodeOptions,
                                       color As Rgb) As Boolean
        Dim count = result.LinearModules.Count
        If count = 0 Then Throw New InvalidOperationException("Barcode encoder returned no modules.")
        Dim visualStyle = ResolveVisualStyle(result, options)

        Dim layout = CreateLinearLayout(width, height, result, options, visualStyle)

        If IsRetailLinearStyle(result, visualStyle) Then
            DrawRetailLinear(pixels, width, height, result, options, layout, color, visualStyle)
            ' Mirrors the condition DrawRetailLinear uses to draw its own text, so True means the
            ' digits are already on the canvas.
            Return options.ShowText AndAlso options.TextPosition <> TextPosition.None AndAlso
                   Not String.IsNullOrEmpty(result.HumanText)
        End If

        For i = 0 To count - 1
            If result.LinearModules(i) Then
                FillRect(pixels, width, height, layout.Left + i * layout.ModuleWidth, layout.DrawTop, layout.ModuleWidth, layout.DrawHeight, color)
            End If
        Next

        If visualStyle = BarcodeVisualStyle.Itf14Carton Then
            DrawItf14BearerBars(pixels, width, height, layout, options, color)
        End If

        ' The generic path never draws text itself; RenderRgb's call to DrawHumanText handles it.
        Return False
    End Function

    ''' <summary>
    ''' Reserves the margin on all sides and a text band on the text side, then gives each module
    ''' the largest whole pixel width that fits. Example: width 300, height 100, margin 10, 95
    ''' modules, Retail band 20: available width 280, module width 280 \ 95 = 2, barcode width 190,
    ''' Left = 10 + 45 = 55, DrawHeight = 100 - 20 - 20 = 60, DrawTop 10 with text below or 30 with
    ''' text on top.
    ''' </summary>
    Private Shared Function CreateLinearLayout(width As Integer, height As Integer, result As BarcodeResult,
                                               options As BarcodeOptions, visualStyle As BarcodeVisualStyle) As LinearLayout
        Dim count = result.LinearModules.Count
        If count <= 0 Then Throw New ArgumentException("The encoded barcode contains no modules.", NameOf(result))

        Dim textArea = HumanTextArea(result, options, visualStyle)
        Dim margin = EffectiveMargin(options, visualStyle)
        ' With text on top the bars start below the band; otherwise the band sits under DrawTop +
        ' DrawHeight.
        Dim drawTop = margin + If(options.TextPosition = TextPosition.Top, textArea, 0)
        Dim drawHeight = height - 2 * margin - textArea
        Dim availableWidth = width - 2 * margin

        ' Each module needs at least one pixel; the message reports the minimum total width
        ' including both margins.
        If availableWidth < count Then
            Throw New ArgumentException(String.Format(
                CultureInfo.InvariantCulture,
                "{0} requires at least {1} pixels of width at a one-pixel module plus margins; only {2} pixels are available.",
                result.Type, count + 2 * margin, width))
        End If
        If drawHeight < 1 Then
            Throw New ArgumentException(String.Format(
                CultureInfo.InvariantCulture,
                "{0} requires more height for its margins and human-readable text; only {1} pixels are available.",
                result.Type, height))
        End If

        Dim barcodeAreaWidth = availableWidth
        ' Integer division drops the remainder, and those spare pixels become extra left and right
        ' padding, with any odd pixel ending up on the right.
        Dim moduleWidth = barcodeAreaWidth \ count
        Dim barcodeWidth = count * moduleWidth
        Dim left = margin + Math.Max(0, (barcodeAreaWidth - barcodeWidth) \ 2)

        Return New LinearLayout() With {
            .Count = count,
            .TextArea = textArea,
            .DrawTop = drawTop,
            .DrawHeight = drawHeight,
            .AvailableWidth = barcodeAreaWidth,
            .ModuleWidth = moduleWidth,
            .BarcodeWidth = barcodeWidth,
            .Left = left,
            .Margin = margin
        }
    End Function

    ''' <summary>
    ''' An explicit style always wins; only Auto is derived from the barcode type, and a missing
    ''' result falls back to ScannerSafe.
    ''' </summary>
    Private Shared Function ResolveVisualStyle(result As BarcodeResult, options As BarcodeOptions) As BarcodeVisualStyle
        Dim style = If(options Is Nothing, BarcodeVisualStyle.Auto, options.VisualStyle)
        If style <> BarcodeVisualStyle.Auto Then Return style
        If result Is Nothing Then Return BarcodeVisualStyle.ScannerSafe

        Select Case result.Type
            Case BarcodeType.Ean13, BarcodeType.Ean8, BarcodeType.UpcA, BarcodeType.UpcE
                Return BarcodeVisualStyle.Retail
            Case BarcodeType.Itf14
                Return BarcodeVisualStyle.Itf14Carton
            Case BarcodeType.Gs1_128
                Return BarcodeVisualStyle.Gs1Label
            Case Else
                Return BarcodeVisualStyle.ScannerSafe
        End Select
    End Function

    ''' <summary>
    ''' Negative margins count as zero, and CompactThermal caps the margin at 4 pixels, so a margin
    ''' of 12 becomes 4 while 3 stays 3.
    ''' </summary>
    Private Shared Function EffectiveMargin(options As BarcodeOptions, visualStyle As BarcodeVisualStyle) As Integer
        Dim margin = Math.Max(0, options.Margin)
        If visualStyle = BarcodeVisualStyle.CompactThermal Then
            Return Math.Min(margin, 4)
        End If
        Return margin
    End Function

    ''' <summary>
    ''' Retail drawing needs both the Retail style and one of the four retail types. If Retail is
    ''' set on any other type, the bars use the generic loop, though the text band is still sized
    ''' with the Retail rule.
    ''' </summary>
    Private Shared Function IsRetailLinearStyle(result As BarcodeResult, visualStyle As BarcodeVisualStyle) As Boolean
        If visualStyle <> BarcodeVisualStyle.Retail OrElse result Is Nothing Then Return False
        Select Case result.Type
            Case BarcodeType.Ean13, BarcodeType.Ean8, BarcodeType.UpcA, BarcodeType.UpcE
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Draws bars as the generic loop does, except that modules flagged by IsRetailGuardModule get
    ''' extra height reaching into the text band; the digits are then placed by DrawRetailHumanText.
    ''' </summary>
    Private Shared Sub DrawRetailLinear(pixels() As Byte, width As Integer, height As Integer,
                                        result As BarcodeResult, options As BarcodeOptions,
                                        layout As LinearLayout, color As Rgb, visualStyle As BarcodeVisualStyle)
        Dim textGuardHeight As Integer
        ' Guard extension is half the text band, at least 2 pixels but never more than the band: a
        ' 20-pixel band gives 10, a 3-pixel band gives 2, and a 1-pixel band gives 1.
        If layout.TextArea > 0 Then
            textGuardHeight = Math.Min(Math.Max(2, layout.TextArea \ 2), layout.TextArea)
        Else
            textGuardHeight = 0
        End If

        For i = 0 To layout.Count - 1
            If Not result.LinearModules(i) Then Continue For

            Dim barHeight = layout.DrawHeight
            Dim barTop = layout.DrawTop
            ' The extra height is added on the text's side, below DrawTop + DrawHeight or above
            ' DrawTop, so guard bars reach past the other bars into the text band.
            If IsRetailGuardModule(result.Type, i, layout.Count) Then
                barHeight += textGuardHeight
                ' For text on top, the bar moves up by the same amount it grew, so only its top
                ' edge changes; for text below, only the bottom edge changes.
                If options.TextPosition = TextPosition.Top Then barTop -= textGuardHeight
            End If

            FillRect(pixels, width, height, layout.Left + i * layout.ModuleWidth, barTop, layout.ModuleWidth, barHeight, color)
        Next

        If options.ShowText AndAlso options.TextPosition <> TextPosition.None AndAlso
           Not String.IsNullOrEmpty(result.HumanText) Then
            DrawRetailHumanText(pixels, width, height, result, options, layout, color, visualStyle)
        End If
    End Sub

    ''' <summary>
    ''' Flags lengthened modules by position, and only when the module count matches exactly; any
    ''' other count returns False for every module. With 95 modules (Ean13, UpcA) this is modules
    ''' 0-2, 45-49 and 92-94; with 67 (Ean8) it is 0-2, 31-35 and 64-66; with 51 (UpcE) it is 0-2
    ''' and 45-50.
    ''' </summary>
    Private Shared Function IsRetailGuardModule(barcodeType As BarcodeType, index As Integer, count As Integer) As Boolean
        Select Case barcodeType
            Case BarcodeType.Ean13, BarcodeType.UpcA
                Return (count = 95 AndAlso
                        ((index <= 2) OrElse
                         (index >= 45 AndAlso index <= 49) OrElse
                         (index >= 92)))
            Case BarcodeType.Ean8
                Return (count = 67 AndAlso
                        ((index <= 2) OrElse
                         (index >= 31 AndAlso index <= 35) OrElse
                         (index >= 64)))
            Case BarcodeType.UpcE
                Return count = 51 AndAlso
                       ((index <= 2) OrElse
                        (index >= 45))
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Draws a rectangular frame around the symbol, clipped to the canvas. Its thickness is three
    ''' modules but at least 2 pixels, and it reaches sideways past the bars by ten modules or the
    ''' margin, whichever is larger; with module width 2 and margin 10 that is thickness 6 and
    ''' extension 20.
    ''' </summary>
    Private Shared Sub DrawItf14BearerBars(pixels() As Byte, width As Integer, height As Integer,
                                          layout As LinearLayout, options As BarcodeOptions, color As Rgb)
        Dim bearerThickness = Math.Max(2, layout.ModuleWidth * 3)
        Dim sideExtension = Math.Max(layout.ModuleWidth * 10, EffectiveMargin(options, BarcodeVisualStyle.Itf14Carton))
        Dim left = Math.Max(0, layout.Left - sideExtension)
        Dim right = Math.Min(width, layout.Left + layout.BarcodeWidth + sideExtension)
        Dim top = Math.Max(0, layout.DrawTop)
        ' Vertically the frame stays within the bar band, so its top and bottom strips cover the
        ' ends of the bars rather than sitting outside them.
        Dim bottom = Math.Min(height, layout.DrawTop + layout.DrawHeight)
        ' At least 1, so FillRect gets a positive size even when clipping collapses the frame.
        Dim extendedWidth = Math.Max(1, right - left)
        Dim extendedHeight = Math.Max(1, bottom - top)

        FillRect(pixels, width, height, left, top, extendedWidth, bearerThickness, color)
        ' Bottom strip, then the left and right strips, each drawn inward from the frame's outer
        ' edge.
        FillRect(pixels, width, height, left, bottom - bearerThickness, extendedWidth, bearerThickness, color)
        FillRect(pixels, width, height, left, top, bearerThickness, extendedHeight, color)
        FillRect(pixels, width, height, right - bearerThickness, top, bearerThickness, extendedHeight, color)
    End Sub

    ''' <summary>
    ''' Scales a two-dimensional grid uniformly with one square module size and centers it in the
    ''' area left after the margin and text band. Example: 200 x 200 canvas, margin 10, no text, 21
    ''' x 21 grid gives 180 pixels available each way, module size 8, symbol 168, and left and top
    ''' both 16.
    ''' </summary>
    Private Shared Sub DrawMatrix(pixels() As Byte, width As Integer, height As Integer,
                                  result As BarcodeResult, options As BarcodeOptions, color As Rgb)
        If result.Matrix Is Nothing Then Throw New InvalidOperationException("Barcode encoder returned no matrix.")

        Dim rows = result.Matrix.GetLength(0)
        Dim cols = result.Matrix.GetLength(1)
        If rows <= 0 OrElse cols <= 0 Then Throw New ArgumentException("The encoded matrix barcode contains no modules.", NameOf(result))

        ' The matrix text band always uses the ScannerSafe rule, FontSize + 8, and the raw options
        ' margin rather than EffectiveMargin.
        Dim textArea = HumanTextArea(result, options, BarcodeVisualStyle.ScannerSafe)
        Dim drawTop = options.Margin + If(options.TextPosition = TextPosition.Top, textArea, 0)
        Dim drawHeight = height - 2 * options.Margin - textArea
        Dim availableWidth = width - 2 * options.Margin

        ' Each module needs at least one pixel in each direction; the message gives the minimum
        ' canvas including margins and text.
        If availableWidth < cols OrElse drawHeight < rows Then
            Throw New ArgumentException(String.Format(
                CultureInfo.InvariantCulture,
                "{0} matrix requires at least {1} x {2} pixels at a one-pixel module plus margins and text; only {3} x {4} pixels are available.",
                result.Type, cols + 2 * options.Margin, rows + 2 * options.Margin + textArea, width, height))
        End If

        ' Taking the smaller per-axis size keeps modules square; the other axis is left with spare
        ' space, which the centering below splits.
        Dim moduleSize = Math.Min(availableWidth \ cols, drawHeight \ rows)
        Dim barcodeWidth = cols * moduleSize
        Dim barcodeHeight = rows * moduleSize
        Dim left = options.Margin + Math.Max(0, (availableWidth - barcodeWidth) \ 2)
        Dim top = drawTop + Math.Max(0, (drawHeight - barcodeHeight) \ 2)

        For r = 0 To rows - 1
            For c = 0 To cols - 1
                ' Matrix is indexed row first, so r moves down the canvas and c moves across.
                If result.Matrix(r, c) Then
                    FillRect(pixels, width, height, left + c * moduleSize, top + r * moduleSize, moduleSize, moduleSize, color)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Paints a solid rectangle clipped to the canvas and drops any part outside it. A zero or
    ''' negative width or height leaves the loops empty, so callers may pass unclipped coordinates.
    ''' </summary>
    Private Shared Sub FillRect(pixels() As Byte, canvasWidth As Integer, canvasHeight As Integer,
                                x As Integer, y As Integer, w As Integer, h As Integer, color As Rgb)
        Dim x0 = Math.Max(0, x) : Dim y0 = Math.Max(0, y)
        Dim x1 = Math.Min(canvasWidth, x + w) : Dim y1 = Math.Min(canvasHeight, y + h)
        For yy = y0 To y1 - 1
            ' Three bytes per pixel with no row padding, matching the buffer RenderRgb allocates.
            Dim rowBase = yy * canvasWidth * 3
            For xx = x0 To x1 - 1
                Dim index = rowBase + xx * 3
                pixels(index) = color.R
                pixels(index + 1) = color.G
                pixels(index + 2) = color.B
            Next
        Next
    End Sub

    ''' <summary>
    ''' Draws HumanText centered in the reserved band, across the canvas width inside the margins.
    ''' Long text is trimmed with an ellipsis, and the direction is right-to-left when requested or
    ''' when the text holds right-to-left characters. Returns early when no band is reserved, which
    ''' covers hidden text, TextPosition.None and empty text.
    ''' </summary>
    Private Shared Sub DrawHumanText(pixels() As Byte, width As Integer, height As Integer,
                                     result As BarcodeResult, options As BarcodeOptions, textColor As Rgb)
        Dim visualStyle = ResolveVisualStyle(result, options)
        Dim textArea = HumanTextArea(result, options, visualStyle)
        If textArea <= 0 Then Return
        ' Linear bars sit inside the style's effective margin (capped for CompactThermal), so the text band does too.
        Dim margin = If(result.Kind = BarcodeContentKind.Linear1D, EffectiveMargin(options, visualStyle), options.Margin)

        ' GDI+ cannot draw into the byte array directly, so the buffer is copied into a 24-bit
        ' bitmap, drawn on, and copied back before the bitmap is disposed.
        Using bmp = New Bitmap(width, height, PixelFormat.Format24bppRgb)
            CopyPixelsToBitmap(pixels, width, height, bmp)
            Using g = Graphics.FromImage(bmp)
                g.TextRenderingHint = TextRenderingHint.AntiAliasGridFit
                Using brush = New SolidBrush(Color.FromArgb(textColor.R, textColor.G, textColor.B))
                    Using font = CreateFont(options, visualStyle)
                        Using sf = New StringFormat()
                            sf.Alignment = StringAlignment.Center
                            sf.LineAlignment = StringAlignment.Center
                            sf.Trimming = StringTrimming.EllipsisCharacter
                            sf.FormatFlags = StringFormatFlags.NoClip
                            If options.PreferSvgTextDirectionRtl OrElse ContainsRtl(result.HumanText) Then
                                sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.DirectionRightToLeft
                            End If

                            ' For top text the band starts at the margin. For bottom text it ends
                            ' at the bottom margin but never starts above the top margin: height
                            ' 100, margin 10, band 18 gives y 72.
                            Dim textY = If(options.TextPosition = TextPosition.Top,
                                margin,
                                Math.Max(margin, height - margin - textArea))
                            Dim rect = New RectangleF(margin, textY, Math.Max(1, width - 2 * margin), textArea)
                            g.DrawString(result.HumanText, font, brush, rect, sf)
                        End Using
                    End Using
                End Using
            End Using
            ' The copy back runs after the Graphics object is disposed, once drawing is finished.
            CopyBitmapToPixels(bmp, pixels, width, height)
        End Using
    End Sub

    ''' <summary>
    ''' Splits HumanText into digit groups placed between the guard bars and, for some types, single
    ''' digits beside the symbol. It uses the shared layout so positions follow the bars, and when
    ''' the text is shorter than the type's expected length it is centered across all modules
    ''' instead.
    ''' </summary>
    Private Shared Sub DrawRetailHumanText(pixels() As Byte, width As Integer, height As Integer,
                                          result As BarcodeResult, options As BarcodeOptions,
                                          layout As LinearLayout, textColor As Rgb, visualStyle As BarcodeVisualStyle)
        If layout.TextArea <= 0 Then Return

        Using bmp = New Bitmap(width, height, PixelFormat.Format24bppRgb)
            CopyPixelsToBitmap(pixels, width, height, bmp)
            Using g = Graphics.FromImage(bmp)
                g.TextRenderingHint = TextRenderingHint.AntiAliasGridFit
                Using brush = New SolidBrush(Color.FromArgb(textColor.R, textColor.G, textColor.B))
                    Using font = CreateFont(options, visualStyle)
                        ' Same band position rule as DrawHumanText, but using the layout's
                        ' effective margin.
                        Dim y = If(options.TextPosition = TextPosition.Top,
                                   CSng(layout.Margin),
                                   CSng(Math.Max(layout.Margin, height - layout.Margin - layout.TextArea)))
                        Dim textHeight = CSng(Math.Max(1, layout.TextArea))
                        Dim text = If(result.HumanText, "")

                        Select Case result.Type
                            Case BarcodeType.Ean13
                                ' Ean13: the first digit is right-aligned left of the bars, digits
                                ' 2-7 go over modules 3 to 44, and digits 8-13 over modules 50 to
                                ' 91.
                                If text.Length >= 13 Then
                                    DrawRetailText(g, text.Substring(0, 1), RetailSideRect(layout, y, textHeight, True), font, brush, StringAlignment.Far)
                                    DrawRetailText(g, text.Substring(1, 6), ModuleRect(layout, 3, 45, y, textHeight), font, brush, StringAlignment.Center)
                                    DrawRetailText(g, text.Substring(7, 6), ModuleRect(layout, 50, 92, y, textHeight), font, brush, StringAlignment.Center)
                                Else
                                    DrawRetailText(g, text, ModuleRect(layout, 0, layout.Count, y, textHeight), font, brush, StringAlignment.Center)
                                End If
                            Case BarcodeType.UpcA
                                ' UpcA: the first and last digits sit outside the bars on each
                                ' side, and digits 2-6 and 7-11 go over modules 10 to 44 and 50 to
                                ' 84.
                                If text.Length >= 12 Then
                                    DrawRetailText(g, text.Substring(0, 1), RetailSideRect(layout, y, textHeight, True), font, brush, StringAlignment.Far)
                                    DrawRetailText(g, text.Substring(1, 5), ModuleRect(layout, 10, 45, y, textHeight), font, brush, StringAlignment.Center)
                                    DrawRetailText(g, text.Substring(6, 5), ModuleRect(layout, 50, 85, y, textHeight), font, brush, StringAlignment.Center)
                                    DrawRetailText(g, text.Substring(11, 1), RetailSideRect(layout, y, textHeight, False), font, brush, StringAlignment.Near)
                                Else
                                    DrawRetailText(g, text, ModuleRect(layout, 0, layout.Count, y, textHeight), font, brush, StringAlignment.Center)
                                End If
                            Case BarcodeType.Ean8
                                ' Ean8 has no outside digits: two groups of four go over modules 3
                                ' to 30 and 36 to 63.
                                If text.Length >= 8 Then
                                    DrawRetailText(g, text.Substring(0, 4), ModuleRect(layout, 3, 31, y, textHeight), font, brush, StringAlignment.Center)
                                    DrawRetailText(g, text.Substring(4, 4), ModuleRect(layout, 36, 64, y, textHeight), font, brush, StringAlignment.Center)
                                Else
                                    DrawRetailText(g, text, ModuleRect(layout, 0, layout.Count, y, textHeight), font, brush, StringAlignment.Center)
                                End If
                            Case BarcodeType.UpcE
                                ' UpcE: the first and last characters sit outside the bars, and
                                ' the middle six go over modules 3 to 44.
                                If text.Length >= 8 Then
                                    DrawRetailText(g, text.Substring(0, 1), RetailSideRect(layout, y, textHeight, True), font, brush, StringAlignment.Far)
                                    DrawRetailText(g, text.Substring(1, 6), ModuleRect(layout, 3, 45, y, textHeight), font, brush, StringAlignment.Center)
                                    DrawRetailText(g, text.Substring(7, 1), RetailSideRect(layout, y, textHeight, False), font, brush, StringAlignment.Near)
                                Else
                                    DrawRetailText(g, text, ModuleRect(layout, 0, layout.Count, y, textHeight), font, brush, StringAlignment.Center)
                                End If
                            Case Else
                                DrawRetailText(g, text, ModuleRect(layout, 0, layout.Count, y, textHeight), font, brush, StringAlignment.Center)
                        End Select
                    End Using
                End Using
            End Using
            CopyBitmapToPixels(bmp, pixels, width, height)
        End Using
    End Sub

    ''' <summary>
    ''' Draws one piece of text with the given horizontal alignment, vertically centered, untrimmed
    ''' and unclipped, so wide glyphs may extend past the rectangle; null text draws as empty.
    ''' </summary>
    Private Shared Sub DrawRetailText(g As Graphics, text As String, rect As RectangleF,
                                      font As Font, brush As Brush, alignment As StringAlignment)
        Using sf = New StringFormat()
            sf.Alignment = alignment
            sf.LineAlignment = StringAlignment.Center
            sf.Trimming = StringTrimming.None
            sf.FormatFlags = StringFormatFlags.NoClip
            g.DrawString(If(text, ""), font, brush, rect, sf)
        End Using
    End Sub

    ''' <summary>
    ''' Rectangle over modules from startModule up to but not including endModule, at least one
    ''' module wide. Example: Left 55, module width 2, modules 3 to 45 give x 61 and width 84.
    ''' </summary>
    Private Shared Function ModuleRect(layout As LinearLayout, startModule As Integer, endModule As Integer,
                                       y As Single, height As Single) As RectangleF
        Dim x = layout.Left + Math.Max(0, startModule) * layout.ModuleWidth
        Dim right = layout.Left + Math.Max(startModule + 1, endModule) * layout.ModuleWidth
        Return New RectangleF(x, y, Math.Max(1, right - x), height)
    End Function

    ''' <summary>
    ''' Area beside the bars for one outside digit, seven modules wide or the margin width,
    ''' whichever is larger; module width 2 and margin 10 give 14. On the right it starts at the
    ''' bars' right edge. On the left it ends at Left, but when Left is smaller than the width, x is
    ''' clamped to 0 and the rectangle reaches past Left.
    ''' </summary>
    Private Shared Function RetailSideRect(layout As LinearLayout, y As Single, height As Single,
                                           leftSide As Boolean) As RectangleF
        Dim width = Math.Max(layout.ModuleWidth * 7, CSng(layout.Margin))
        If leftSide Then
            Return New RectangleF(CSng(Math.Max(0, layout.Left - CInt(width))), y, width, height)
        End If
        Return New RectangleF(layout.Left + layout.BarcodeWidth, y, width, height)
    End Function

    ''' <summary>
    ''' Height in pixels reserved for text, at least 1 when text is shown. It is zero when text is
    ''' hidden, positioned as None, empty, or either argument is missing. Otherwise it is FontSize
    ''' plus 10 for Retail, 12 for Gs1Label, 4 for CompactThermal and 8 for any other style, so a
    ''' FontSize of 10 gives 20, 22, 14 or 18.
    ''' </summary>
    Private Shared Function HumanTextArea(result As BarcodeResult, options As BarcodeOptions,
                                          Optional visualStyle As BarcodeVisualStyle = BarcodeVisualStyle.ScannerSafe) As Integer
        If result Is Nothing OrElse options Is Nothing Then Return 0
        If Not options.ShowText OrElse options.TextPosition = TextPosition.None Then Return 0
        If String.IsNullOrEmpty(result.HumanText) Then Return 0
        Select Case visualStyle
            Case BarcodeVisualStyle.Retail
                Return Math.Max(1, options.FontSize + 10)
            Case BarcodeVisualStyle.Gs1Label
                Return Math.Max(1, options.FontSize + 12)
            Case BarcodeVisualStyle.CompactThermal
                Return Math.Max(1, options.FontSize + 4)
            Case Else
                Return Math.Max(1, options.FontSize + 8)
        End Select
    End Function

    ''' <summary>
    ''' Builds the text font at FontSize points, at least 1. Names are tried in order and the first
    ''' that constructs without an exception is used; if every one throws, the generic sans-serif
    ''' family is used.
    ''' </summary>
    Private Shared Function CreateFont(options As BarcodeOptions, visualStyle As BarcodeVisualStyle) As Font
        Dim size = Math.Max(1.0F, CSng(options.FontSize))
        Dim fontValue = options.FontName
        ' Retail puts the OCR names ahead of the configured font, which becomes the last choice
        ' before the generic fallback.
        If visualStyle = BarcodeVisualStyle.Retail Then
            ' GDI+ may not expose a real OCR-B family on every system; keep fallbacks close enough for glyph shape.
            fontValue = "OCR-B, OCRB, OCR A Extended, " & options.FontName
        End If
        For Each family In FontFamilyNames(fontValue)
            Try
                Return New Font(family, size, FontStyle.Regular, GraphicsUnit.Point)
            Catch
                ' Try the next requested/fallback family.
            End Try
        Next
        Return New Font(FontFamily.GenericSansSerif, size, FontStyle.Regular, GraphicsUnit.Point)
    End Function

    ''' <summary>
    ''' Splits a comma-separated font list, trims spaces and surrounding single or double quotes,
    ''' and drops empty entries, so " 'Arial' ,, " yields just Arial. A blank list, or one with no
    ''' usable names, yields Arial.
    ''' </summary>
    Private Shared Function FontFamilyNames(value As String) As IEnumerable(Of String)
        Dim names As New List(Of String)()
        If Not String.IsNullOrWhiteSpace(value) Then
            For Each item In value.Split(","c)
                Dim name = item.Trim().Trim("'"c, """"c)
                If name.Length > 0 Then names.Add(name)
            Next
        End If
        If names.Count = 0 Then names.Add("Arial")
        Return names
    End Function

    ''' <summary>
    ''' Returns True as soon as any UTF-16 code unit falls in one of the three ranges checked below;
    ''' null or empty text returns False.
    ''' </summary>
    Private Shared Function ContainsRtl(value As String) As Boolean
        If String.IsNullOrEmpty(value) Then Return False
        For Each ch In value
            Dim code = AscW(ch)
            If (code >= &H590 AndAlso code <= &H8FF) OrElse
               (code >= &HFB1D AndAlso code <= &HFDFF) OrElse
               (code >= &HFE70 AndAlso code <= &HFEFF) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Copies the RGB buffer into a locked 24-bit bitmap. Bitmap rows are Stride bytes long and
    ''' store each pixel as blue, green, red, so red and blue are swapped and each row starts at y *
    ''' |Stride|. Padding bytes at the end of a row stay zero, and the whole block goes over in one
    ''' Marshal.Copy.
    ''' </summary>
    Private Shared Sub CopyPixelsToBitmap(pixels() As Byte, width As Integer, height As Integer, bmp As Bitmap)
        Dim rect = New Rectangle(0, 0, width, height)
        Dim data = bmp.LockBits(rect, ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb)
        Try
            Dim stride = data.Stride
            Dim bmpBytes(Math.Abs(stride) * height - 1) As Byte
            For y = 0 To height - 1
                Dim dstBase = y * Math.Abs(stride)
                Dim srcBase = y * width * 3
                For x = 0 To width - 1
                    Dim src = srcBase + x * 3
                    Dim dst = dstBase + x * 3
                    bmpBytes(dst) = pixels(src + 2)
                    bmpBytes(dst + 1) = pixels(src + 1)
                    bmpBytes(dst + 2) = pixels(src)
                Next
            Next
            Marshal.Copy(bmpBytes, 0, data.Scan0, bmpBytes.Length)
        Finally
            ' UnlockBits runs in Finally so the bitmap is released even if copying fails.
            bmp.UnlockBits(data)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses CopyPixelsToBitmap: reads the whole locked bitmap, skips row padding, and swaps
    ''' blue and red back, so the text pixels drawn by GDI+ overwrite the RGB buffer.
    ''' </summary>
    Private Shared Sub CopyBitmapToPixels(bmp As Bitmap, pixels() As Byte, width As Integer, height As Integer)
        Dim rect = New Rectangle(0, 0, width, height)
        Dim data = bmp.LockBits(rect, ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
        Try
            Dim stride = data.Stride
            Dim bmpBytes(Math.Abs(stride) * height - 1) As Byte
            Marshal.Copy(data.Scan0, bmpBytes, 0, bmpBytes.Length)
            For y = 0 To height - 1
                Dim srcBase = y * Math.Abs(stride)
                Dim dstBase = y * width * 3
                For x = 0 To width - 1
                    Dim src = srcBase + x * 3
                    Dim dst = dstBase + x * 3
                    pixels(dst) = bmpBytes(src + 2)
                    pixels(dst + 1) = bmpBytes(src + 1)
                    pixels(dst + 2) = bmpBytes(src)
                Next
            Next
        Finally
            bmp.UnlockBits(data)
        End Try
    End Sub

    ''' <summary>
    ''' Accepts RRGGBB or the short RGB form, with or without a leading #, ignoring surrounding
    ''' spaces; each short digit is doubled, so "#1a3" becomes 11, AA, 33. Blank input, any other
    ''' length, or non-hex digits return the given default, either through the length check or
    ''' through the exception Byte.Parse throws.
    ''' </summary>
    Private Shared Function ParseColor(value As String, defaultR As Byte, defaultG As Byte, defaultB As Byte) As Rgb
        Try
            If String.IsNullOrWhiteSpace(value) Then Return New Rgb(defaultR, defaultG, defaultB)
            Dim c = value.Trim()
            If c.StartsWith("#", StringComparison.Ordinal) Then c = c.Substring(1)
            If c.Length = 3 Then c = New String(c(0), 2) & New String(c(1), 2) & New String(c(2), 2)
            If c.Length <> 6 Then Return New Rgb(defaultR, defaultG, defaultB)
            Dim r = Byte.Parse(c.Substring(0, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture)
            Dim g = Byte.Parse(c.Substring(2, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture)
            Dim b = Byte.Parse(c.Substring(4, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture)
            Return New Rgb(r, g, b)
        Catch
            Return New Rgb(defaultR, defaultG, defaultB)
        End Try
    End Function

End Class
