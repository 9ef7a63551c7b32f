' Builds an SVG document string from an encoded BarcodeResult and BarcodeOptions. Render sizes the
' canvas and resolves a visual style, where Auto picks a style from the barcode type. It then
' reserves a text band and a margin, and these two set the drawing area. Linear results become one
' rect per dark module: retail types get lengthened guard bars and digits split under each half,
' and the ITF-14 carton style gets a bearer frame. Matrix results become square rects scaled to
' fit. Human text is drawn once, by either the retail helper or Render's centred fallback, and
' colors, font names and text pass through XmlEscape.
Imports System.Globalization
Imports System.Security
Imports System.Text

Friend NotInheritable Class SvgRenderer

    ''' <summary>
    ''' Keeps callers from creating instances; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the complete SVG markup; a missing result throws ArgumentNullException, while
    ''' missing options fall back to a default BarcodeOptions.
    ''' </summary>
    Public Shared Function Render(result As BarcodeResult, options As BarcodeOptions) As String
        If result Is Nothing Then
            Throw New ArgumentNullException("result")
        End If
        If options Is Nothing Then
            options = New BarcodeOptions()
        End If

        Dim sb As New StringBuilder()
        ' Canvas sizes are clamped to at least 1 so the viewBox and the area sums below stay
        ' positive.
        Dim width As Integer = Math.Max(1, options.Width)
        Dim height As Integer = Math.Max(1, options.Height)
        Dim visualStyle As BarcodeVisualStyle = ResolveVisualStyle(result, options)
        ' Order matters: the text band and the margin both depend on the resolved style, and
        ' drawTop and drawHeight depend on both.
        Dim textArea As Integer = HumanTextArea(result, options, visualStyle)
        Dim margin As Integer = EffectiveMargin(options, visualStyle)
        ' With height 100, margin 10 and a 20-pixel band on top, bars start at y 30 and get 100 -
        ' 20 - 20 = 60 pixels; with bottom text, drawTop stays at 10 and the height is the same.
        Dim drawTop As Integer = margin + If(options.TextPosition = TextPosition.Top, textArea, 0)
        Dim drawHeight As Integer = Math.Max(1, height - 2 * margin - textArea)
        ' These RTL attributes go only on the fallback text element, when options force them or
        ' when the human text contains a code unit in ContainsRtl's ranges.
        Dim directionAttributes As String = If(options.PreferSvgTextDirectionRtl OrElse ContainsRtl(result.HumanText), " direction=""rtl"" unicode-bidi=""plaintext""", String.Empty)

        ' The viewBox matches width and height one-to-one, so every coordinate below is in output
        ' pixels.
        sb.AppendLine(String.Format("<svg xmlns=""http://www.w3.org/2000/svg"" width=""{0}"" height=""{1}"" viewBox=""0 0 {2} {3}"" role=""img"" aria-label=""{4} barcode"">", width, height, width, height, XmlEscape(result.Type.ToString())))
        If Not options.TransparentBackground Then
            sb.AppendLine(String.Format("  <rect width=""100%"" height=""100%"" fill=""{0}""/>", XmlEscape(options.BackColor)))
        End If

        ' Stays False for matrix codes and non-retail linear codes, which leaves the text to the
        ' fallback below.
        Dim textRendered As Boolean = False
        If result.Kind = BarcodeContentKind.Linear1D Then
            textRendered = RenderLinear(sb, result, options, width, height, drawTop, drawHeight, margin, textArea, visualStyle)
        Else
            RenderMatrix(sb, result, options, width, height, drawTop, drawHeight)
        End If

        If Not textRendered AndAlso options.ShowText AndAlso options.TextPosition <> TextPosition.None AndAlso Not String.IsNullOrEmpty(result.HumanText) Then
            ' The y value is a text baseline: top text sits one font size below the margin, and
            ' bottom text sits on the bottom margin.
            Dim textY As Integer = If(options.TextPosition = TextPosition.Top, margin + options.FontSize, height - margin)
            sb.AppendLine(String.Format("  <text x=""{0}"" y=""{1}"" text-anchor=""middle"" font-family=""{2}"" font-size=""{3}"" fill=""{4}""{5}>{6}</text>", width \ 2, textY, XmlEscape(options.FontName), options.FontSize.ToString(CultureInfo.InvariantCulture), XmlEscape(options.ForeColor), directionAttributes, XmlEscape(result.HumanText)))
        End If

        sb.AppendLine("</svg>")
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Draws the 1D bars and returns True only when the retail path has already written the human
    ''' text, so that Render skips its own text.
    ''' </summary>
    Private Shared Function RenderLinear(sb As StringBuilder, result As BarcodeResult, options As BarcodeOptions, width As Integer, height As Integer, drawTop As Integer, drawHeight As Integer, margin As Integer, textArea As Integer, visualStyle As BarcodeVisualStyle) As Boolean
        Dim textRendered As Boolean
        Dim count As Integer = result.LinearModules.Count
        ' An empty module list is treated as an encoder failure rather than drawn as a blank
        ' image; it also guards the division by count below.
        If count = 0 Then
            Throw New InvalidOperationException("Barcode encoder returned no modules.")
        End If

        ' Modules get a whole-pixel width and the leftover pixels centre the bars. Width 300,
        ' margin 10 and 95 modules give available 280, module width 2, barcode width 190 and
        ' startX 10 + 45 = 55. If there are more modules than available pixels, the width stays 1
        ' and the bars run past the right margin.
        Dim available As Integer = Math.Max(1, width - 2 * margin)
        Dim moduleWidth As Integer = Math.Max(1, available \ count)
        Dim barcodeWidth As Integer = count * moduleWidth
        Dim startX As Integer = margin + Math.Max(0, (available - barcodeWidth) \ 2)

        ' Geometry is bundled so that the retail text and bearer helpers position against the same
        ' numbers.
        Dim layout As New LinearLayout()
        layout.Count = count
        layout.TextArea = textArea
        layout.DrawTop = drawTop
        layout.DrawHeight = drawHeight
        layout.ModuleWidth = moduleWidth
        layout.BarcodeWidth = barcodeWidth
        layout.Left = startX
        layout.Margin = margin

        If IsRetailLinearStyle(result, visualStyle) Then
            ' Guard bars grow by half the text band, at least 2 but never more than the band: a
            ' 22-pixel band gives 11, a 3-pixel band gives 2, a 1-pixel band gives 1, and no text
            ' gives 0.
            Dim guardExtension As Integer = If(textArea > 0, Math.Min(Math.Max(2, textArea \ 2), textArea), 0)
            For i As Integer = 0 To count - 1
                If result.LinearModules(i) Then
                    Dim barHeight As Integer = drawHeight
                    Dim barTop As Integer = drawTop
                    If IsRetailGuardModule(result.Type, i, count) Then
                        barHeight = barHeight + guardExtension
                        ' With bottom text the extension reaches down into the band; with top text
                        ' the bar top moves up into the band instead.
                        If options.TextPosition = TextPosition.Top Then
                            barTop = drawTop - guardExtension
                        End If
                    End If
                    AppendRect(sb, startX + i * moduleWidth, barTop, moduleWidth, barHeight, options.ForeColor)
                End If
            Next
            ' Uses the same conditions as Render's fallback, so when this returns False no text is
            ' drawn at all.
            If options.ShowText AndAlso options.TextPosition <> TextPosition.None AndAlso Not String.IsNullOrEmpty(result.HumanText) Then
                RenderRetailHumanText(sb, result, options, layout, height)
                textRendered = True
            Else
                textRendered = False
            End If
        Else
            For i As Integer = 0 To count - 1
                If result.LinearModules(i) Then
                    AppendRect(sb, startX + i * moduleWidth, drawTop, moduleWidth, drawHeight, options.ForeColor)
                End If
            Next
            ' Non-retail linear codes leave their text to Render; only the ITF-14 carton style
            ' adds a bearer frame.
            If visualStyle = BarcodeVisualStyle.Itf14Carton Then
                RenderItf14BearerBars(sb, layout, options, width, height)
            End If
            textRendered = False
        End If
        Return textRendered
    End Function

    ''' <summary>
    ''' Width and height are clamped to at least 1 pixel, and numbers use the invariant culture so
    ''' the output does not depend on the current culture.
    ''' </summary>
    Private Shared Sub AppendRect(sb As StringBuilder, x As Integer, y As Integer, w As Integer, h As Integer, color As String)
        sb.AppendLine(String.Format("  <rect x=""{0}"" y=""{1}"" width=""{2}"" height=""{3}"" fill=""{4}""/>", x.ToString(CultureInfo.InvariantCulture), y.ToString(CultureInfo.InvariantCulture), Math.Max(1, w).ToString(CultureInfo.InvariantCulture), Math.Max(1, h).ToString(CultureInfo.InvariantCulture), XmlEscape(color)))
    End Sub

    ''' <summary>
    ''' Splits retail digits into the groups printed under each half of the symbol. Module indices
    ''' assume the full symbol lengths checked in IsRetailGuardModule, and text that is too short
    ''' falls back to one centred string.
    ''' </summary>
    Private Shared Sub RenderRetailHumanText(sb As StringBuilder, result As BarcodeResult, options As BarcodeOptions, layout As LinearLayout, height As Integer)
        Dim text As String = If(result.HumanText, "")
        Dim textY As Integer = If(options.TextPosition = TextPosition.Top, layout.Margin + options.FontSize, height - layout.Margin)
        ' Retail digits prefer OCR-style fonts, with the configured font last in the CSS fallback
        ' list.
        Dim fontFamily As String = "OCR-B, OCRB, OCR A Extended, " & options.FontName

        Select Case result.Type
            Case BarcodeType.Ean13
                ' EAN-13: the first digit is end-anchored one module left of the start guard.
                ' Digits 2-7 centre over modules 3-45, between the start and centre guards, and
                ' digits 8-13 centre over modules 50-92.
                If text.Length >= 13 Then
                    AppendText(sb, text.Substring(0, 1), layout.Left - layout.ModuleWidth, textY, "end", fontFamily, options)
                    AppendText(sb, text.Substring(1, 6), ModuleCenter(layout, 3, 45), textY, "middle", fontFamily, options)
                    AppendText(sb, text.Substring(7, 6), ModuleCenter(layout, 50, 92), textY, "middle", fontFamily, options)
                    Return
                End If
                AppendText(sb, text, ModuleCenter(layout, 0, layout.Count), textY, "middle", fontFamily, options)
            Case BarcodeType.UpcA
                ' UPC-A: the first and last digits go outside the bars. The inner ranges start at
                ' 10 and end at 85, skipping the seven modules each of those digits occupies next
                ' to the outer guards.
                If text.Length >= 12 Then
                    AppendText(sb, text.Substring(0, 1), layout.Left - layout.ModuleWidth, textY, "end", fontFamily, options)
                    AppendText(sb, text.Substring(1, 5), ModuleCenter(layout, 10, 45), textY, "middle", fontFamily, options)
                    AppendText(sb, text.Substring(6, 5), ModuleCenter(layout, 50, 85), textY, "middle", fontFamily, options)
                    AppendText(sb, text.Substring(11, 1), layout.Left + layout.BarcodeWidth + layout.ModuleWidth, textY, "start", fontFamily, options)
                    Return
                End If
                AppendText(sb, text, ModuleCenter(layout, 0, layout.Count), textY, "middle", fontFamily, options)
            Case BarcodeType.Ean8
                ' EAN-8 has no outside digits: four digits centre over modules 3-31 and four over
                ' modules 36-64.
                If text.Length >= 8 Then
                    AppendText(sb, text.Substring(0, 4), ModuleCenter(layout, 3, 31), textY, "middle", fontFamily, options)
                    AppendText(sb, text.Substring(4, 4), ModuleCenter(layout, 36, 64), textY, "middle", fontFamily, options)
                    Return
                End If
                AppendText(sb, text, ModuleCenter(layout, 0, layout.Count), textY, "middle", fontFamily, options)
            Case BarcodeType.UpcE
                ' UPC-E: the first and eighth characters go outside the bars, and six digits
                ' centre over modules 3-45, before the end guard.
                If text.Length >= 8 Then
                    AppendText(sb, text.Substring(0, 1), layout.Left - layout.ModuleWidth, textY, "end", fontFamily, options)
                    AppendText(sb, text.Substring(1, 6), ModuleCenter(layout, 3, 45), textY, "middle", fontFamily, options)
                    AppendText(sb, text.Substring(7, 1), layout.Left + layout.BarcodeWidth + layout.ModuleWidth, textY, "start", fontFamily, options)
                    Return
                End If
                AppendText(sb, text, ModuleCenter(layout, 0, layout.Count), textY, "middle", fontFamily, options)
            Case Else
                AppendText(sb, text, ModuleCenter(layout, 0, layout.Count), textY, "middle", fontFamily, options)
        End Select
    End Sub

    Private Shared Sub AppendText(sb As StringBuilder, text As String, x As Integer, y As Integer, anchor As String, fontFamily As String, options As BarcodeOptions)
        sb.AppendLine(String.Format("  <text x=""{0}"" y=""{1}"" text-anchor=""{2}"" font-family=""{3}"" font-size=""{4}"" fill=""{5}"">{6}</text>", x.ToString(CultureInfo.InvariantCulture), y.ToString(CultureInfo.InvariantCulture), anchor, XmlEscape(fontFamily), options.FontSize.ToString(CultureInfo.InvariantCulture), XmlEscape(options.ForeColor), XmlEscape(text)))
    End Sub

    ''' <summary>
    ''' Returns the pixel midpoint between two module boundaries; the end is pushed past the start
    ''' so an empty range still spans one module. With Left 55 and module width 2, modules 3-45 give
    ''' 61 and 145, so the midpoint is 103.
    ''' </summary>
    Private Shared Function ModuleCenter(layout As LinearLayout, startModule As Integer, endModule As Integer) As Integer
        Dim startX As Integer = layout.Left + Math.Max(0, startModule) * layout.ModuleWidth
        Dim endX As Integer = layout.Left + Math.Max(startModule + 1, endModule) * layout.ModuleWidth
        Return startX + (endX - startX) \ 2
    End Function

    ''' <summary>
    ''' Frames the bars with four rects of bearer thickness. The frame covers the bar area widened
    ''' by a quiet zone on each side and is clipped to the canvas.
    ''' </summary>
    Private Shared Sub RenderItf14BearerBars(sb As StringBuilder, layout As LinearLayout, options As BarcodeOptions, width As Integer, height As Integer)
        ' With module width 2 and margin 10, the bearer is 6 pixels and the quiet zone is max(20,
        ' 10) = 20 pixels.
        Dim bearer As Integer = Math.Max(2, layout.ModuleWidth * 3)
        Dim quietZone As Integer = Math.Max(layout.ModuleWidth * 10, layout.Margin)
        Dim x1 As Integer = Math.Max(0, layout.Left - quietZone)
        Dim x2 As Integer = Math.Min(width, layout.Left + layout.BarcodeWidth + quietZone)
        Dim y1 As Integer = Math.Max(0, layout.DrawTop)
        Dim y2 As Integer = Math.Min(height, layout.DrawTop + layout.DrawHeight)
        Dim boxWidth As Integer = Math.Max(1, x2 - x1)
        Dim boxHeight As Integer = Math.Max(1, y2 - y1)
        ' The top and bottom bars span the full box width and the side bars span its height, so
        ' they overlap at the corners and lie inside the bar area.
        AppendRect(sb, x1, y1, boxWidth, bearer, options.ForeColor)
        AppendRect(sb, x1, y2 - bearer, boxWidth, bearer, options.ForeColor)
        AppendRect(sb, x1, y1, bearer, boxHeight, options.ForeColor)
        AppendRect(sb, x2 - bearer, y1, bearer, boxHeight, options.ForeColor)
    End Sub

    ''' <summary>
    ''' An explicit style wins regardless of barcode type. Auto maps EAN/UPC to Retail, ITF-14 to
    ''' Itf14Carton, GS1-128 to Gs1Label and every other type to ScannerSafe.
    ''' </summary>
    Private Shared Function ResolveVisualStyle(result As BarcodeResult, options As BarcodeOptions) As BarcodeVisualStyle
        Dim requested As BarcodeVisualStyle = If(options Is Nothing, BarcodeVisualStyle.Auto, options.VisualStyle)
        If requested <> BarcodeVisualStyle.Auto Then
            Return requested
        End If
        If result Is Nothing Then
            Return BarcodeVisualStyle.ScannerSafe
        End If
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
    ''' Negative margins become 0, and CompactThermal caps the margin at 4 pixels.
    ''' </summary>
    Private Shared Function EffectiveMargin(options As BarcodeOptions, visualStyle As BarcodeVisualStyle) As Integer
        Dim margin As Integer = Math.Max(0, options.Margin)
        If visualStyle = BarcodeVisualStyle.CompactThermal Then
            Return Math.Min(margin, 4)
        End If
        Return margin
    End Function

    ''' <summary>
    ''' Pixels reserved for human text: 0 whenever no text will be shown, otherwise the font size
    ''' plus a style padding of 10 (Retail), 12 (Gs1Label), 4 (CompactThermal) or 8. A 12-point font
    ''' in Retail reserves 22 pixels.
    ''' </summary>
    Private Shared Function HumanTextArea(result As BarcodeResult, options As BarcodeOptions, visualStyle As BarcodeVisualStyle) As Integer
        If result Is Nothing OrElse options Is Nothing Then
            Return 0
        End If
        If Not options.ShowText OrElse options.TextPosition = TextPosition.None Then
            Return 0
        End If
        If String.IsNullOrEmpty(result.HumanText) Then
            Return 0
        End If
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
    ''' The retail layout applies only when the Retail style meets an EAN/UPC type; Retail forced
    ''' onto another symbology draws plain bars.
    ''' </summary>
    Private Shared Function IsRetailLinearStyle(result As BarcodeResult, visualStyle As BarcodeVisualStyle) As Boolean
        If visualStyle <> BarcodeVisualStyle.Retail Then
            Return False
        End If
        If result Is Nothing Then
            Return False
        End If
        Select Case result.Type
            Case BarcodeType.Ean13, BarcodeType.Ean8, BarcodeType.UpcA, BarcodeType.UpcE
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Guard modules are recognised only when the count is 95, 67 or 51; any other count lengthens
    ''' no bars. For EAN-13 and UPC-A this means the 3-module start and end guards plus the centre
    ''' guard at modules 45-49.
    ''' </summary>
    Private Shared Function IsRetailGuardModule(barcodeType As BarcodeType, index As Integer, count As Integer) As Boolean
        Select Case barcodeType
            Case BarcodeType.Ean13, BarcodeType.UpcA
                Return count = 95 AndAlso (index < 3 OrElse (index >= 45 AndAlso index < 50) OrElse index >= 92)
            Case BarcodeType.Ean8
                Return count = 67 AndAlso (index < 3 OrElse (index >= 31 AndAlso index < 36) OrElse index >= 64)
            Case BarcodeType.UpcE
                Return count = 51 AndAlso (index < 3 OrElse index >= 45)
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Draws each dark cell as a square. The module size is the largest whole number that fits both
    ''' the width inside the margins and the drawing height, and the grid is centred in both
    ''' directions.
    ''' </summary>
    Private Shared Sub RenderMatrix(sb As StringBuilder, result As BarcodeResult, options As BarcodeOptions, width As Integer, height As Integer, drawTop As Integer, drawHeight As Integer)
        If result.Matrix Is Nothing Then
            Throw New InvalidOperationException("Barcode encoder returned no matrix.")
        End If
        Dim rows As Integer = result.Matrix.GetLength(0)
        Dim cols As Integer = result.Matrix.GetLength(1)
        Dim available As Integer = Math.Max(1, width - 2 * options.Margin)
        ' A 25 x 25 matrix in 280 by 160 pixels gets min(11, 6) = 6-pixel modules and a 150-pixel
        ' square, offset 65 from the margin and 5 from drawTop.
        Dim moduleSize As Integer = Math.Max(1, Math.Min(available \ cols, drawHeight \ rows))
        Dim matrixWidth As Integer = cols * moduleSize
        Dim matrixHeight As Integer = rows * moduleSize
        Dim offsetX As Integer = options.Margin + Math.Max(0, (available - matrixWidth) \ 2)
        Dim offsetY As Integer = drawTop + Math.Max(0, (drawHeight - matrixHeight) \ 2)

        For row As Integer = 0 To rows - 1
            For col As Integer = 0 To cols - 1
                If result.Matrix(row, col) Then
                    sb.AppendLine(String.Format("  <rect x=""{0}"" y=""{1}"" width=""{2}"" height=""{3}"" fill=""{4}""/>", offsetX + col * moduleSize, offsetY + row * moduleSize, moduleSize, moduleSize, XmlEscape(options.ForeColor)))
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Nothing becomes an empty string before escaping, so a missing color or font name still
    ''' yields an attribute value.
    ''' </summary>
    Private Shared Function XmlEscape(value As String) As String
        Return SecurityElement.Escape(If(value, String.Empty))
    End Function

    ''' <summary>
    ''' Checks UTF-16 code units, not whole code points, and returns True at the first unit inside
    ''' any of the three fixed ranges.
    ''' </summary>
    Private Shared Function ContainsRtl(value As String) As Boolean
        If String.IsNullOrEmpty(value) Then
            Return False
        End If
        For i As Integer = 0 To value.Length - 1
            Dim code As Integer = AscW(value(i))
            If (code >= 1424 AndAlso code <= 2303) OrElse (code >= 64285 AndAlso code <= 65023) OrElse (code >= 65136 AndAlso code <= 65279) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Value-type bundle of the geometry computed in RenderLinear; it is passed by value, so each
    ''' helper reads its own copy.
    ''' </summary>
    Private Structure LinearLayout
        Public Count As Integer
        Public TextArea As Integer
        Public DrawTop As Integer
        Public DrawHeight As Integer
        Public ModuleWidth As Integer
        Public BarcodeWidth As Integer
        Public Left As Integer
        Public Margin As Integer
    End Structure

End Class
