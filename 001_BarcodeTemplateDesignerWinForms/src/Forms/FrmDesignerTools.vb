' A tabbed tools dialog that edits a label template, one barcode element, sample label data and
' printer calibration through property grids, and also offers batch CSV editing, preflight checks
' and recovery snapshots. The constructor binds the passed-in objects to the grids and chooses the
' opening tab. The apply and restore buttons close the dialog with OK, and the caller then reads
' back the edited objects, SampleDataResult or SelectedTemplate. Calibration and snapshots are
' stored in one folder under the user's application data: calibration as key=value lines, and
' snapshots as serialized XML. Preflight merges template-level and per-barcode validator results
' into one text report.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Serialization
Imports BarcodeTemplate.Core.Validation

Namespace Forms
Public Class FrmDesignerTools
    ''' <summary>
    ''' One serializer is used both to write snapshots and to read them back, so the two sides share
    ''' one XML format.
    ''' </summary>
    Private ReadOnly _serializer As New XmlTemplateSerializer()
    Private ReadOnly _template As LabelTemplate
    Private ReadOnly _barcode As BarcodeElement
    ''' <summary>
    ''' Never Nothing after the constructor runs, because a missing argument is replaced with an
    ''' empty LabelData; preflight passes it to the barcode validator.
    ''' </summary>
    Private ReadOnly _sampleData As LabelData

    ''' <summary>
    ''' Set only when a recovery snapshot is restored, and Nothing otherwise, so an OK result does
    ''' not by itself mean a template was restored.
    ''' </summary>
    Public Property SelectedTemplate As LabelTemplate
    ''' <summary>
    ''' Set only by Apply Sample Data, and it can be Nothing if the grid holds some other type.
    ''' </summary>
    Public Property SampleDataResult As LabelData

    Public Sub New(template As LabelTemplate, barcode As BarcodeElement, sampleData As LabelData, Optional startPage As String = "")
        InitializeComponent()
        _template = template
        _barcode = barcode
        ' The fields must be assigned before SelectStartPage, because its preflight case builds a
        ' report from them.
        _sampleData = If(sampleData, New LabelData())
        BindObjects()
        SelectStartPage(startPage)
    End Sub

    Private Sub FrmDesignerTools_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The list is also rebuilt after each snapshot save and on Refresh, so it follows the
        ' folder's contents.
        RefreshRecoveryList()
    End Sub

    Private Sub btnApplyTemplate_Click(sender As Object, e As EventArgs) Handles btnApplyTemplate.Click
        ' A PropertyGrid edits its SelectedObject in place, so nothing is copied back here; OK
        ' tells the caller that the template passed in holds the edits.
        pgTemplateSettings.Refresh()
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub btnApplyBarcode_Click(sender As Object, e As EventArgs) Handles btnApplyBarcode.Click
        pgBarcodeSettings.Refresh()
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub btnSaveCalibration_Click(sender As Object, e As EventArgs) Handles btnSaveCalibration.Click
        Try
            ' The grid holds either the settings read from disk or defaults, as set by
            ' BindObjects.
            Dim settings = TryCast(pgCalibration.SelectedObject, PrinterCalibrationSettings)
            If settings Is Nothing Then Exit Sub
            Dim filePath = CalibrationFilePath()
            Dim folder = Path.GetDirectoryName(filePath)
            If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
            ' Numbers are written with the invariant culture, so a value such as 1.5 is saved as
            ' "XOffsetMm=1.5" in any locale, which matches the invariant parsing in
            ' LoadCalibrationSettings.
            Dim lines = New String() {
                "XOffsetMm=" & settings.XOffsetMm.ToString(CultureInfo.InvariantCulture),
                "YOffsetMm=" & settings.YOffsetMm.ToString(CultureInfo.InvariantCulture),
                "ScalePercent=" & settings.ScalePercent.ToString(CultureInfo.InvariantCulture),
                "Darkness=" & settings.Darkness.ToString(CultureInfo.InvariantCulture),
                "Speed=" & settings.Speed.ToString(CultureInfo.InvariantCulture),
                "MediaMode=" & settings.MediaMode}
            ' The whole file is replaced on each save, and keys are not merged.
            File.WriteAllLines(filePath, lines)
            MessageBox.Show(Me, "Printer calibration settings saved.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnLoadCsv_Click(sender As Object, e As EventArgs) Handles btnLoadCsv.Click
        Using dlg As New OpenFileDialog()
            dlg.Filter = "CSV files (*.csv)|*.csv|All files (*.*)|*.*"
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Try
                ' The file is only placed in the editor as raw text; it is not parsed or checked
                ' here.
                txtBatchCsv.Text = File.ReadAllText(dlg.FileName)
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    Private Sub btnSaveCsv_Click(sender As Object, e As EventArgs) Handles btnSaveCsv.Click
        Using dlg As New SaveFileDialog()
            dlg.Filter = "CSV files (*.csv)|*.csv|All files (*.*)|*.*"
            dlg.FileName = "batch_print_sample.csv"
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Try
                File.WriteAllText(dlg.FileName, txtBatchCsv.Text)
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    Private Sub btnRunPreflight_Click(sender As Object, e As EventArgs) Handles btnRunPreflight.Click
        txtPreflightReport.Text = BuildPreflightReport()
    End Sub

    Private Sub btnApplySampleData_Click(sender As Object, e As EventArgs) Handles btnApplySampleData.Click
        ' The dialog closes with OK even when the cast yields Nothing.
        SampleDataResult = TryCast(pgSampleData.SelectedObject, LabelData)
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub btnSaveSnapshot_Click(sender As Object, e As EventArgs) Handles btnSaveSnapshot.Click
        Try
            If _template Is Nothing Then Exit Sub
            Dim folder = RecoveryFolder()
            If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
            ' A blank template code falls back to a fixed base name, so every untitled template
            ' shares one name prefix.
            Dim baseName = If(String.IsNullOrWhiteSpace(_template.TemplateCode), "template", _template.TemplateCode)
            ' Invalid file-name characters become underscores, and the local time follows at
            ' one-second resolution, so "LBL/1" becomes "LBL_1_" plus yyyyMMdd_HHmmss. Two saves
            ' within the same second overwrite each other.
            Dim fileName = String.Format(CultureInfo.InvariantCulture, "{0}_{1:yyyyMMdd_HHmmss}.xml", SafeFileName(baseName), Date.Now)
            File.WriteAllText(Path.Combine(folder, fileName), _serializer.Serialize(_template))
            RefreshRecoveryList()
            MessageBox.Show(Me, "Recovery snapshot saved.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnRefreshRecovery_Click(sender As Object, e As EventArgs) Handles btnRefreshRecovery.Click
        RefreshRecoveryList()
    End Sub

    Private Sub btnRestoreSnapshot_Click(sender As Object, e As EventArgs) Handles btnRestoreSnapshot.Click
        If lstRecovery.SelectedItem Is Nothing Then Exit Sub
        Try
            ' Each list item is the full path string added by RefreshRecoveryList.
            Dim snapshotPath = Convert.ToString(lstRecovery.SelectedItem, CultureInfo.InvariantCulture)
            ' A read or deserialize failure leaves the dialog open, and SelectedTemplate keeps its
            ' earlier value.
            SelectedTemplate = _serializer.Deserialize(File.ReadAllText(snapshotPath))
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub BindObjects()
        pgTemplateSettings.SelectedObject = _template
        pgBarcodeSettings.SelectedObject = _barcode
        pgSampleData.SelectedObject = _sampleData
        ' Calibration is read from disk again each time the dialog is built, not cached between
        ' openings.
        pgCalibration.SelectedObject = LoadCalibrationSettings()
        If _barcode Is Nothing Then
            lblBarcodeNote.Text = "Select one barcode or QR element in the canvas first, then open Barcode Settings."
        Else
            lblBarcodeNote.Text = "Symbology, AutoDetectMode, VisualStyle, and FontName are dropdown settings."
        End If
        ' The sample CSV is written into the editor on every open and replaces any earlier text.
        ' The second data row leaves the ProductNameAr column empty, and the third row fills it.
        txtBatchCsv.Text = "Barcode,ItemCode,ProductName,ProductNameAr,Price,Currency,Quantity" & Environment.NewLine &
                           "123456789012,ITEM001,Sample Product,,1.500,BD,1" & Environment.NewLine &
                           "6281234567890,ITEM002,Long Product Name,منتج تجريبي,2.750,BD,1"
    End Sub

    Private Sub SelectStartPage(startPage As String)
        ' Nothing is treated as empty, and the input is trimmed and lower-cased, so " Barcode "
        ' matches. Any unknown value opens the first tab.
        Select Case (If(startPage, "")).Trim().ToLowerInvariant()
            Case "template"
                toolsTabs.SelectedTab = tabTemplate
            Case "barcode"
                toolsTabs.SelectedTab = tabBarcode
            Case "calibration"
                toolsTabs.SelectedTab = tabCalibration
            Case "batch"
                toolsTabs.SelectedTab = tabBatch
            Case "preflight"
                toolsTabs.SelectedTab = tabPreflight
                ' Only the preflight tab builds its content at once; the other tabs just show
                ' their bound controls.
                txtPreflightReport.Text = BuildPreflightReport()
            Case "item"
                toolsTabs.SelectedTab = tabItemLookup
            Case "recovery"
                toolsTabs.SelectedTab = tabRecovery
            Case Else
                toolsTabs.SelectedIndex = 0
        End Select
    End Sub

    ''' <summary>
    ''' The report lists, in order, template errors and warnings, messages for each barcode element,
    ''' then the element and duplicate-name counts, and a closing note. With no template it stops
    ''' after a single error line.
    ''' </summary>
    Private Function BuildPreflightReport() As String
        Dim sb As New StringBuilder()
        sb.AppendLine("Template Preflight QA")
        sb.AppendLine("=====================")

        If _template Is Nothing Then
            sb.AppendLine("ERROR: No template loaded.")
            Return sb.ToString()
        End If

        Dim result = New TemplateValidator().Validate(_template)
        AppendMessages(sb, "Errors", result.Errors)
        AppendMessages(sb, "Warnings", result.Warnings)

        ' Template-level results are reported even when Elements is Nothing; only the barcode
        ' checks and the counts are skipped.
        If _template.Elements IsNot Nothing Then
            Dim barcodeValidator As New BarcodeValidator()
            For Each element In _template.Elements
                If TypeOf element Is BarcodeElement Then
                    Dim barcode = DirectCast(element, BarcodeElement)
                    ' Each barcode element is checked against the same sample data, so the results
                    ' depend on what the Sample Data grid holds. Elements of other types are
                    ' skipped.
                    Dim barcodeResult = barcodeValidator.Validate(barcode, _sampleData)
                    AppendMessages(sb, "Barcode " & ElementName(barcode) & " errors", barcodeResult.Errors)
                    AppendMessages(sb, "Barcode " & ElementName(barcode) & " warnings", barcodeResult.Warnings)
                End If
            Next

            sb.AppendLine()
            sb.AppendLine("Elements: " & _template.Elements.Count.ToString(CultureInfo.InvariantCulture))
            sb.AppendLine("Duplicate names: " & CountDuplicateNames(_template).ToString(CultureInfo.InvariantCulture))
        End If

        ' This looks only at template-level results, so the note can appear below barcode errors
        ' that were already listed.
        If result.Errors.Count = 0 AndAlso result.Warnings.Count = 0 Then
            sb.AppendLine()
            sb.AppendLine("No template-level errors or warnings found.")
        End If

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' An empty message set adds nothing, not even its heading, which keeps the report free of
    ''' empty sections.
    ''' </summary>
    Private Shared Sub AppendMessages(sb As StringBuilder, title As String, messages As IEnumerable(Of String))
        Dim items = messages.ToList()
        If items.Count = 0 Then Exit Sub
        sb.AppendLine()
        sb.AppendLine(title & ":")
        For Each item In items
            sb.AppendLine("- " & item)
        Next
    End Sub

    ''' <summary>
    ''' This counts names that repeat, not the elements that share them. For example, the names
    ''' "Price", "price", "SKU" and "" give one group with two members, so the result is 1. Nothing
    ''' elements and blank names are ignored.
    ''' </summary>
    Private Shared Function CountDuplicateNames(template As LabelTemplate) As Integer
        If template Is Nothing OrElse template.Elements Is Nothing Then Return 0
        Return template.Elements _
            .Where(Function(element) element IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(element.Name)) _
            .GroupBy(Function(element) element.Name, StringComparer.OrdinalIgnoreCase) _
            .Count(Function(group) group.Count() > 1)
    End Function

    Private Shared Function ElementName(element As LabelElement) As String
        If element Is Nothing Then Return "Element"
        ' Unnamed elements are labeled by their runtime type name, so report headings are never
        ' blank.
        If String.IsNullOrWhiteSpace(element.Name) Then Return element.GetType().Name
        Return element.Name
    End Function

    Private Sub RefreshRecoveryList()
        lstRecovery.Items.Clear()
        Dim folder = RecoveryFolder()
        If Not Directory.Exists(folder) Then Exit Sub
        ' Only .xml files directly in the folder are listed, newest first by last write time.
        For Each recoveryFile In Directory.GetFiles(folder, "*.xml").OrderByDescending(Function(filePath) File.GetLastWriteTime(filePath))
            lstRecovery.Items.Add(recoveryFile)
        Next
    End Sub

    ''' <summary>
    ''' A missing or unreadable file gives defaults. Unknown keys, lines without '=', and values
    ''' that fail to parse leave the matching default in place. Keys must match exactly, including
    ''' case.
    ''' </summary>
    Private Shared Function LoadCalibrationSettings() As PrinterCalibrationSettings
        Dim settings As New PrinterCalibrationSettings()
        Dim filePath = CalibrationFilePath()
        If Not File.Exists(filePath) Then Return settings

        Try
            For Each line In File.ReadAllLines(filePath)
                ' Splitting into at most two parts keeps any '=' that appears inside a value.
                Dim parts = line.Split(New Char() {"="c}, 2)
                If parts.Length <> 2 Then Continue For
                Select Case parts(0)
                    Case "XOffsetMm"
                        Dim v As Decimal
                        If Decimal.TryParse(parts(1), NumberStyles.Any, CultureInfo.InvariantCulture, v) Then settings.XOffsetMm = v
                    Case "YOffsetMm"
                        Dim v As Decimal
                        If Decimal.TryParse(parts(1), NumberStyles.Any, CultureInfo.InvariantCulture, v) Then settings.YOffsetMm = v
                    Case "ScalePercent"
                        Dim v As Decimal
                        If Decimal.TryParse(parts(1), NumberStyles.Any, CultureInfo.InvariantCulture, v) Then settings.ScalePercent = v
                    Case "Darkness"
                        Dim v As Integer
                        If Integer.TryParse(parts(1), NumberStyles.Any, CultureInfo.InvariantCulture, v) Then settings.Darkness = v
                    Case "Speed"
                        Dim v As Integer
                        If Integer.TryParse(parts(1), NumberStyles.Any, CultureInfo.InvariantCulture, v) Then settings.Speed = v
                    Case "MediaMode"
                        ' MediaMode is taken as-is with no check, unlike the numeric keys.
                        settings.MediaMode = parts(1)
                End Select
            Next
        Catch ex As Exception
        End Try
        Return settings
    End Function

    Private Shared Function CalibrationFilePath() As String
        Return Path.Combine(AppFolder(), "printer-calibration.txt")
    End Function

    Private Shared Function RecoveryFolder() As String
        Return Path.Combine(AppFolder(), "recovery")
    End Function

    Private Shared Function AppFolder() As String
        ' Calibration and recovery share this per-user folder, so they sit side by side.
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "BarcodeTemplateSuite")
    End Function

    Private Shared Function SafeFileName(value As String) As String
        Dim result = value
        ' GetInvalidFileNameChars depends on the platform, so the same code can produce different
        ' names on different systems.
        For Each c In Path.GetInvalidFileNameChars()
            result = result.Replace(c, "_"c)
        Next
        Return result
    End Function
End Class
End Namespace
