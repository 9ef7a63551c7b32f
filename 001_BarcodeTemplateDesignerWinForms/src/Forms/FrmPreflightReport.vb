' Runs preflight validation of a label template against a set of sample data, lists the issues
' found, and shows a rendered preview of the template for the selected sample. The samples are
' built once in the constructor and shared by validation, auto-fix, export and preview. Load runs
' validation, selects the first sample and renders it. The Run, auto-fix and selection handlers
' repeat those steps so the issue list and preview stay in step with the template. When the
' auto-fixer reports changes, a flag makes the dialog close with OK instead of Cancel.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Rendering
Imports BarcodeTemplate.Core.Validation

Namespace Forms
Public Class FrmPreflightReport
    Inherits Form

    Private ReadOnly _template As LabelTemplate
    Private ReadOnly _samples As New List(Of PreflightSample)()
    Private ReadOnly _renderer As ILabelRenderer = New BitmapLabelRenderer()
    ''' <summary>
    ''' Nothing until the first successful RunPreflight; a run that throws leaves the previous
    ''' report in place.
    ''' </summary>
    Private _report As PreflightReport
    ''' <summary>
    ''' Only ever set to True, by an auto-fix that reports changes, so it decides the dialog result
    ''' on every later close path.
    ''' </summary>
    Private _templateChanged As Boolean

    Public Sub New(template As LabelTemplate)
        Me.New(template, Nothing)
    End Sub

    Public Sub New(template As LabelTemplate, currentSampleData As LabelData)
        InitializeComponent()
        _template = template

        ' The result is checked for Nothing, so the designer's data joins the list only when a
        ' sample comes back. Adding it before the defaults makes it the item selected on load.
        Dim currentSample = PreflightSample.FromLabelData("Current designer sample", currentSampleData)
        If currentSample IsNot Nothing Then
            _samples.Add(currentSample)
        End If

        _samples.AddRange(PreflightSample.CreateDefaultSamples())
        ' The list is filled before Load runs, so Load can select item 0.
        PopulateSamples()
    End Sub

    Private Sub FrmPreflightReport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        RunPreflight()
        If _lstSamples.Items.Count > 0 Then
            _lstSamples.Items(0).Selected = True
        End If
        RenderSelectedSamplePreview()
    End Sub

    Private Sub btnRun_Click(sender As Object, e As EventArgs) Handles _btnRun.Click
        RunPreflight()
        RenderSelectedSamplePreview()
    End Sub

    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles _btnExport.Click
        ExportReportCsv()
    End Sub

    Private Sub btnAutoFix_Click(sender As Object, e As EventArgs) Handles _btnAutoFix.Click
        ApplyCommonAutoFixes()
    End Sub

    Private Sub btnPreview_Click(sender As Object, e As EventArgs) Handles _btnPreview.Click
        RenderSelectedSamplePreview()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles _btnClose.Click
        ' Cancel when nothing changed, OK once any auto-fix has changed the template.
        DialogResult = If(_templateChanged, DialogResult.OK, DialogResult.Cancel)
        Close()
    End Sub

    Private Sub lstSamples_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _lstSamples.SelectedIndexChanged
        RenderSelectedSamplePreview()
    End Sub

    Private Sub PopulateSamples()
        _lstSamples.Items.Clear()

        For Each sample In _samples
            Dim item As New ListViewItem(If(sample.Name, ""))
            item.SubItems.Add(If(sample.Barcode, ""))
            item.SubItems.Add(If(sample.ProductName, ""))
            ' Formats the price with three decimals in the invariant culture, so 12.5 shows as
            ' "12.500" followed by a space and the currency.
            item.SubItems.Add(sample.Price.ToString("0.000", CultureInfo.InvariantCulture) & " " & sample.Currency)
            item.Tag = sample
            _lstSamples.Items.Add(item)
        Next
    End Sub

    Private Sub RunPreflight()
        Try
            Cursor = Cursors.WaitCursor
            _btnRun.Enabled = False

            Dim validator As New PreflightValidator()
            ' If validation throws, the Catch shows the message in the summary and a dialog. The
            ' Finally re-enables the Run button on both paths.
            _report = validator.Run(_template, _samples)

            PopulateIssues()
            _lblSummary.Text = _report.SummaryText()
        Catch ex As Exception
            _lblSummary.Text = "Preflight failed: " & ex.Message
            MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _btnRun.Enabled = True
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub PopulateIssues()
        _lstIssues.Items.Clear()

        If _report Is Nothing Then
            Return
        End If

        ' A single Info row stands in for an empty issue list, so the list is not left blank after
        ' a successful run.
        If _report.Issues.Count = 0 Then
            Dim okItem As New ListViewItem("Info")
            okItem.SubItems.Add("Preflight")
            okItem.SubItems.Add("")
            okItem.SubItems.Add("")
            okItem.SubItems.Add("No issues found.")
            _lstIssues.Items.Add(okItem)
            Return
        End If

        For Each issue In _report.Issues
            ' Null entries in the report are skipped rather than shown as blank rows.
            If issue Is Nothing Then Continue For
            Dim item As New ListViewItem(issue.Severity.ToString())
            item.SubItems.Add(If(issue.Category, ""))
            item.SubItems.Add(If(issue.SampleName, ""))
            item.SubItems.Add(If(issue.ElementName, ""))
            item.SubItems.Add(If(issue.Message, ""))
            item.Tag = issue
            _lstIssues.Items.Add(item)
        Next
    End Sub

    Private Function SelectedSample() As PreflightSample
        If _lstSamples.SelectedItems.Count = 0 Then Return Nothing
        ' The Tag was set to the sample in PopulateSamples; TryCast yields Nothing for any other
        ' tag.
        Return TryCast(_lstSamples.SelectedItems(0).Tag, PreflightSample)
    End Function

    Private Sub RenderSelectedSamplePreview()
        Dim sample = SelectedSample()
        If sample Is Nothing OrElse _template Is Nothing Then Return

        Try
            Cursor = Cursors.WaitCursor

            ' The rendered bitmap is copied into a new Bitmap before the Using disposes it, so the
            ' picture box keeps an image of its own.
            Using rendered = _renderer.Render(_template, sample.ToLabelData())
                SetPreviewImage(New Bitmap(rendered))
            End Using

            grpPreview.Text = "Rendered preview - " & sample.Name
        Catch ex As Exception
            ' Clears the preview and frees the previous image, so a failed render leaves no
            ' outdated picture.
            SetPreviewImage(Nothing)
            grpPreview.Text = "Rendered preview"
            MessageBox.Show(Me, ex.Message, "Preview failed", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Assigns the new image before disposing the old one, so the control never holds a disposed
    ''' image. Passing Nothing just clears the preview and frees it.
    ''' </summary>
    Private Sub SetPreviewImage(image As Image)
        Dim oldImage = _picPreview.Image
        _picPreview.Image = image
        oldImage?.Dispose()
    End Sub

    Private Sub ApplyCommonAutoFixes()
        If _template Is Nothing Then Return

        Dim answer = MessageBox.Show(
            Me,
            "Apply safe automatic fixes for common QA warnings?" & Environment.NewLine & Environment.NewLine &
            "This can enable RTL for Arabic text layers, repair duplicate layer IDs/names, normalize DPI/page defaults, lock decorative borders, and improve barcode quiet zones.",
            Text,
            MessageBoxButtons.YesNo,
            MessageBoxIcon.Question)

        If answer <> DialogResult.Yes Then Return

        Try
            Cursor = Cursors.WaitCursor

            Dim fixer As New TemplateAutoFixer()
            Dim result = fixer.ApplyCommonFixes(_template, _samples)
            If result.HasChanges Then _templateChanged = True

            ' Validation and preview run again so the issue list and picture reflect the fixed
            ' template. RunPreflight handles its own errors.
            RunPreflight()
            RenderSelectedSamplePreview()

            MessageBox.Show(Me, BuildAutoFixMessage(result), Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Auto fix failed", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Shared Function BuildAutoFixMessage(result As TemplateAutoFixResult) As String
        If result Is Nothing Then Return "No automatic fixes were applied."

        Dim sb As New StringBuilder()
        sb.AppendLine(result.SummaryText())

        If result.Changes IsNot Nothing AndAlso result.Changes.Count > 0 Then
            sb.AppendLine()
            sb.AppendLine("Changes:")
            ' At most 12 changes are listed, then a "- ..." line; with 15 changes the first 12
            ' appear followed by one ellipsis line. Warnings are capped at 8 the same way.
            For Each change In result.Changes.Take(12)
                sb.AppendLine("- " & change)
            Next
            If result.Changes.Count > 12 Then sb.AppendLine("- ...")
        End If

        If result.Warnings IsNot Nothing AndAlso result.Warnings.Count > 0 Then
            sb.AppendLine()
            sb.AppendLine("Notes:")
            For Each warning In result.Warnings.Take(8)
                sb.AppendLine("- " & warning)
            Next
            If result.Warnings.Count > 8 Then sb.AppendLine("- ...")
        End If

        ' This line is added whenever there are no changes, even if notes were listed above.
        If result.Changes Is Nothing OrElse result.Changes.Count = 0 Then
            sb.AppendLine()
            sb.AppendLine("No template changes were needed.")
        End If

        Return sb.ToString()
    End Function

    Private Sub ExportReportCsv()
        ' Export runs a preflight first if none has succeeded yet. If that run also fails, its
        ' error has already been shown and the method returns without opening the save dialog.
        If _report Is Nothing Then
            RunPreflight()
        End If

        If _report Is Nothing Then Return

        Using dlg As New SaveFileDialog()
            dlg.Title = "Export preflight report"
            dlg.Filter = "CSV files (*.csv)|*.csv|All files (*.*)|*.*"
            dlg.FileName = BuildDefaultReportFileName()

            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return

            Try
                ' UTF8Encoding(True) writes a byte order mark at the start of the file.
                File.WriteAllText(dlg.FileName, _report.ToCsv(), New UTF8Encoding(True))
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                MessageBox.Show(Me, ex.Message, "Export failed", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End Try
            MessageBox.Show(Me, "Preflight report exported successfully.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Using
    End Sub

    Private Function BuildDefaultReportFileName() As String
        Dim name = "template"
        ' The trimmed template code is used as the base name, with "template" as the fallback when
        ' the code is missing or blank.
        If _template IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(_template.TemplateCode) Then
            name = _template.TemplateCode.Trim()
        End If

        ' Characters invalid in file names become underscores, so a code "A/B" gives
        ' "A_B_preflight_" plus a yyyyMMdd_HHmm timestamp and ".csv".
        For Each c In Path.GetInvalidFileNameChars()
            name = name.Replace(c, "_"c)
        Next

        Return name & "_preflight_" & DateTime.Now.ToString("yyyyMMdd_HHmm", CultureInfo.InvariantCulture) & ".csv"
    End Function

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' Frees the preview image when the form closes. A Cancel result is then raised to OK if
        ' the template changed, which also covers closes that bypass the Close button, such as the
        ' title bar.
        SetPreviewImage(Nothing)
        If _templateChanged AndAlso DialogResult = DialogResult.Cancel Then
            DialogResult = DialogResult.OK
        End If
        MyBase.OnFormClosed(e)
    End Sub

End Class
End Namespace
