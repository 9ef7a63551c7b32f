' Shows how an installed printer's driver page settings line up with the current label template
' and with its saved thermal calibration profile, and can print a one-page test of that layout.
' The constructor and the combo handlers keep the printer combo, the layout-mode combo and the
' text report in step: a printer change reloads that printer's stored layout mode, and then the
' report is rebuilt. The report and the test print resolve the layout mode the same way through
' ResolveLayoutMode and use CurrentPage for the template size. The canvas and calibration math
' works in hundredths of an inch, the unit of PageBounds and PrintableArea, and the test page is
' drawn with GraphicsUnit.Display, which on printers is that same unit.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.Text
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Printing
Imports BarcodeTemplate.Core.Rendering

Namespace Forms
Public Class FrmPrinterDiagnostics
    ''' <summary>
    ''' May be Nothing. CurrentPage then supplies a default LabelPage, and the report shows an empty
    ''' template code.
    ''' </summary>
    Private ReadOnly _template As LabelTemplate

    ''' <summary>
    ''' Chains with Nothing, so the form still works and reports against a default LabelPage.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing)
    End Sub

    Public Sub New(template As LabelTemplate)
        InitializeComponent()
        _template = template

        ' Order matters here. Printers are listed first because selecting the stored layout needs
        ' a selected printer name, and the inspection runs last so the report reflects both
        ' selections. Selecting a printer here raises cmbPrinter_SelectedIndexChanged, but
        ' SelectStoredLayoutForPrinter returns at its empty-combo guard until PopulateLayoutModes
        ' has filled the layout list.
        PopulatePrinters()
        PopulateLayoutModes()
        InspectSelectedPrinter()
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles _btnRefresh.Click
        ' PopulatePrinters keeps the previous selection when the printer still exists, so a
        ' refresh normally leaves the report on the same printer.
        PopulatePrinters()
        InspectSelectedPrinter()
    End Sub

    Private Sub btnInspect_Click(sender As Object, e As EventArgs) Handles _btnInspect.Click
        InspectSelectedPrinter()
    End Sub

    Private Sub cmbPrinter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _cmbPrinter.SelectedIndexChanged
        ' The stored layout is selected before inspecting, so the report starts from the new
        ' printer's saved mode. Changing the layout selection can also raise
        ' cmbLayout_SelectedIndexChanged, so the report may be rebuilt twice.
        SelectStoredLayoutForPrinter()
        InspectSelectedPrinter()
    End Sub

    Private Sub cmbLayout_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _cmbWindowsBitmapLayout.SelectedIndexChanged
        InspectSelectedPrinter()
    End Sub

    Private Sub btnPrintDiagnostic_Click(sender As Object, e As EventArgs) Handles _btnPrintDiagnostic.Click
        PrintDiagnostic()
    End Sub

    Private Sub PopulatePrinters()
        ' Captured before Clear, because clearing the items also drops the current selection.
        Dim selectedPrinter As String = SelectedPrinterName()
        _cmbPrinter.Items.Clear()

        Try
            For Each printerName As String In PrinterSettings.InstalledPrinters
                _cmbPrinter.Items.Add(printerName)
            Next
        Catch ex As Exception
            _txtDiagnostics.Text = "Unable to enumerate installed printers." & Environment.NewLine & ex.Message
            SetStatus("Printer enumeration failed.")
            ' Returns before any selection is made, so the combo keeps only the printers added
            ' before the failure.
            Return
        End Try

        ' The selection falls back in order: the previous choice, then the system default printer,
        ' then the first listed printer. Matches ignore case.
        If Not String.IsNullOrWhiteSpace(selectedPrinter) Then
            SelectComboText(_cmbPrinter, selectedPrinter)
        End If

        If _cmbPrinter.SelectedIndex < 0 Then
            Try
                ' A new PrinterSettings carries the default printer's name. A failure while
                ' reading it is swallowed so that the first-item fallback below still applies.
                Dim defaultSettings As PrinterSettings = New PrinterSettings()
                If Not String.IsNullOrWhiteSpace(defaultSettings.PrinterName) Then SelectComboText(_cmbPrinter, defaultSettings.PrinterName)
            Catch
            End Try
        End If

        If _cmbPrinter.SelectedIndex < 0 AndAlso _cmbPrinter.Items.Count > 0 Then _cmbPrinter.SelectedIndex = 0
    End Sub

    Private Sub PopulateLayoutModes()
        _cmbWindowsBitmapLayout.Items.Clear()

        ' The values are added as boxed enum objects rather than strings. SelectedLayoutMode can
        ' then cast them directly, and their ToString names are what SelectComboText compares
        ' against.
        For Each modeValue As Object In [Enum].GetValues(GetType(WindowsBitmapLayoutMode))
            _cmbWindowsBitmapLayout.Items.Add(modeValue)
        Next

        SelectStoredLayoutForPrinter()
    End Sub

    Private Sub SelectStoredLayoutForPrinter()
        ' Guards the call made while the printer combo is filled, which happens before this list
        ' has any items.
        If _cmbWindowsBitmapLayout.Items.Count = 0 Then Return

        ' Looks up the thermal-mode profile by the selected printer name, which is an empty string
        ' when no printer is selected.
        Dim profile As PrinterCalibrationProfile = PrinterCalibrationProfileStore.LoadForPrinterSafe(SelectedPrinterName(), PrinterMode.Thermal)
        ' Matches the profile's stored mode by its enum name. If nothing matches, the first enum
        ' value is selected instead.
        SelectComboText(_cmbWindowsBitmapLayout, profile.WindowsBitmapLayoutMode.ToString())

        If _cmbWindowsBitmapLayout.SelectedIndex < 0 Then _cmbWindowsBitmapLayout.SelectedIndex = 0
    End Sub

    Private Sub InspectSelectedPrinter()
        Dim printerName As String = SelectedPrinterName()
        ' Both exits and the failure path write to the report box and the status label. A failure
        ' shows the full exception text, including the stack trace.
        If String.IsNullOrWhiteSpace(printerName) Then
            _txtDiagnostics.Text = "No installed printer is selected."
            SetStatus("No printer selected.")
            Return
        End If

        Try
            _txtDiagnostics.Text = BuildDiagnosticsText(printerName)
            SetStatus("Diagnostics loaded for " & printerName & ".")
        Catch ex As Exception
            _txtDiagnostics.Text = ex.ToString()
            SetStatus("Diagnostics failed.")
        End Try
    End Sub

    Private Function BuildDiagnosticsText(printerName As String) As String
        ' A fresh PrinterSettings reads the driver's defaults for this printer without touching
        ' any print job.
        Dim settings As PrinterSettings = New PrinterSettings()
        settings.PrinterName = printerName

        Dim text As StringBuilder = New StringBuilder()
        Dim requestedMode As WindowsBitmapLayoutMode = SelectedLayoutMode()
        Dim virtualPrinter As Boolean = PrinterDeviceClassifier.IsVirtualFilePrinter(printerName)
        ' The requested mode is the combo choice. The resolved mode is what the test print would
        ' actually use, with Auto turned into a concrete mode.
        Dim resolvedMode As WindowsBitmapLayoutMode = ResolveLayoutMode(requestedMode, virtualPrinter)
        Dim page As LabelPage = CurrentPage()

        AppendHeader(text, "Printer")
        AppendMetric(text, "Name", settings.PrinterName)
        AppendMetric(text, "Valid", settings.IsValid.ToString())
        AppendMetric(text, "Virtual/file detected", virtualPrinter.ToString())
        AppendMetric(text, "Requested WindowsBitmap layout", requestedMode.ToString())
        AppendMetric(text, "Resolved WindowsBitmap layout", resolvedMode.ToString())

        ' Page details are read only for a valid printer, so an invalid one reports just the name,
        ' validity and layout lines.
        If settings.IsValid Then
            Dim pageSettings As PageSettings = settings.DefaultPageSettings
            Dim defaultPaper As PaperSize = pageSettings.PaperSize
            Dim printableArea As RectangleF = pageSettings.PrintableArea
            Dim pageBounds As Rectangle = pageSettings.Bounds
            Dim margins As Margins = pageSettings.Margins
            Dim printerResolution As PrinterResolution = pageSettings.PrinterResolution

            AppendMetric(text, "Paper", defaultPaper.PaperName)
            AppendMetric(text, "Paper size", FormatHundredthsSize(defaultPaper.Width, defaultPaper.Height))
            AppendMetric(text, "Page bounds", FormatRectangle(pageBounds))
            AppendMetric(text, "Printable area", FormatRectangle(printableArea))
            AppendMetric(text, "Hard margins", FormatHundredthsPoint(pageSettings.HardMarginX, pageSettings.HardMarginY))
            AppendMetric(text, "Margins", FormatMargins(margins))
            AppendMetric(text, "Landscape", pageSettings.Landscape.ToString())
            AppendMetric(text, "Paper source", If(pageSettings.PaperSource Is Nothing, "", pageSettings.PaperSource.SourceName))
            AppendMetric(text, "Resolution", FormatResolution(printerResolution))
            AppendMetric(text, "Supports color", settings.SupportsColor.ToString())
            AppendMetric(text, "Can duplex", settings.CanDuplex.ToString())
        End If

        AppendHeader(text, "Template")
        AppendMetric(text, "Template code", If(_template Is Nothing, "", _template.TemplateCode))
        AppendMetric(text, "Template size", page.WidthMm.ToString("0.##", CultureInfo.InvariantCulture) & " x " & page.HeightMm.ToString("0.##", CultureInfo.InvariantCulture) & " mm")
        AppendMetric(text, "Template dpi", page.Dpi.ToString(CultureInfo.InvariantCulture))
        AppendMetric(text, "Template dots", UnitConverter.MmToPixels(page.WidthMm, page.Dpi).ToString(CultureInfo.InvariantCulture) & " x " & UnitConverter.MmToPixels(page.HeightMm, page.Dpi).ToString(CultureInfo.InvariantCulture))
        ' Shows the paper size that ExactTemplateSize printing would request. For example, 50 mm
        ' becomes 50 / 25.4 * 100 = 196.85, which rounds to 197 hundredths of an inch.
        AppendMetric(text, "Exact paper request", FormatHundredthsSize(MmToHundredthsInch(page.WidthMm), MmToHundredthsInch(page.HeightMm)))

        ' The stored profile shows what was saved. The effective profile, built from the stored
        ' one, supplies the DPI, offsets and thermal settings reported below.
        Dim storedProfile As PrinterCalibrationProfile = PrinterCalibrationProfileStore.LoadForPrinterSafe(printerName, PrinterMode.Thermal)
        Dim effective As PrinterCalibrationProfile = PrinterResolutionResolver.CreateEffectiveProfile(storedProfile, printerName, PrinterMode.Thermal)
        ' The effective DPI is derived with the template DPI as input, and the final dot counts
        ' below use it in place of the template DPI.
        Dim productionLogicalDpiX As Integer = effective.EffectiveDpiX(page.Dpi)
        Dim productionLogicalDpiY As Integer = effective.EffectiveDpiY(page.Dpi)

        AppendHeader(text, "Production profile")
        AppendMetric(text, "Exact printer profile saved", PrinterCalibrationProfileStore.HasExactProfileForPrinter(printerName, PrinterMode.Thermal).ToString())
        AppendMetric(text, "Profile name", effective.ProfileName)
        ' A stored head DPI of zero or less is shown as Auto.
        AppendMetric(text, "Stored head DPI", If(storedProfile.HeadDpiX <= 0, "Auto", storedProfile.HeadDpiX.ToString(CultureInfo.InvariantCulture)) & " x " & If(storedProfile.HeadDpiY <= 0, "Auto", storedProfile.HeadDpiY.ToString(CultureInfo.InvariantCulture)))
        AppendMetric(text, "Effective production DPI", productionLogicalDpiX.ToString(CultureInfo.InvariantCulture) & " x " & productionLogicalDpiY.ToString(CultureInfo.InvariantCulture))
        AppendMetric(text, "Final production dots", UnitConverter.MmToPixels(page.WidthMm, productionLogicalDpiX).ToString(CultureInfo.InvariantCulture) & " x " & UnitConverter.MmToPixels(page.HeightMm, productionLogicalDpiY).ToString(CultureInfo.InvariantCulture))
        AppendMetric(text, "Signed offset", effective.XOffsetMm.ToString("0.###", CultureInfo.InvariantCulture) & " mm, " & effective.YOffsetMm.ToString("0.###", CultureInfo.InvariantCulture) & " mm")
        AppendMetric(text, "Content scale", effective.ScalePercent.ToString("0.##", CultureInfo.InvariantCulture) & "%")
        AppendMetric(text, "Monochrome", "Threshold " & effective.MonochromeThreshold.ToString(CultureInfo.InvariantCulture) & ", images " & effective.DitherMode.ToString())
        AppendMetric(text, "Thermal controls", "Darkness " & effective.Darkness.ToString(CultureInfo.InvariantCulture) & ", speed " & effective.Speed.ToString(CultureInfo.InvariantCulture) & ", media " & effective.MediaMode)

        AppendHeader(text, "Interpretation")
        ' This wording restates ResolveLayoutMode's rule for Auto, so the two must change
        ' together.
        If virtualPrinter Then
            text.AppendLine("This printer matches a virtual/file printer marker. Auto layout keeps the driver page size and places the label on that page.")
        Else
            text.AppendLine("This printer does not match the virtual/file markers. Auto layout requests the exact template paper size.")
        End If
        text.AppendLine("Use Print Diagnostic to send one direct printer job with visible page, printable-area, and template rectangles.")

        Return text.ToString()
    End Function

    Private Sub PrintDiagnostic()
        Dim printerName As String = SelectedPrinterName()
        ' Checked up front, so an empty selection gets an informational message instead of
        ' reaching the print path.
        If String.IsNullOrWhiteSpace(printerName) Then
            MessageBox.Show(Me, "Select an installed printer before printing diagnostics.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim page As LabelPage = CurrentPage()
        Dim requestedMode As WindowsBitmapLayoutMode = SelectedLayoutMode()
        Dim virtualPrinter As Boolean = PrinterDeviceClassifier.IsVirtualFilePrinter(printerName)
        ' Resolved here, before printing, so the page handler draws with the same modes the paper
        ' size was chosen for.
        Dim resolvedMode As WindowsBitmapLayoutMode = ResolveLayoutMode(requestedMode, virtualPrinter)

        Try
            Using printDocument As PrintDocument = New PrintDocument()
                printDocument.DocumentName = "Barcode Template Printer Diagnostic"
                printDocument.PrinterSettings.PrinterName = printerName

                ' Throwing sends an invalid printer to the Catch below, which reports it in an
                ' error message box.
                If Not printDocument.PrinterSettings.IsValid Then
                    Throw New InvalidOperationException("Selected printer is not valid: " & printerName)
                End If

                ' Margins and orientation are reset on both the printer's default page settings
                ' and the document's own page settings, so the page is portrait with zero soft
                ' margins.
                printDocument.OriginAtMargins = False
                printDocument.PrinterSettings.DefaultPageSettings.Margins = New Margins(0, 0, 0, 0)
                printDocument.PrinterSettings.DefaultPageSettings.Landscape = False
                printDocument.DefaultPageSettings.Margins = New Margins(0, 0, 0, 0)
                printDocument.DefaultPageSettings.Landscape = False

                ' A custom paper size at the template's size is requested only for
                ' ExactTemplateSize. The virtual modes keep the driver's paper and scale the label
                ' onto it.
                If resolvedMode = WindowsBitmapLayoutMode.ExactTemplateSize Then
                    Dim exactPaper As PaperSize = New PaperSize("BarcodeLabel", MmToHundredthsInch(page.WidthMm), MmToHundredthsInch(page.HeightMm))
                    printDocument.PrinterSettings.DefaultPageSettings.PaperSize = exactPaper
                    printDocument.DefaultPageSettings.PaperSize = exactPaper
                End If

                ' The handler captures values computed before Print, and it sets HasMorePages to
                ' False so the job is always a single page.
                AddHandler printDocument.PrintPage, Sub(sender As Object, e As PrintPageEventArgs)
                                                        DrawDiagnosticPage(e, printerName, page, requestedMode, resolvedMode, virtualPrinter)
                                                        e.HasMorePages = False
                                                    End Sub
                printDocument.Print()
            End Using

            ' Success is reported once Print returns without throwing.
            SetStatus("Diagnostic print sent to " & printerName & ".")
            MessageBox.Show(Me, "Diagnostic print sent to " & printerName & ".", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            SetStatus("Diagnostic print failed.")
            MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub DrawDiagnosticPage( _
        e As PrintPageEventArgs, _
        printerName As String, _
        page As LabelPage, _
        requestedMode As WindowsBitmapLayoutMode, _
        resolvedMode As WindowsBitmapLayoutMode, _
        virtualPrinter As Boolean)

        Dim g As Graphics = e.Graphics
        ' Display units on a printer are hundredths of an inch, matching PageBounds, PrintableArea
        ' and the canvas math, so the rectangles can be drawn without conversion.
        g.PageUnit = GraphicsUnit.Display
        ' Antialiasing and interpolation are turned off so the outlines print as crisp lines.
        g.SmoothingMode = SmoothingMode.None
        g.InterpolationMode = InterpolationMode.NearestNeighbor
        g.PixelOffsetMode = PixelOffsetMode.Half

        Dim physicalPage As RectangleF = RectangleToRectangleF(e.PageBounds)
        ' If the driver reports degenerate bounds, the page is assumed to be 850 x 1100
        ' hundredths, that is 8.5 x 11 inches.
        If physicalPage.Width <= 1F OrElse physicalPage.Height <= 1F Then physicalPage = New RectangleF(0F, 0F, 850F, 1100F)

        Dim printableArea As RectangleF = e.PageSettings.PrintableArea
        If printableArea.Width <= 1F OrElse printableArea.Height <= 1F Then printableArea = physicalPage

        ' The profile is rebuilt at print time. The requested mode, not the resolved one, is
        ' copied into it before Normalize is called.
        Dim storedProfile As PrinterCalibrationProfile = PrinterCalibrationProfileStore.LoadForPrinterSafe(printerName, PrinterMode.Thermal)
        Dim profile As PrinterCalibrationProfile = PrinterResolutionResolver.CreateEffectiveProfile(storedProfile, printerName, PrinterMode.Thermal)
        profile.WindowsBitmapLayoutMode = requestedMode
        profile.Normalize()
        ' The canvas comes from the resolved mode, and the calibrated rectangle is placed relative
        ' to that canvas.
        Dim canvas As RectangleF = CreateCanvasRectangle(e, page, resolvedMode)
        Dim calibratedPreview As RectangleF = CreateCalibratedContentRectangle(canvas, page, profile)
        ' The text box is inset 5 hundredths of an inch on each side and never shrinks below 20 in
        ' either dimension.
        Dim text As RectangleF = New RectangleF(canvas.X + 5F, canvas.Y + 5F, Math.Max(20F, canvas.Width - 10F), Math.Max(20F, canvas.Height - 10F))

        Using physicalPagePen As Pen = New Pen(Color.LightGray, 1F), printableAreaPen As Pen = New Pen(Color.RoyalBlue, 1F)
            Using canvasPen As Pen = New Pen(Color.Black, 2F), calibratedPen As Pen = New Pen(Color.Firebrick, 1F)
                Using guidePen As Pen = New Pen(Color.DarkGray, 1F), canvasBrush As SolidBrush = New SolidBrush(Color.White)
                    Using textBrush As SolidBrush = New SolidBrush(Color.Black), titleFont As Font = New Font("Segoe UI", 8F, FontStyle.Bold), bodyFont As Font = New Font("Segoe UI", 5.5F, FontStyle.Regular)
                        ' Drawing order sets what stays visible. The page and printable outlines
                        ' come first, the white canvas fill then covers them where they overlap,
                        ' and the canvas border, dashed calibration rectangle and guides are drawn
                        ' on top.
                        DrawRectangle(g, physicalPagePen, physicalPage)
                        DrawRectangle(g, printableAreaPen, printableArea)
                        g.FillRectangle(canvasBrush, canvas)
                        DrawRectangle(g, canvasPen, canvas)
                        calibratedPen.DashStyle = DashStyle.Dash
                        DrawRectangle(g, calibratedPen, calibratedPreview)
                        ' A negative inflate shrinks the canvas by 4 units on every side. The
                        ' guide is skipped when less than 4 units would remain in either
                        ' dimension.
                        Dim safeGuide As RectangleF = RectangleF.Inflate(canvas, -4F, -4F)
                        If safeGuide.Width > 4F AndAlso safeGuide.Height > 4F Then
                            DrawRectangle(g, guidePen, safeGuide)
                        End If
                        ' These two lines form a centre cross through the canvas.
                        g.DrawLine(guidePen, canvas.Left, canvas.Top + canvas.Height / 2F, canvas.Right, canvas.Top + canvas.Height / 2F)
                        g.DrawLine(guidePen, canvas.Left + canvas.Width / 2F, canvas.Top, canvas.Left + canvas.Width / 2F, canvas.Bottom)
                        ' Ten entries: a bold title, then nine body lines.
                        Dim lines As String() = New String(9) {}
                        lines(0) = "Printer Diagnostic"
                        lines(1) = "Printer: " & Shorten(printerName, 34)
                        lines(2) = "Virtual: " & virtualPrinter.ToString()
                        lines(3) = "Mode: " & requestedMode.ToString() & " -> " & resolvedMode.ToString()
                        lines(4) = "Template: " & page.WidthMm.ToString("0.##", CultureInfo.InvariantCulture) & " x " & page.HeightMm.ToString("0.##", CultureInfo.InvariantCulture) & " mm @ " & page.Dpi.ToString(CultureInfo.InvariantCulture) & " dpi"
                        lines(5) = "Production dots: " & profile.EffectiveDpiX(page.Dpi).ToString(CultureInfo.InvariantCulture) & " x " & profile.EffectiveDpiY(page.Dpi).ToString(CultureInfo.InvariantCulture) & " dpi; threshold " & profile.MonochromeThreshold.ToString(CultureInfo.InvariantCulture)
                        lines(6) = "Calibration: " & profile.XOffsetMm.ToString("0.##", CultureInfo.InvariantCulture) & ", " & profile.YOffsetMm.ToString("0.##", CultureInfo.InvariantCulture) & " mm; " & profile.ScalePercent.ToString("0.##", CultureInfo.InvariantCulture) & "% (red dashed)"
                        lines(7) = "Page: " & FormatRectangle(e.PageBounds)
                        lines(8) = "Printable: " & FormatRectangle(e.PageSettings.PrintableArea)
                        lines(9) = "Hard margin: " & FormatHundredthsPoint(e.PageSettings.HardMarginX, e.PageSettings.HardMarginY)
                        g.DrawString(lines(0), titleFont, textBrush, text)
                        ' Body lines start 14 units below the top and step 9 units each. The loop
                        ' stops once the next line would fall within 8 units of the text box's
                        ' bottom. For a 100-unit-tall canvas, the box is 90 tall, so body lines
                        ' sit at offsets 14 through 77; y then reaches 86, which is past 82, so
                        ' the hard-margin line is dropped.
                        Dim y As Single = text.Y + 14F
                        For index As Integer = 1 To lines.Length - 1
                            g.DrawString(lines(index), bodyFont, textBrush, New RectangleF(text.X, y, text.Width, 10F))
                            y += 9F
                            If y > text.Bottom - 8F Then Exit For
                        Next
                    End Using
                End Using
            End Using
        End Using
    End Sub

    Private Shared Function CreateCanvasRectangle(e As PrintPageEventArgs, page As LabelPage, layoutMode As WindowsBitmapLayoutMode) As RectangleF
        ' Template size and margins are converted to hundredths of an inch. Size is clamped to at
        ' least 1 and margins to at least 0, so the scale ratios below never divide by zero.
        Dim pageWidth As Single = Math.Max(1F, MmToHundredthsInchSingle(page.WidthMm))
        Dim pageHeight As Single = Math.Max(1F, MmToHundredthsInchSingle(page.HeightMm))
        Dim marginLeft As Single = Math.Max(0F, MmToHundredthsInchSingle(page.PrintMarginLeftMm))
        Dim marginTop As Single = Math.Max(0F, MmToHundredthsInchSingle(page.PrintMarginTopMm))
        Dim marginRight As Single = Math.Max(0F, MmToHundredthsInchSingle(page.PrintMarginRightMm))
        Dim marginBottom As Single = Math.Max(0F, MmToHundredthsInchSingle(page.PrintMarginBottomMm))

        If layoutMode = WindowsBitmapLayoutMode.ExactTemplateSize Then
            ' Exact mode draws the label unscaled, at the printable area's origin plus the
            ' template margins. Only the X and Y of that area are used here.
            Dim printableArea As RectangleF = EffectivePrintableArea(e, pageWidth, pageHeight, page.RespectPrinterPrintableArea)
            Return New RectangleF(printableArea.X + marginLeft, printableArea.Y + marginTop, pageWidth, pageHeight)
        End If

        ' Any other mode fits the template into the driver's page area minus the margins, keeping
        ' its aspect ratio.
        Dim virtualArea As RectangleF = VirtualPrinterArea(e, page.RespectPrinterPrintableArea, pageWidth, pageHeight)
        Dim availableX As Single = virtualArea.X + marginLeft
        Dim availableY As Single = virtualArea.Y + marginTop
        Dim availableWidth As Single = Math.Max(1F, virtualArea.Width - marginLeft - marginRight)
        Dim availableHeight As Single = Math.Max(1F, virtualArea.Height - marginTop - marginBottom)
        ' For example, a 400 x 600 area and a 50 x 30 mm template (196.85 x 118.11) give
        ' min(2.032, 5.08) = 2.032, so the canvas is 400 x 240.
        Dim virtualScale As Single = Math.Min(availableWidth / pageWidth, availableHeight / pageHeight)
        If virtualScale <= 0F Then virtualScale = 1F
        Dim canvasWidth As Single = Math.Max(1F, pageWidth * virtualScale)
        Dim canvasHeight As Single = Math.Max(1F, pageHeight * virtualScale)

        ' Centered mode adds half the slack on each axis, for example (600 - 240) / 2 = 180 down.
        ' Any other mode keeps the canvas at the top-left of the available area.
        If layoutMode = WindowsBitmapLayoutMode.VirtualPrinterCentered Then
            availableX += Math.Max(0F, (availableWidth - canvasWidth) / 2F)
            availableY += Math.Max(0F, (availableHeight - canvasHeight) / 2F)
        End If

        Return New RectangleF(availableX, availableY, canvasWidth, canvasHeight)
    End Function

    Private Shared Function CreateCalibratedContentRectangle(canvas As RectangleF, page As LabelPage, profile As PrinterCalibrationProfile) As RectangleF
        Dim pageWidth As Single = Math.Max(1F, MmToHundredthsInchSingle(page.WidthMm))
        Dim pageHeight As Single = Math.Max(1F, MmToHundredthsInchSingle(page.HeightMm))
        ' The ratios of canvas size to template size convert offsets into canvas units. In virtual
        ' modes the offset therefore grows or shrinks with the fitted canvas, while in exact mode
        ' the ratio is 1.
        Dim scaleX As Single = canvas.Width / pageWidth
        Dim scaleY As Single = canvas.Height / pageHeight
        Dim scale As Single = Convert.ToSingle(profile.ScalePercent / 100D)
        Dim offsetX As Single = MmToHundredthsInchSingle(profile.XOffsetMm) * scaleX
        Dim offsetY As Single = MmToHundredthsInchSingle(profile.YOffsetMm) * scaleY
        ' The scaled rectangle stays anchored at the offset top-left corner rather than the
        ' centre. For example, 95 percent of a 400-wide canvas gives 380, and a 1 mm X offset at a
        ' ratio of 2.032 moves it about 8 units.
        Return New RectangleF(canvas.X + offsetX, canvas.Y + offsetY, Math.Max(1F, canvas.Width * scale), Math.Max(1F, canvas.Height * scale))
    End Function

    ''' <summary>
    ''' Picks the area a virtual layout fits into. Without the printable-area setting it uses the
    ''' full page bounds from the origin, or the template size if the bounds are degenerate. With
    ''' the setting it prefers the printable area, then the page bounds, and finally 8.5 x 11
    ''' inches.
    ''' </summary>
    Private Shared Function VirtualPrinterArea(e As PrintPageEventArgs, respectPrintableArea As Boolean, pageWidth As Single, pageHeight As Single) As RectangleF
        If Not respectPrintableArea Then
            If e.PageBounds.Width > 1 AndAlso e.PageBounds.Height > 1 Then Return New RectangleF(0F, 0F, e.PageBounds.Width, e.PageBounds.Height)
            Return New RectangleF(0F, 0F, pageWidth, pageHeight)
        End If

        Dim printableArea As RectangleF = e.PageSettings.PrintableArea
        If printableArea.Width > 1F AndAlso printableArea.Height > 1F Then Return printableArea
        If e.PageBounds.Width > 1 AndAlso e.PageBounds.Height > 1 Then Return New RectangleF(0F, 0F, e.PageBounds.Width, e.PageBounds.Height)
        Return New RectangleF(0F, 0F, 850F, 1100F)
    End Function

    ''' <summary>
    ''' Clips the printable area to the template's size and starts it at no less than 0. It falls
    ''' back to the template rectangle at the origin when the setting is off or the driver reports
    ''' no usable area.
    ''' </summary>
    Private Shared Function EffectivePrintableArea(e As PrintPageEventArgs, pageWidth As Single, pageHeight As Single, respectPrintableArea As Boolean) As RectangleF
        If Not respectPrintableArea Then Return New RectangleF(0F, 0F, pageWidth, pageHeight)
        Dim printableArea As RectangleF = e.PageSettings.PrintableArea
        If printableArea.Width <= 1F OrElse printableArea.Height <= 1F Then Return New RectangleF(0F, 0F, pageWidth, pageHeight)

        Dim x As Single = Math.Max(0F, printableArea.X)
        Dim y As Single = Math.Max(0F, printableArea.Y)
        Dim right As Single = Math.Min(pageWidth, printableArea.Right)
        Dim bottom As Single = Math.Min(pageHeight, printableArea.Bottom)
        Dim width As Single = Math.Max(1F, right - x)
        Dim height As Single = Math.Max(1F, bottom - y)
        Return New RectangleF(x, y, width, height)
    End Function

    Private Function CurrentPage() As LabelPage
        ' Returns the template's own page object when there is one, or a default page when there
        ' is no template or no page.
        If _template IsNot Nothing AndAlso _template.Page IsNot Nothing Then Return _template.Page
        Return New LabelPage()
    End Function

    Private Function SelectedPrinterName() As String
        ' Returns an empty string rather than Nothing, and callers test for that with
        ' IsNullOrWhiteSpace.
        If _cmbPrinter.SelectedItem Is Nothing Then Return ""
        Return Convert.ToString(_cmbPrinter.SelectedItem, CultureInfo.InvariantCulture)
    End Function

    Private Function SelectedLayoutMode() As WindowsBitmapLayoutMode
        ' Enum items added by PopulateLayoutModes take the direct cast. Any other item is parsed
        ' by name ignoring case, and a failed parse, for example with no selection, gives
        ' AutoVirtualCompatible.
        If TypeOf _cmbWindowsBitmapLayout.SelectedItem Is WindowsBitmapLayoutMode Then Return CType(_cmbWindowsBitmapLayout.SelectedItem, WindowsBitmapLayoutMode)

        Try
            Return CType([Enum].Parse(GetType(WindowsBitmapLayoutMode), Convert.ToString(_cmbWindowsBitmapLayout.SelectedItem, CultureInfo.InvariantCulture), True), WindowsBitmapLayoutMode)
        Catch
            Return WindowsBitmapLayoutMode.AutoVirtualCompatible
        End Try
    End Function

    ''' <summary>
    ''' Explicit modes pass through unchanged. Auto becomes VirtualPrinterTopLeft for virtual/file
    ''' printers and ExactTemplateSize for everything else, so the result is never Auto.
    ''' </summary>
    Private Shared Function ResolveLayoutMode(mode As WindowsBitmapLayoutMode, virtualPrinter As Boolean) As WindowsBitmapLayoutMode
        If mode <> WindowsBitmapLayoutMode.AutoVirtualCompatible Then Return mode
        If virtualPrinter Then Return WindowsBitmapLayoutMode.VirtualPrinterTopLeft
        Return WindowsBitmapLayoutMode.ExactTemplateSize
    End Function

    ''' <summary>
    ''' The first case-insensitive match is selected. Without a match the current selection is left
    ''' unchanged.
    ''' </summary>
    Private Shared Sub SelectComboText(combo As ComboBox, textValue As String)
        If combo Is Nothing Then Return
        For index As Integer = 0 To combo.Items.Count - 1
            If String.Equals(Convert.ToString(combo.Items(index), CultureInfo.InvariantCulture), textValue, StringComparison.OrdinalIgnoreCase) Then
                combo.SelectedIndex = index
                Return
            End If
        Next
    End Sub

    Private Sub SetStatus(message As String)
        _lblStatus.Text = message
    End Sub

    Private Shared Sub AppendHeader(sb As StringBuilder, title As String)
        ' A blank line separates sections, but none is written before the first header.
        If sb.Length > 0 Then sb.AppendLine()
        sb.AppendLine("[" & title & "]")
    End Sub

    Private Shared Sub AppendMetric(sb As StringBuilder, name As String, value As String)
        ' Names are padded to 32 characters so the colons line up for names of that length or
        ' shorter.
        sb.AppendLine(name.PadRight(32) & ": " & value)
    End Sub

    Private Shared Function Shorten(value As String, maxLength As Integer) As String
        ' Nothing becomes an empty string. For example, a 40-character name with a maximum of 34
        ' keeps 31 characters and adds "...", which is 34 in total.
        If String.IsNullOrEmpty(value) OrElse value.Length <= maxLength Then Return If(value, "")
        If maxLength <= 3 Then Return value.Substring(0, maxLength)
        Return value.Substring(0, maxLength - 3) & "..."
    End Function

    Private Shared Function MmToHundredthsInch(mm As Decimal) As Integer
        ' CInt rounds to the nearest integer, and the result is at least 1, so a zero-size
        ' template still yields a 1-unit paper dimension.
        Return Math.Max(1, CInt(Convert.ToDouble(mm) / 25.4 * 100.0))
    End Function

    Private Shared Function MmToHundredthsInchSingle(mm As Decimal) As Single
        ' Unrounded and unclamped, so it can return zero or a negative value for signed offsets.
        ' Callers clamp where needed.
        Return CSng(Convert.ToDouble(mm) / 25.4 * 100.0)
    End Function

    Private Shared Function HundredthsToMm(value As Integer) As Decimal
        ' The inverse of the conversion above. For example, 197 hundredths gives 50.038 mm, shown
        ' as 50.04.
        Return CDec(value) / 100D * 25.4D
    End Function

    Private Shared Function HundredthsToMm(value As Single) As Decimal
        Return CDec(value) / 100D * 25.4D
    End Function

    Private Shared Function FormatHundredthsSize(width As Integer, height As Integer) As String
        ' All formatting helpers use the invariant culture, so the report always shows a dot as
        ' the decimal separator.
        Return String.Format(CultureInfo.InvariantCulture, "{0} x {1} (1/100 in), {2:0.##} x {3:0.##} mm", width, height, HundredthsToMm(width), HundredthsToMm(height))
    End Function

    Private Shared Function FormatHundredthsPoint(x As Single, y As Single) As String
        Return String.Format(CultureInfo.InvariantCulture, "X={0:0.##}, Y={1:0.##} (1/100 in), X={2:0.##} mm, Y={3:0.##} mm", x, y, HundredthsToMm(x), HundredthsToMm(y))
    End Function

    Private Shared Function FormatRectangle(rect As Rectangle) As String
        ' The millimetre part covers width and height only, not the position.
        Return String.Format(CultureInfo.InvariantCulture, "X={0}, Y={1}, W={2}, H={3} (1/100 in), {4:0.##} x {5:0.##} mm", rect.X, rect.Y, rect.Width, rect.Height, HundredthsToMm(rect.Width), HundredthsToMm(rect.Height))
    End Function

    Private Shared Function FormatRectangle(rect As RectangleF) As String
        Return String.Format(CultureInfo.InvariantCulture, "X={0:0.##}, Y={1:0.##}, W={2:0.##}, H={3:0.##} (1/100 in), {4:0.##} x {5:0.##} mm", rect.X, rect.Y, rect.Width, rect.Height, HundredthsToMm(rect.Width), HundredthsToMm(rect.Height))
    End Function

    Private Shared Function FormatMargins(margins As Margins) As String
        Return String.Format(CultureInfo.InvariantCulture, "L={0}, T={1}, R={2}, B={3} (1/100 in)", margins.Left, margins.Top, margins.Right, margins.Bottom)
    End Function

    Private Shared Function FormatResolution(resolution As PrinterResolution) As String
        ' A missing resolution gives an empty value rather than an exception.
        If resolution Is Nothing Then Return ""
        Return String.Format(CultureInfo.InvariantCulture, "{0} x {1} dpi, {2}", resolution.X, resolution.Y, resolution.Kind)
    End Function

    Private Shared Function RectangleToRectangleF(rect As Rectangle) As RectangleF
        ' Lets integer PageBounds share the RectangleF drawing and fallback code.
        Return New RectangleF(rect.X, rect.Y, rect.Width, rect.Height)
    End Function

    Private Shared Sub DrawRectangle(graphics As Graphics, pen As Pen, rect As RectangleF)
        graphics.DrawRectangle(pen, rect.X, rect.Y, rect.Width, rect.Height)
    End Sub
End Class
End Namespace
