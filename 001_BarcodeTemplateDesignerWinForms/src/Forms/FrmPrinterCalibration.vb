' Lets the user edit, store and test-print calibration settings for a chosen printer and printer
' mode, covering offsets, scale, head DPI, threshold, dithering, darkness, speed, media and bitmap
' layout. The constructor adds the extra quality editors, fills the lists, and then loads the
' stored profile for the selected printer and mode. Changing the printer or the mode reloads that
' profile. Editor values become a normalized profile through ProfileFromForm, which is saved and
' then written back through ApplyProfileToForm. Test print also builds a synthetic calibration
' label, sized from the optional template, and sends it through the printer for the selected mode.
Imports System.Globalization
Imports BarcodeGenerator
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Printing

Namespace Forms
Public Class FrmPrinterCalibration
    ''' <summary>
    ''' Optional source template; when it and its Page are present, its page size and DPI size the
    ''' test label, and Nothing is accepted from the parameterless constructor.
    ''' </summary>
    Private ReadOnly _template As LabelTemplate
    Private ReadOnly _nudHeadDpiX As New NumericUpDown()
    Private ReadOnly _nudHeadDpiY As New NumericUpDown()
    Private ReadOnly _nudThreshold As New NumericUpDown()
    Private ReadOnly _cmbDitherMode As New ComboBox()
    ''' <summary>
    ''' Stays True until every list is filled, so setting SelectedIndex during population does not
    ''' fire profile loads against half-filled combos.
    ''' </summary>
    Private _initializingProfileControls As Boolean = True

    ''' <summary>
    ''' Parameterless constructor; it builds the form with no template, so the test label falls back
    ''' to a 50 x 30 mm page at 203 DPI.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing)
    End Sub

    Public Sub New(template As LabelTemplate)
        InitializeComponent()
        _template = template
        ' The quality editors must exist before PopulateLists, because that method fills
        ' _cmbDitherMode and sets its SelectedIndex.
        AddPrintQualityControls()
        PopulateLists()
        ' The flag is cleared only after all lists are filled, and then the stored profile is
        ' loaded once without showing a message.
        _initializingProfileControls = False
        LoadProfileSafe(False)
    End Sub

    Private Sub PopulateLists()
        _cmbPrinter.Items.Clear()
        Try
            ' Enumerating installed printers can throw; the Catch leaves the list empty instead of
            ' failing construction.
            For Each printerName As String In Drawing.Printing.PrinterSettings.InstalledPrinters
                _cmbPrinter.Items.Add(printerName)
            Next
        Catch
            ' Keep the dialog usable even when the local print spooler cannot be queried.
        End Try

        ' With no printers installed nothing is selected, and SelectedPrinterName then returns an
        ' empty string.
        If _cmbPrinter.Items.Count > 0 Then
            _cmbPrinter.SelectedIndex = 0
        End If

        _cmbPrinterMode.Items.Clear()
        ' Items are the enum values themselves rather than strings, so SelectedPrinterMode can
        ' cast them directly, while SelectComboText still matches them by their ToString text.
        For Each mode As Object In [Enum].GetValues(GetType(PrinterMode))
            _cmbPrinterMode.Items.Add(mode)
        Next

        If _cmbPrinterMode.Items.Count > 0 Then
            _cmbPrinterMode.SelectedIndex = 0
        End If

        _cmbMediaMode.Items.Clear()
        ' Media modes are plain strings, and the selected text is stored on the profile as is.
        _cmbMediaMode.Items.AddRange(New Object() {"Gap label", "Black mark", "Continuous"})
        _cmbMediaMode.SelectedIndex = 0

        _cmbWindowsBitmapLayout.Items.Clear()
        For Each layoutMode As Object In [Enum].GetValues(GetType(WindowsBitmapLayoutMode))
            _cmbWindowsBitmapLayout.Items.Add(layoutMode)
        Next

        If _cmbWindowsBitmapLayout.Items.Count > 0 Then
            _cmbWindowsBitmapLayout.SelectedIndex = 0
        End If

        _cmbDitherMode.Items.Clear()
        For Each ditherMode As Object In [Enum].GetValues(GetType(MonochromeDitherMode))
            _cmbDitherMode.Items.Add(ditherMode)
        Next

        If _cmbDitherMode.Items.Count > 0 Then
            _cmbDitherMode.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' The profile is written back to the form after saving, so the editors show the normalized
    ''' values that were actually stored.
    ''' </summary>
    Private Sub btnSaveProfile_Click(sender As Object, e As EventArgs) Handles _btnSaveProfile.Click
        Try
            Dim profile = ProfileFromForm()
            PrinterCalibrationProfileStore.SaveProfile(profile)
            ApplyProfileToForm(profile)
            MessageBox.Show(Me, "Calibration profile saved.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnLoadProfile_Click(sender As Object, e As EventArgs) Handles _btnLoadProfile.Click
        LoadProfileSafe(True)
    End Sub

    ''' <summary>
    ''' Reloads the stored profile whenever the printer or the mode changes, except while the
    ''' constructor is still filling the lists.
    ''' </summary>
    Private Sub SelectedProfileTargetChanged(sender As Object, e As EventArgs) Handles _cmbPrinter.SelectedIndexChanged, _cmbPrinterMode.SelectedIndexChanged
        If _initializingProfileControls Then
            Return
        End If

        LoadProfileSafe(False)
    End Sub

    ''' <summary>
    ''' Resets to defaults but keeps the current printer and mode selection; nothing is saved until
    ''' Save or Test print.
    ''' </summary>
    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles _btnReset.Click
        Dim profile = PrinterCalibrationProfile.CreateDefault()
        profile.PrinterName = SelectedPrinterName()
        profile.PrinterMode = SelectedPrinterMode()
        ApplyProfileToForm(profile)
    End Sub

    ''' <summary>
    ''' Test print requires a selected printer; with an empty list, or no selection, it shows a
    ''' message and stops.
    ''' </summary>
    Private Sub btnTestPrint_Click(sender As Object, e As EventArgs) Handles _btnTestPrint.Click
        Try
            Dim printerName = SelectedPrinterName()
            If String.IsNullOrWhiteSpace(printerName) Then
                MessageBox.Show(Me, "Select an installed printer before printing the calibration test.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            ' The form values are saved and written back before printing, so the stored profile
            ' matches the settings the test label reports.
            Dim rawProfile = ProfileFromForm()
            PrinterCalibrationProfileStore.SaveProfile(rawProfile)
            ApplyProfileToForm(rawProfile)

            ' The effective profile is used only to build the label and its DPI text; the printer
            ' itself is chosen from the raw profile's mode.
            Dim profile = PrinterResolutionResolver.CreateEffectiveProfile(rawProfile, printerName, rawProfile.PrinterMode)
            Dim templateValue = BuildCalibrationTemplate(profile)
            ' Sample data; Barcode supplies the value for the barcode element, whose
            ' ValueExpression is {Barcode}, and CompanyName carries the profile name.
            Dim data As New LabelData() With {
                .Barcode = "1234",
                .ItemCode = "CAL",
                .ProductName = "Printer Calibration",
                .CompanyName = rawProfile.ProfileName
            }

            ' Sends exactly one copy of the calibration label to the selected printer.
            LabelPrinterFactory.Create(rawProfile.PrinterMode).Print(printerName, templateValue, data, 1)
            MessageBox.Show(Me, "Calibration test label sent to " & printerName & ".", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' HasProfileForPrinter is checked separately, because LoadForPrinterSafe returns defaults when
    ''' nothing is stored, and the message must tell the two cases apart.
    ''' </summary>
    Private Sub LoadProfileSafe(Optional showMissingMessage As Boolean = False)
        Try
            Dim printerName = SelectedPrinterName()
            Dim printerMode = SelectedPrinterMode()
            Dim hasPrinterModeProfile = PrinterCalibrationProfileStore.HasProfileForPrinter(printerName, printerMode)
            Dim profile = PrinterCalibrationProfileStore.LoadForPrinterSafe(printerName, printerMode)
            ApplyProfileToForm(profile)
            If showMissingMessage Then
                Dim message = If(hasPrinterModeProfile, "Calibration profile loaded for the selected printer and mode.", "No saved profile was found for the selected printer and mode. Default values are shown.")
                MessageBox.Show(Me, message, Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the table layout to 16 rows: rows 0–13 are 32 px each, row 14 stretches for the
    ''' help text, and row 15 is 74 px for the buttons. The help label and button panel are removed
    ''' first and re-added in the last two rows.
    ''' </summary>
    Private Sub AddPrintQualityControls()
        mainPanel.SuspendLayout()
        Try
            mainPanel.Controls.Remove(lblHelp)
            mainPanel.Controls.Remove(buttonPanel)
            mainPanel.RowStyles.Clear()
            mainPanel.RowCount = 16
            For rowIndex = 0 To 13
                mainPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 32.0F))
            Next
            mainPanel.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0F))
            mainPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 74.0F))

            ConfigureDpiEditor(_nudHeadDpiX, "_nudHeadDpiX")
            ConfigureDpiEditor(_nudHeadDpiY, "_nudHeadDpiY")

            _nudThreshold.Name = "_nudThreshold"
            _nudThreshold.Minimum = 0D
            _nudThreshold.Maximum = 255D
            _nudThreshold.Value = 160D
            _nudThreshold.Dock = DockStyle.Left
            _nudThreshold.Width = 120

            _cmbDitherMode.Name = "_cmbDitherMode"
            _cmbDitherMode.DropDownStyle = ComboBoxStyle.DropDownList
            _cmbDitherMode.Dock = DockStyle.Left
            _cmbDitherMode.Width = 180

            ' The new editors fill rows 10 through 13, each with its caption in column 0 and the
            ' editor in column 1.
            mainPanel.Controls.Add(CreateFieldLabel("Head DPI X (0 = auto)"), 0, 10)
            mainPanel.Controls.Add(_nudHeadDpiX, 1, 10)
            mainPanel.Controls.Add(CreateFieldLabel("Head DPI Y (0 = auto)"), 0, 11)
            mainPanel.Controls.Add(_nudHeadDpiY, 1, 11)
            mainPanel.Controls.Add(CreateFieldLabel("B/W threshold"), 0, 12)
            mainPanel.Controls.Add(_nudThreshold, 1, 12)
            mainPanel.Controls.Add(CreateFieldLabel("Image dithering"), 0, 13)
            mainPanel.Controls.Add(_cmbDitherMode, 1, 13)

            lblHelp.Text = "DPI 0 uses the Windows driver (or template DPI for raw ZPL/EPL). Threshold controls black density; use Threshold for barcodes/logos and Floyd-Steinberg mainly for photos."
            mainPanel.Controls.Add(lblHelp, 0, 14)
            mainPanel.SetColumnSpan(lblHelp, 2)
            mainPanel.Controls.Add(buttonPanel, 0, 15)
            mainPanel.SetColumnSpan(buttonPanel, 2)

            ClientSize = New Size(560, 598)
        Finally
            ' ResumeLayout sits in Finally, so layout is resumed even if one of the steps throws.
            mainPanel.ResumeLayout(True)
        End Try
    End Sub

    ''' <summary>
    ''' DPI editors accept whole numbers from 0 to 2400 and start at 0, which the caption text
    ''' describes as automatic.
    ''' </summary>
    Private Shared Sub ConfigureDpiEditor(editor As NumericUpDown, controlName As String)
        editor.Name = controlName
        editor.Minimum = 0D
        editor.Maximum = 2400D
        editor.Increment = 1D
        editor.Value = 0D
        editor.Dock = DockStyle.Left
        editor.Width = 120
        editor.ThousandsSeparator = True
    End Sub

    Private Shared Function CreateFieldLabel(caption As String) As Label
        Return New Label() With {
            .Text = caption,
            .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleLeft
        }
    End Function

    ''' <summary>
    ''' Reads every editor into a new profile. The layout combo may hold a text item added by
    ''' SelectComboText, so that text is parsed case-insensitively, and any parse failure becomes 0.
    ''' The dither combo has no such fallback, so a text item there yields 0. Darkness and speed
    ''' round half away from zero, for example 12.5 becomes 13.
    ''' </summary>
    Private Function ProfileFromForm() As PrinterCalibrationProfile
        Dim selectedMode = SelectedPrinterMode()
        Dim selectedLayoutMode As WindowsBitmapLayoutMode = 0
        If TypeOf _cmbWindowsBitmapLayout.SelectedItem Is WindowsBitmapLayoutMode Then
            selectedLayoutMode = DirectCast(_cmbWindowsBitmapLayout.SelectedItem, WindowsBitmapLayoutMode)
        Else
            Try
                selectedLayoutMode = DirectCast([Enum].Parse(GetType(WindowsBitmapLayoutMode), Convert.ToString(_cmbWindowsBitmapLayout.SelectedItem, CultureInfo.InvariantCulture), True), WindowsBitmapLayoutMode)
            Catch
                selectedLayoutMode = 0
            End Try
        End If
        Dim selectedDitherMode As MonochromeDitherMode = 0
        If TypeOf _cmbDitherMode.SelectedItem Is MonochromeDitherMode Then
            selectedDitherMode = DirectCast(_cmbDitherMode.SelectedItem, MonochromeDitherMode)
        End If
        Dim profile As New PrinterCalibrationProfile() With {
            .ProfileName = _txtProfileName.Text.Trim(),
            .PrinterName = SelectedPrinterName(),
            .PrinterMode = selectedMode,
            .XOffsetMm = _nudXOffset.Value,
            .YOffsetMm = _nudYOffset.Value,
            .ScalePercent = _nudScale.Value,
            .HeadDpiX = CInt(_nudHeadDpiX.Value),
            .HeadDpiY = CInt(_nudHeadDpiY.Value),
            .MonochromeThreshold = CInt(_nudThreshold.Value),
            .DitherMode = selectedDitherMode,
            .Darkness = CInt(Math.Round(_nudDarkness.Value, MidpointRounding.AwayFromZero)),
            .Speed = CInt(Math.Round(_nudSpeed.Value, MidpointRounding.AwayFromZero)),
            .MediaMode = Convert.ToString(_cmbMediaMode.SelectedItem, CultureInfo.InvariantCulture),
            .WindowsBitmapLayoutMode = selectedLayoutMode
        }
        ' The profile's own Normalize is applied before returning, so the save and print paths
        ' both work with a normalized profile.
        profile.Normalize()
        Return profile
    End Function

    ''' <summary>
    ''' A Nothing profile becomes the defaults, and the profile is normalized before any editor is
    ''' set.
    ''' </summary>
    Private Sub ApplyProfileToForm(profile As PrinterCalibrationProfile)
        If profile Is Nothing Then
            profile = PrinterCalibrationProfile.CreateDefault()
        End If

        profile.Normalize()
        _txtProfileName.Text = profile.ProfileName
        ' A blank printer name leaves the current printer selection alone instead of clearing it.
        If Not String.IsNullOrWhiteSpace(profile.PrinterName) Then
            SelectComboText(_cmbPrinter, profile.PrinterName)
        End If
        ' Enum combos are matched by the enum's ToString text; SelectComboText adds the text as a
        ' new item if it is missing.
        SelectComboText(_cmbPrinterMode, profile.PrinterMode.ToString())
        SetDecimal(_nudXOffset, profile.XOffsetMm)
        SetDecimal(_nudYOffset, profile.YOffsetMm)
        SetDecimal(_nudScale, profile.ScalePercent)
        SetDecimal(_nudHeadDpiX, profile.HeadDpiX)
        SetDecimal(_nudHeadDpiY, profile.HeadDpiY)
        SetDecimal(_nudThreshold, profile.MonochromeThreshold)
        SelectComboText(_cmbDitherMode, profile.DitherMode.ToString())
        SetDecimal(_nudDarkness, profile.Darkness)
        SetDecimal(_nudSpeed, profile.Speed)
        SelectComboText(_cmbMediaMode, profile.MediaMode)
        SelectComboText(_cmbWindowsBitmapLayout, profile.WindowsBitmapLayoutMode.ToString())
    End Sub

    ''' <summary>
    ''' The label defaults to 50 x 30 mm at 203 DPI; a template page overrides this, with each side
    ''' at least 20 mm and DPI at least 1.
    ''' </summary>
    Private Function BuildCalibrationTemplate(profile As PrinterCalibrationProfile) As LabelTemplate
        Dim pageWidthMm As Decimal = 50D
        Dim pageHeightMm As Decimal = 30D
        Dim dpi As Integer = 203

        If _template IsNot Nothing AndAlso _template.Page IsNot Nothing Then
            pageWidthMm = Math.Max(20D, _template.Page.WidthMm)
            pageHeightMm = Math.Max(20D, _template.Page.HeightMm)
            dpi = Math.Max(1, _template.Page.Dpi)
        End If

        Dim page As New LabelPage() With {
            .WidthMm = pageWidthMm,
            .HeightMm = pageHeightMm,
            .Dpi = dpi,
            .BackgroundColor = "#FFFFFF",
            .ShowGuideBorder = False,
            .GuideBorderThicknessDots = 1
        }

        Dim calibrationTemplate As New LabelTemplate() With {
            .TemplateCode = "CALIBRATION_TEST",
            .TemplateNameEn = "Printer Calibration Test",
            .Page = page
        }

        ' The border is inset 2 mm on every side; a 50 x 30 mm page gives a 46 x 26 mm border
        ' centred at (25, 15).
        Dim borderInsetMm As Decimal = 2D
        Dim borderWidthMm As Decimal = Math.Max(1D, pageWidthMm - borderInsetMm * 2D)
        Dim borderHeightMm As Decimal = Math.Max(1D, pageHeightMm - borderInsetMm * 2D)
        Dim centerXMm As Decimal = pageWidthMm / 2D
        Dim centerYMm As Decimal = pageHeightMm / 2D
        Dim barcodeHeightMm As Decimal = 11.5D
        ' The barcode top is the page height minus 14 mm, clamped to the range 10.5 to 14 mm. On a
        ' 30 mm page, 16 clamps to 14 and 14 + 11.5 = 25.5 stays within 28, so the top stays at
        ' 14. On a 20 mm page, 6 rises to 10.5 and the check below keeps it at 10.5.
        Dim barcodeTopMm As Decimal = Math.Max(10.5D, Math.Min(14.0D, pageHeightMm - barcodeHeightMm - 2.5D))
        If barcodeTopMm + barcodeHeightMm > pageHeightMm - borderInsetMm Then
            barcodeTopMm = Math.Max(10.5D, pageHeightMm - borderInsetMm - barcodeHeightMm)
        End If

        calibrationTemplate.Elements.Add(New RectangleElement() With {
            .Name = "Calibration border",
            .Xmm = borderInsetMm,
            .Ymm = borderInsetMm,
            .WidthMm = borderWidthMm,
            .HeightMm = borderHeightMm,
            .BorderThicknessDots = 1,
            .BorderColor = "#000000"
        })
        ' Each tick is a 2 mm line at the midpoint of a border edge, pointing inward; a zero width
        ' makes a vertical line and a zero height a horizontal one.
        AddCalibrationTick(calibrationTemplate, "Top center tick", centerXMm, borderInsetMm, 0D, 2D, 1)
        AddCalibrationTick(calibrationTemplate, "Bottom center tick", centerXMm, pageHeightMm - borderInsetMm - 2D, 0D, 2D, 1)
        AddCalibrationTick(calibrationTemplate, "Left center tick", borderInsetMm, centerYMm, 2D, 0D, 1)
        AddCalibrationTick(calibrationTemplate, "Right center tick", pageWidthMm - borderInsetMm - 2D, centerYMm, 2D, 0D, 1)
        calibrationTemplate.Elements.Add(New TextElement() With {
            .Name = "Calibration title",
            .Xmm = borderInsetMm + 1D,
            .Ymm = borderInsetMm + 0.5D,
            .WidthMm = Math.Max(1D, borderWidthMm - 2D),
            .HeightMm = 3.5D,
            .TextExpression = "Printer Calibration",
            .FontName = "Tahoma",
            .FontSizePt = 7.5F,
            .Bold = True,
            .TextAlign = ContentAlignment.MiddleCenter,
            .AutoFitMode = TextAutoFitMode.ReduceFontToFit,
            .MinFontSizePt = 5.0F,
            .MaxFontSizePt = 7.5F
        })
        ' Effective DPI is resolved against the label DPI and shown as one number when X and Y
        ' match, otherwise as X then Y, for example 203x300.
        Dim effectiveDpiX = profile.EffectiveDpiX(dpi)
        Dim effectiveDpiY = profile.EffectiveDpiY(dpi)
        Dim dpiText = If(effectiveDpiX = effectiveDpiY, effectiveDpiX.ToString(CultureInfo.InvariantCulture), effectiveDpiX.ToString(CultureInfo.InvariantCulture) & "x" & effectiveDpiY.ToString(CultureInfo.InvariantCulture))
        ' Two lines of text: offsets and scale with up to two decimals, then DPI, threshold and
        ' dither mode.
        Dim infoText = "X " & profile.XOffsetMm.ToString("0.##", CultureInfo.InvariantCulture) & "mm  Y " & profile.YOffsetMm.ToString("0.##", CultureInfo.InvariantCulture) & "mm  Scale " & profile.ScalePercent.ToString("0.##", CultureInfo.InvariantCulture) & "%" & vbCrLf & "DPI " & dpiText & "  Threshold " & profile.MonochromeThreshold.ToString(CultureInfo.InvariantCulture) & "  " & profile.DitherMode.ToString()
        calibrationTemplate.Elements.Add(New TextElement() With {
            .Name = "Calibration values",
            .Xmm = borderInsetMm + 1D,
            .Ymm = borderInsetMm + 4D,
            .WidthMm = Math.Max(1D, borderWidthMm - 2D),
            .HeightMm = 4.5D,
            .TextExpression = infoText,
            .FontName = "Tahoma",
            .FontSizePt = 5.5F,
            .TextAlign = ContentAlignment.MiddleCenter,
            .AutoFitMode = TextAutoFitMode.ReduceFontToFit,
            .MinFontSizePt = 4.0F,
            .MaxFontSizePt = 5.5F
        })

        ' Three short rules, 1.5 mm wide and 1.5 mm apart, at 1, 2 and 3 dots thick. The group is
        ' 1.5 × 3 + 1.5 × 2 = 7.5 mm wide, so on a 50 mm page it starts at 25 − 3.75 = 21.25 mm,
        ' and the rules sit at 21.25, 24.25 and 27.25 mm.
        Dim sampleLineThicknessDots As Decimal = 1.5D
        Dim sampleLineGapMm As Decimal = 1.5D
        Dim sampleGroupWidthMm As Decimal = sampleLineThicknessDots * 3D + sampleLineGapMm * 2D
        Dim sampleGroupLeftMm As Decimal = Math.Max(borderInsetMm + 1D, centerXMm - sampleGroupWidthMm / 2D)
        ' The rules sit at a fixed 10 mm from the top, whatever the page height.
        Dim sampleLineY As Decimal = 10.0D

        For i = 1 To 3
            calibrationTemplate.Elements.Add(New LineElement() With {
                .Name = i.ToString(CultureInfo.InvariantCulture) & " dot rule",
                .Xmm = sampleGroupLeftMm + (i - 1) * (sampleLineThicknessDots + sampleLineGapMm),
                .Ymm = sampleLineY,
                .WidthMm = sampleLineThicknessDots,
                .HeightMm = 0D,
                .ThicknessDots = i,
                .LineColor = "#000000"
            })
        Next

        ' The barcode spans the border width less 4 mm, at least 10 mm. Pages narrower than 30 mm
        ' get a 4-pixel quiet zone, and wider pages get 8.
        calibrationTemplate.Elements.Add(New BarcodeElement() With {
            .Name = "Calibration barcode",
            .Xmm = borderInsetMm + 2D,
            .Ymm = barcodeTopMm,
            .WidthMm = Math.Max(10D, borderWidthMm - 4D),
            .HeightMm = barcodeHeightMm,
            .Symbology = BarcodeType.Code128,
            .ValueExpression = "{Barcode}",
            .ShowText = True,
            .QuietZonePixels = If(pageWidthMm < 30D, 4, 8),
            .AutoCheckDigit = False,
            .FontName = "Arial",
            .FontSize = 6.0F
        })

        Return calibrationTemplate
    End Function

    ''' <summary>
    ''' Adds one black line element with the given position, size and dot thickness.
    ''' </summary>
    Private Shared Sub AddCalibrationTick(template As LabelTemplate, name As String, xMm As Decimal, yMm As Decimal, widthMm As Decimal, heightMm As Decimal, thicknessDots As Integer)
        template.Elements.Add(New LineElement() With {
            .Name = name,
            .Xmm = xMm,
            .Ymm = yMm,
            .WidthMm = widthMm,
            .HeightMm = heightMm,
            .ThicknessDots = thicknessDots,
            .LineColor = "#000000"
        })
    End Sub

    ''' <summary>
    ''' An enum item is returned directly. A text item is parsed case-insensitively. No selection,
    ''' or text that fails to parse, makes Enum.Parse throw, so the Catch returns 0.
    ''' </summary>
    Private Function SelectedPrinterMode() As PrinterMode
        If TypeOf _cmbPrinterMode.SelectedItem Is PrinterMode Then
            Return DirectCast(_cmbPrinterMode.SelectedItem, PrinterMode)
        End If

        Try
            Return DirectCast([Enum].Parse(GetType(PrinterMode), Convert.ToString(_cmbPrinterMode.SelectedItem, CultureInfo.InvariantCulture), True), PrinterMode)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string when nothing is selected, which the callers treat as no printer.
    ''' </summary>
    Private Function SelectedPrinterName() As String
        If _cmbPrinter.SelectedItem Is Nothing Then
            Return ""
        End If

        Return Convert.ToString(_cmbPrinter.SelectedItem, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The value is clamped to the editor's range before assignment, so out-of-range stored values
    ''' do not make the Value setter throw; a stored DPI of 3000, for example, shows as 2400. It is
    ''' then rounded to the editor's decimal places.
    ''' </summary>
    Private Shared Sub SetDecimal(editor As NumericUpDown, value As Decimal)
        If editor Is Nothing Then
            Return
        End If

        value = Math.Max(editor.Minimum, Math.Min(editor.Maximum, value))
        editor.Value = Math.Round(value, editor.DecimalPlaces, MidpointRounding.AwayFromZero)
    End Sub

    ''' <summary>
    ''' Items are compared by their invariant text, ordinal and case-insensitive, and the first
    ''' match is selected.
    ''' </summary>
    Private Shared Sub SelectComboText(combo As ComboBox, textValue As String)
        If combo Is Nothing Then
            Return
        End If

        For i = 0 To combo.Items.Count - 1
            If String.Equals(Convert.ToString(combo.Items(i), CultureInfo.InvariantCulture), textValue, StringComparison.OrdinalIgnoreCase) Then
                combo.SelectedIndex = i
                Return
            End If
        Next

        ' Unknown non-blank text, such as a saved printer that is no longer installed, is added as
        ' a new item so it stays visible and flows back through ProfileFromForm; blank text leaves
        ' the selection unchanged.
        If Not String.IsNullOrWhiteSpace(textValue) Then
            combo.Items.Add(textValue)
            combo.SelectedIndex = combo.Items.Count - 1
        End If
    End Sub

End Class
End Namespace
