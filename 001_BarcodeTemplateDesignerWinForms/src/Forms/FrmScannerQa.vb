' Runs scanner quality checks for one label template by turning a list of preflight samples into
' grid rows, previewing and printing the selected sample, and recording what a scanner actually
' read back. Each row keeps its PreflightSample in Tag, and its cells hold the expected value,
' scan, result, printer, mode, dpi and notes. The side text boxes and result combo mirror the
' selected row, and Record writes them back into that row. Record also appends the row to a
' per-user history CSV, and Export writes the whole grid to a CSV file. Previews use the plain
' renderer when no printer is chosen and the production raster service otherwise, so printer and
' mode selection change what is drawn.
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Printing
Imports BarcodeTemplate.Core.Rendering
Imports BarcodeTemplate.Core.Validation

Namespace Forms
Public Class FrmScannerQa
    ''' <summary>
    ''' May be Nothing when the form is built without a template; the helpers that read it check for
    ''' that and fall back to placeholder text or skip rendering.
    ''' </summary>
    Private ReadOnly _template As LabelTemplate
    ''' <summary>
    ''' Filled once in the constructor; its order becomes the grid row order and is not changed
    ''' afterwards.
    ''' </summary>
    Private ReadOnly _samples As New List(Of PreflightSample)
    ''' <summary>
    ''' Shared by the plain design preview and by the production raster service built in
    ''' RenderQaPreview.
    ''' </summary>
    Private ReadOnly _renderer As ILabelRenderer = New BitmapLabelRenderer()
    ''' <summary>
    ''' Evaluates the first visible barcode's value expression against a sample's data to produce
    ''' the Expected column.
    ''' </summary>
    Private ReadOnly _resolver As New TemplateVariableResolver()

    ''' <summary>
    ''' Without a template or designer sample the grid holds only the default samples, and preview
    ''' rendering returns early.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing, Nothing)
    End Sub

    Public Sub New(template As LabelTemplate)
        Me.New(template, Nothing)
    End Sub

    ''' <summary>
    ''' The order matters: controls must exist before configuration, samples must be collected
    ''' before PopulateRows, and combos must be filled before SelectFirstRow so the first preview
    ''' sees the chosen printer and mode.
    ''' </summary>
    Public Sub New(template As LabelTemplate, currentSampleData As LabelData)
        InitializeComponent()
        _template = template

        ' FromLabelData can return Nothing, as the check below shows; in that case only the
        ' default samples are listed.
        Dim designerSample As PreflightSample = PreflightSample.FromLabelData("Current designer sample", currentSampleData)
        If designerSample IsNot Nothing Then
            _samples.Add(designerSample)
        End If
        ' Defaults are added after the designer sample, so the designer sample, when present, is
        ' row 0 and gets selected first.
        _samples.AddRange(PreflightSample.CreateDefaultSamples())

        InitializeRuntimeControls()
        PopulateRows()
        UpdateTemplateInfo()
        SelectFirstRow()
    End Sub

    ''' <summary>
    ''' Selecting a mode and loading printers raise SelectedIndexChanged on the combos, but the grid
    ''' is still empty here, so the preview handler finds no sample and returns.
    ''' </summary>
    Private Sub InitializeRuntimeControls()
        ConfigureGrid()
        _cboMode.DropDownStyle = ComboBoxStyle.DropDownList
        ' Binding to the enum values makes each SelectedItem a boxed PrinterMode, which the
        ' DirectCast in PrintSelectedSample relies on.
        _cboMode.DataSource = [Enum].GetValues(GetType(PrinterMode))
        SelectMode(PrinterMode.Monochrome)
        _cboResult.DropDownStyle = ComboBoxStyle.DropDownList
        _cboResult.Items.Clear()
        _cboResult.Items.AddRange(New Object() {"Pass", "Fail", "Retest", "Blocked"})
        ' Index 2 is "Retest" in the list just added.
        _cboResult.SelectedIndex = 2
        ' Loaded last; if any printer is installed the first one is selected, which switches
        ' previews to the production path.
        LoadPrinters()
    End Sub

    ''' <summary>
    ''' The grid is read-only, so results change only through the side panel and the Record button.
    ''' Fill weights are relative: Expected and Scanned at 145 each are about three times as wide as
    ''' Dpi at 45.
    ''' </summary>
    Private Sub ConfigureGrid()
        _gridResults.AutoGenerateColumns = False
        _gridResults.AllowUserToAddRows = False
        _gridResults.AllowUserToDeleteRows = False
        _gridResults.MultiSelect = False
        _gridResults.ReadOnly = True
        _gridResults.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        _gridResults.RowHeadersWidth = 28
        _gridResults.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        colSample.FillWeight = 105
        colSymbology.FillWeight = 80
        colExpected.FillWeight = 145
        colScanned.FillWeight = 145
        colResult.FillWeight = 60
        colPrinter.FillWeight = 100
        colMode.FillWeight = 80
        colDpi.FillWeight = 45
        colRecordedAt.FillWeight = 105
        colNotes.FillWeight = 130
    End Sub

    ''' <summary>
    ''' Compares boxed enum items with Equals because the items come from the DataSource; if no item
    ''' matches, the current selection is left as it was.
    ''' </summary>
    Private Sub SelectMode(mode As PrinterMode)
        For i As Integer = 0 To _cboMode.Items.Count - 1
            If Equals(_cboMode.Items(i), mode) Then
                _cboMode.SelectedIndex = i
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' With no installed printers the combo stays empty: previews use the design renderer,
    ''' ProductionDpiText falls back to the template dpi, and printing reports "Select a printer
    ''' first."
    ''' </summary>
    Private Sub LoadPrinters()
        _cboPrinter.Items.Clear()
        For Each printerName As String In PrinterSettings.InstalledPrinters
            _cboPrinter.Items.Add(printerName)
        Next
        If _cboPrinter.Items.Count > 0 Then
            _cboPrinter.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds every row from _samples, discarding any recorded results. Symbology and dpi come
    ''' from the template, so they are the same on every row.
    ''' </summary>
    Private Sub PopulateRows()
        _gridResults.Rows.Clear()
        For Each sample As PreflightSample In _samples
            Dim newIndex As Integer = _gridResults.Rows.Add()
            Dim row As DataGridViewRow = _gridResults.Rows(newIndex)
            row.Tag = sample
            row.Cells(colSample.Name).Value = If(sample.Name, "")
            row.Cells(colSymbology.Name).Value = DescribeSymbologies()
            ' Expected is resolved once here, so later template edits are not reflected until the
            ' rows are rebuilt.
            row.Cells(colExpected.Name).Value = ResolveExpectedValue(sample)
            row.Cells(colScanned.Name).Value = ""
            ' "Not tested" is not a result-combo item; UpdateSummary counts it in the retest
            ' bucket.
            row.Cells(colResult.Name).Value = "Not tested"
            row.Cells(colPrinter.Name).Value = ""
            row.Cells(colMode.Name).Value = ""
            row.Cells(colDpi.Name).Value = TemplateDpiText()
            row.Cells(colRecordedAt.Name).Value = ""
            row.Cells(colNotes.Name).Value = ""
            row.DefaultCellStyle.BackColor = Color.White
        Next
        UpdateSummary()
    End Sub

    ''' <summary>
    ''' Setting CurrentCell makes SelectedRow find the row through CurrentRow. Details and preview
    ''' are then loaded directly rather than relying on SelectionChanged having fired.
    ''' </summary>
    Private Sub SelectFirstRow()
        If _gridResults.Rows.Count = 0 Then
            Return
        End If
        _gridResults.ClearSelection()
        _gridResults.Rows(0).Selected = True
        _gridResults.CurrentCell = _gridResults.Rows(0).Cells(colSample.Name)
        LoadSelectedRowDetails()
        RenderSelectedPreview()
    End Sub

    ''' <summary>
    ''' Example: code "A1", 50 x 25.5 mm, 203 dpi gives "Template: A1 | 50 x 25.5 mm | 203 dpi |
    ''' Barcode: ...". The "0.##" format drops trailing zeros, and the current culture decides the
    ''' decimal separator.
    ''' </summary>
    Private Sub UpdateTemplateInfo()
        If _template Is Nothing OrElse _template.Page Is Nothing Then
            _lblTemplateInfo.Text = "No template loaded."
            Return
        End If

        _lblTemplateInfo.Text = String.Format(
            CultureInfo.CurrentCulture,
            "Template: {0} | {1:0.##} x {2:0.##} mm | {3} dpi | Barcode: {4}",
            If(String.IsNullOrWhiteSpace(_template.TemplateCode), "Untitled", _template.TemplateCode),
            _template.Page.WidthMm,
            _template.Page.HeightMm,
            _template.Page.Dpi,
            DescribeSymbologies())
    End Sub

    ''' <summary>
    ''' Prefers the current row and falls back to the first selected row; returns Nothing when the
    ''' grid is empty.
    ''' </summary>
    Private Function SelectedRow() As DataGridViewRow
        If _gridResults.CurrentRow IsNot Nothing AndAlso Not _gridResults.CurrentRow.IsNewRow Then
            Return _gridResults.CurrentRow
        End If
        If _gridResults.SelectedRows.Count > 0 Then
            Return _gridResults.SelectedRows(0)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' TryCast yields Nothing if a row's Tag is not a sample, and callers treat that like no
    ''' selection.
    ''' </summary>
    Private Function SelectedSample() As PreflightSample
        Dim row As DataGridViewRow = SelectedRow()
        If row Is Nothing Then
            Return Nothing
        End If
        Return TryCast(row.Tag, PreflightSample)
    End Function

    ''' <summary>
    ''' Any selection change reloads the side panel from the row, so scan text or notes typed but
    ''' not recorded are discarded.
    ''' </summary>
    Private Sub gridResults_SelectionChanged(sender As Object, e As EventArgs) Handles _gridResults.SelectionChanged
        LoadSelectedRowDetails()
        RenderSelectedPreview()
    End Sub

    ''' <summary>
    ''' Suggests a result as the user types: blank gives Retest, a normalized match gives Pass,
    ''' anything else gives Fail. The user can still change the combo before recording.
    ''' </summary>
    Private Sub txtScanned_TextChanged(sender As Object, e As EventArgs) Handles _txtScanned.TextChanged
        If String.IsNullOrWhiteSpace(_txtScanned.Text) Then
            SelectResult("Retest")
        ElseIf ScanMatchesExpected(_txtExpected.Text, _txtScanned.Text) Then
            SelectResult("Pass")
        Else
            SelectResult("Fail")
        End If
    End Sub

    Private Sub btnRefreshPreview_Click(sender As Object, e As EventArgs) Handles _btnRefreshPreview.Click
        RenderSelectedPreview()
    End Sub

    Private Sub btnSavePreview_Click(sender As Object, e As EventArgs) Handles _btnSavePreview.Click
        SaveSelectedPreview()
    End Sub

    Private Sub btnPrintSelected_Click(sender As Object, e As EventArgs) Handles _btnPrintSelected.Click
        PrintSelectedSample()
    End Sub

    Private Sub btnRecord_Click(sender As Object, e As EventArgs) Handles _btnRecord.Click
        RecordSelectedResult()
    End Sub

    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles _btnExport.Click
        ExportResultsCsv()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles _btnClose.Click
        Close()
    End Sub

    ''' <summary>
    ''' Setting _txtScanned below fires txtScanned_TextChanged, which picks a suggested result. The
    ''' stored result is applied afterwards, so the row's recorded outcome wins over that
    ''' suggestion.
    ''' </summary>
    Private Sub LoadSelectedRowDetails()
        Dim row As DataGridViewRow = SelectedRow()
        If row Is Nothing Then
            _txtExpected.Text = ""
            _txtScanned.Text = ""
            _txtNotes.Text = ""
            SelectResult("Retest")
            Return
        End If

        _txtExpected.Text = CellText(row, colExpected.Name)
        _txtScanned.Text = CellText(row, colScanned.Name)
        _txtNotes.Text = CellText(row, colNotes.Name)

        Dim existingResult As String = CellText(row, colResult.Name)
        ' "Not tested" and "Printed" are not combo items, so they show as Retest; any other stored
        ' text is matched case-insensitively by SelectResult.
        If String.IsNullOrWhiteSpace(existingResult) OrElse existingResult = "Not tested" OrElse existingResult = "Printed" Then
            SelectResult("Retest")
        Else
            SelectResult(existingResult)
        End If
    End Sub

    ''' <summary>
    ''' Leaves the current image in place when there is no sample or template. On a render error it
    ''' clears the preview and puts the message in the summary label, replacing the counts.
    ''' </summary>
    Private Sub RenderSelectedPreview()
        Dim sample As PreflightSample = SelectedSample()
        If sample Is Nothing OrElse _template Is Nothing Then
            Return
        End If

        Try
            Cursor = Cursors.WaitCursor
            Dim printerName As String
            Using image As Bitmap = RenderQaPreview(sample.ToLabelData())
                ' The rendered bitmap is disposed by the Using block, so the PictureBox receives
                ' its own copy.
                ReplacePreviewImage(New Bitmap(image))
            End Using
            printerName = SelectedPrinterName()
            ' The title switches between design and production wording based only on whether a
            ' printer is selected.
            grpPreview.Text = If(String.IsNullOrWhiteSpace(printerName),
                                 "Design preview - " & sample.Name,
                                 "Production preview - " & sample.Name & " - " & printerName)
        Catch ex As Exception
            ReplacePreviewImage(Nothing)
            grpPreview.Text = "Label preview"
            _lblSummary.Text = "Preview failed: " & ex.Message
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Falls back to the plain renderer at template resolution when no printer or mode is selected.
    ''' Otherwise it renders through the production raster service for that printer and mode.
    ''' </summary>
    Private Function RenderQaPreview(data As LabelData) As Bitmap
        Dim printerName As String = SelectedPrinterName()
        If String.IsNullOrWhiteSpace(printerName) OrElse _cboMode.SelectedItem Is Nothing Then
            Return _renderer.Render(_template, data)
        End If

        Return New ProductionPrintRasterService(_renderer).RenderMonochromeBitmap(_template, data, printerName, SelectedPrinterMode())
    End Function

    ''' <summary>
    ''' One handler serves both combos, so changing either printer or mode re-renders the preview.
    ''' </summary>
    Private Sub PrinterPreviewSelectionChanged(sender As Object, e As EventArgs) Handles _cboPrinter.SelectedIndexChanged, _cboMode.SelectedIndexChanged
        RenderSelectedPreview()
    End Sub

    ''' <summary>
    ''' The new image is assigned before the old one is disposed, so the PictureBox never holds a
    ''' disposed image. The null-conditional call covers the first assignment and clearing.
    ''' </summary>
    Private Sub ReplacePreviewImage(image As Image)
        Dim oldImage As Image = _picPreview.Image
        _picPreview.Image = image
        oldImage?.Dispose()
    End Sub

    ''' <summary>
    ''' Each precondition throws, so one catch reports every problem in both the summary label and a
    ''' message box. Print itself is inside the same try, so its failures are reported the same way.
    ''' </summary>
    Private Sub PrintSelectedSample()
        Try
            If _template Is Nothing Then
                Throw New InvalidOperationException("No template loaded.")
            End If
            If _cboPrinter.SelectedItem Is Nothing Then
                Throw New InvalidOperationException("Select a printer first.")
            End If
            If _cboMode.SelectedItem Is Nothing Then
                Throw New InvalidOperationException("Select a printer mode first.")
            End If
            Dim sample As PreflightSample = SelectedSample()
            If sample Is Nothing Then
                Throw New InvalidOperationException("Select a sample row first.")
            End If

            Dim mode As PrinterMode = DirectCast(_cboMode.SelectedItem, PrinterMode)
            Dim printerName As String = Convert.ToString(_cboPrinter.SelectedItem, CultureInfo.CurrentCulture)
            ' Convert.ToInt32 rounds a Decimal to the nearest integer, with halves going to the
            ' even value, for example 2.5 becomes 2.
            Dim copies As Integer = Convert.ToInt32(_nudCopies.Value)

            LabelPrinterFactory.Create(mode).Print(printerName, _template, sample.ToLabelData(), copies)

            Dim row As DataGridViewRow = SelectedRow()
            If row IsNot Nothing Then
                row.Cells(colPrinter.Name).Value = printerName
                row.Cells(colMode.Name).Value = mode.ToString()
                ' "Printed" marks the row as awaiting a scan. It is counted with retests and
                ' reloads as Retest, so the user still has to record a real result.
                SetRowStatus(row, "Printed", Color.AliceBlue)
            End If
            UpdateSummary()
            ' This message replaces the counts that UpdateSummary just wrote.
            _lblSummary.Text = "Printed scanner QA sample. Scan the physical label and record the result."
        Catch ex As Exception
            _lblSummary.Text = "Print failed: " & ex.Message
            MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Renders again at save time instead of copying the PictureBox image, so the current printer
    ''' and mode apply. Example default name: code "INV 01" and sample "Current designer sample"
    ''' give "INV_01_Current_designer_sample_scanner_qa.png".
    ''' </summary>
    Private Sub SaveSelectedPreview()
        Dim sample As PreflightSample = SelectedSample()
        If sample Is Nothing OrElse _template Is Nothing Then
            Return
        End If

        Using dialog As New SaveFileDialog()
            dialog.Title = "Save scanner QA preview"
            dialog.Filter = "PNG image (*.png)|*.png|Bitmap image (*.bmp)|*.bmp|All files (*.*)|*.*"
            dialog.FileName = SafeFilePart(If(_template.TemplateCode, "template")) & "_" & SafeFilePart(sample.Name) & "_scanner_qa.png"
            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If

            Try
                Using image As Bitmap = RenderQaPreview(sample.ToLabelData())
                    ' Only a ".bmp" extension gives BMP; any other name, including one chosen
                    ' under "All files", is written as PNG.
                    Dim format As Imaging.ImageFormat = If(Path.GetExtension(dialog.FileName).ToLowerInvariant() = ".bmp", Imaging.ImageFormat.Bmp, Imaging.ImageFormat.Png)
                    image.Save(dialog.FileName, format)
                End Using
            Catch ex As Exception
                _lblSummary.Text = "Save failed: " & ex.Message
                MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End Try
        End Using
        _lblSummary.Text = "Preview image saved."
    End Sub

    ''' <summary>
    ''' Copies the side panel into the row. Printer, mode and dpi are the selections at record time,
    ''' not necessarily those used when printing, and the dpi cell changes from template dpi to
    ''' production dpi.
    ''' </summary>
    Private Sub RecordSelectedResult()
        Dim row As DataGridViewRow = SelectedRow()
        If row Is Nothing Then
            Return
        End If

        Dim resultText As String = Convert.ToString(_cboResult.SelectedItem, CultureInfo.CurrentCulture)
        ' Blank only when no combo item is selected; it then records as Retest.
        If String.IsNullOrWhiteSpace(resultText) Then
            resultText = "Retest"
        End If

        row.Cells(colScanned.Name).Value = _txtScanned.Text.Trim()
        row.Cells(colResult.Name).Value = resultText
        row.Cells(colPrinter.Name).Value = If(_cboPrinter.SelectedItem Is Nothing, "", Convert.ToString(_cboPrinter.SelectedItem, CultureInfo.CurrentCulture))
        row.Cells(colMode.Name).Value = If(_cboMode.SelectedItem Is Nothing, "", Convert.ToString(_cboMode.SelectedItem, CultureInfo.CurrentCulture))
        row.Cells(colDpi.Name).Value = ProductionDpiText()
        ' Uses an invariant fixed format so the timestamp sorts as text and parses the same on
        ' every culture.
        row.Cells(colRecordedAt.Name).Value = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        row.Cells(colNotes.Name).Value = _txtNotes.Text.Trim()
        ApplyResultColor(row, resultText)
        UpdateSummary()
        _lblSummary.Text = "Scanner QA result recorded."
        ' Called last because a history failure rewrites the summary label with its own message.
        AppendHistory(row)
    End Sub

    ''' <summary>
    ''' Writes header plus every row, tested or not, replacing any existing file. The UTF-8 byte
    ''' order mark lets spreadsheet tools detect the encoding.
    ''' </summary>
    Private Sub ExportResultsCsv()
        Using dialog As New SaveFileDialog()
            dialog.Title = "Export scanner QA results"
            dialog.Filter = "CSV files (*.csv)|*.csv|All files (*.*)|*.*"
            dialog.FileName = BuildDefaultExportFileName()
            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If
            Try
                File.WriteAllText(dialog.FileName, BuildCsvForGrid(), New UTF8Encoding(True))
                _lblSummary.Text = "Scanner QA CSV exported."
            Catch ex As Exception
                _lblSummary.Text = "Export failed: " & ex.Message
                MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Appends one line per Record, so recording the same row twice leaves two history lines. The
    ''' header is written only when the file is missing or empty. A failure here leaves the
    ''' on-screen row updated and reports only in the summary label.
    ''' </summary>
    Private Sub AppendHistory(row As DataGridViewRow)
        Try
            Dim historyFile As String = HistoryFileName()
            Dim historyDirectory As String = Path.GetDirectoryName(historyFile)
            If Not String.IsNullOrWhiteSpace(historyDirectory) Then
                Directory.CreateDirectory(historyDirectory)
            End If
            Dim writeHeader As Boolean = Not File.Exists(historyFile) OrElse New FileInfo(historyFile).Length = 0
            Using writer As New StreamWriter(historyFile, True, New UTF8Encoding(True))
                If writeHeader Then
                    writer.WriteLine(CsvHeader())
                End If
                writer.WriteLine(CsvLineForRow(row))
            End Using
        Catch ex As Exception
            _lblSummary.Text = "Recorded on screen, but history save failed: " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Skips the new-row placeholder; since adding rows is disabled this covers all sample rows.
    ''' </summary>
    Private Function BuildCsvForGrid() As String
        Dim builder As New StringBuilder()
        builder.AppendLine(CsvHeader())
        For Each row As DataGridViewRow In _gridResults.Rows
            If row IsNot Nothing AndAlso Not row.IsNewRow Then
                builder.AppendLine(CsvLineForRow(row))
            End If
        Next
        Return builder.ToString()
    End Function

    ''' <summary>
    ''' saved_at is when the line is written, separate from recorded_at, which is when the result
    ''' was recorded. The fourteen values follow CsvHeader's column order, and every field is quoted
    ''' by Csv.
    ''' </summary>
    Private Function CsvLineForRow(row As DataGridViewRow) As String
        Dim values As String() = New String() {
            DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture),
            TemplateCode(),
            TemplateName(),
            TemplateSizeText(),
            CellText(row, colSample.Name),
            CellText(row, colSymbology.Name),
            CellText(row, colExpected.Name),
            CellText(row, colScanned.Name),
            CellText(row, colResult.Name),
            CellText(row, colPrinter.Name),
            CellText(row, colMode.Name),
            CellText(row, colDpi.Name),
            CellText(row, colRecordedAt.Name),
            CellText(row, colNotes.Name)
        }
        Return String.Join(",", values.Select(Function(value) Csv(value)).ToArray())
    End Function

    Private Shared Function CsvHeader() As String
        Return "saved_at,template_code,template_name,label_size,sample,barcode_type,expected,scanned,result,printer,mode,dpi,recorded_at,notes"
    End Function

    ''' <summary>
    ''' Always quotes and doubles inner quotes, so He said "hi" becomes "He said ""hi""" and commas
    ''' or line breaks stay inside one field. Nothing becomes "".
    ''' </summary>
    Private Shared Function Csv(value As String) As String
        Dim safe As String = If(value, "")
        Return """" & safe.Replace("""", """""") & """"
    End Function

    ''' <summary>
    ''' Only the first visible barcode defines the expected value, even when the template has
    ''' several. Without one, the sample's raw Barcode value is used.
    ''' </summary>
    Private Function ResolveExpectedValue(sample As PreflightSample) As String
        If sample Is Nothing Then
            Return ""
        End If
        Dim data As LabelData = sample.ToLabelData()
        Dim barcode As BarcodeElement = FirstVisibleBarcode()
        If barcode Is Nothing Then
            Return If(sample.Barcode, "")
        End If
        Return _resolver.Resolve(barcode.ValueExpression, data)
    End Function

    Private Function FirstVisibleBarcode() As BarcodeElement
        If _template Is Nothing OrElse _template.Elements Is Nothing Then
            Return Nothing
        End If
        ' "First" follows the template's element order.
        Return _template.Elements.OfType(Of BarcodeElement)().FirstOrDefault(Function(element) element.Visible)
    End Function

    ''' <summary>
    ''' Lists each visible barcode once per distinct description, ignoring case. For example, two
    ''' barcodes with the same symbology and auto-detect off produce a single entry.
    ''' </summary>
    Private Function DescribeSymbologies() As String
        If _template Is Nothing OrElse _template.Elements Is Nothing Then
            Return "No barcode"
        End If
        Dim values As String() = _template.Elements.OfType(Of BarcodeElement)().
            Where(Function(element) element.Visible).
            Select(Function(element) DescribeSymbology(element)).
            Distinct(StringComparer.OrdinalIgnoreCase).
            ToArray()
        If values.Length = 0 Then
            Return "No barcode"
        End If
        Return String.Join(", ", values)
    End Function

    ''' <summary>
    ''' With auto-detect off this is just the symbology name; otherwise it reads "&lt;mode&gt;
    ''' (&lt;symbology&gt; fallback)".
    ''' </summary>
    Private Shared Function DescribeSymbology(element As BarcodeElement) As String
        If element Is Nothing Then
            Return "Barcode"
        End If
        If element.AutoDetectMode = BarcodeAutoDetectMode.Off Then
            Return element.Symbology.ToString()
        End If
        Return element.AutoDetectMode.ToString() & " (" & element.Symbology.ToString() & " fallback)"
    End Function

    ''' <summary>
    ''' Compares exactly, case included, after trimming the ends and removing every CR and LF. For
    ''' example, "ABC123" followed by a line break matches "ABC123", but "abc123" does not.
    ''' </summary>
    Private Shared Function ScanMatchesExpected(expected As String, scanned As String) As Boolean
        Return String.Equals(NormalizeScan(expected), NormalizeScan(scanned), StringComparison.Ordinal)
    End Function

    Private Shared Function NormalizeScan(value As String) As String
        Return If(value, "").Trim().Replace(vbCr, "").Replace(vbLf, "")
    End Function

    ''' <summary>
    ''' Case-insensitive match against the combo items; an unknown value leaves the selection
    ''' unchanged.
    ''' </summary>
    Private Sub SelectResult(value As String)
        For i As Integer = 0 To _cboResult.Items.Count - 1
            If String.Equals(Convert.ToString(_cboResult.Items(i), CultureInfo.CurrentCulture), value, StringComparison.OrdinalIgnoreCase) Then
                _cboResult.SelectedIndex = i
                Return
            End If
        Next
    End Sub

    Private Sub SetRowStatus(row As DataGridViewRow, status As String, statusColor As Color)
        If row Is Nothing Then
            Return
        End If
        row.Cells(colResult.Name).Value = status
        row.DefaultCellStyle.BackColor = statusColor
    End Sub

    ''' <summary>
    ''' Pass is green, Fail is red and Blocked is yellow; Retest and any other text reset the row to
    ''' white, the same colour PopulateRows uses.
    ''' </summary>
    Private Sub ApplyResultColor(row As DataGridViewRow, resultText As String)
        If String.Equals(resultText, "Pass", StringComparison.OrdinalIgnoreCase) Then
            row.DefaultCellStyle.BackColor = Color.Honeydew
        ElseIf String.Equals(resultText, "Fail", StringComparison.OrdinalIgnoreCase) Then
            row.DefaultCellStyle.BackColor = Color.MistyRose
        ElseIf String.Equals(resultText, "Blocked", StringComparison.OrdinalIgnoreCase) Then
            row.DefaultCellStyle.BackColor = Color.LemonChiffon
        Else
            row.DefaultCellStyle.BackColor = Color.White
        End If
    End Sub

    Private Sub UpdateSummary()
        ' Retest, Not tested and Printed share one bucket, so with the texts this form writes, the
        ' four counts add up to the row count.
        Dim rowCount As Integer = _gridResults.Rows.Cast(Of DataGridViewRow)().Count(Function(row) Not row.IsNewRow)
        Dim passCount As Integer = CountResult("Pass")
        Dim failCount As Integer = CountResult("Fail")
        Dim blockedCount As Integer = CountResult("Blocked")
        Dim retestCount As Integer = CountResult("Retest") + CountResult("Not tested") + CountResult("Printed")

        _lblSummary.Text = String.Format(
            CultureInfo.CurrentCulture,
            "Rows: {0} | Pass: {1} | Fail: {2} | Retest/not tested: {3} | Blocked: {4}",
            rowCount,
            passCount,
            failCount,
            retestCount,
            blockedCount)
    End Sub

    Private Function CountResult(resultText As String) As Integer
        Return _gridResults.Rows.Cast(Of DataGridViewRow)().Count(Function(row) Not row.IsNewRow AndAlso String.Equals(CellText(row, colResult.Name), resultText, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Returns "" for a missing row, a row not attached to a grid, or an unknown column; a Nothing
    ''' cell value also becomes "".
    ''' </summary>
    Private Shared Function CellText(row As DataGridViewRow, columnName As String) As String
        If row Is Nothing OrElse row.DataGridView Is Nothing OrElse Not row.DataGridView.Columns.Contains(columnName) Then
            Return ""
        End If
        Return Convert.ToString(row.Cells(columnName).Value, CultureInfo.CurrentCulture)
    End Function

    ''' <summary>
    ''' Uses the same "Untitled" fallback as the info label, so the CSV and the export file name
    ''' agree with the screen.
    ''' </summary>
    Private Function TemplateCode() As String
        If _template Is Nothing OrElse String.IsNullOrWhiteSpace(_template.TemplateCode) Then
            Return "Untitled"
        End If
        Return _template.TemplateCode
    End Function

    ''' <summary>
    ''' Prefers TemplateNameEn, then TemplateNameAr; empty when neither is set.
    ''' </summary>
    Private Function TemplateName() As String
        If _template Is Nothing Then
            Return ""
        End If
        If Not String.IsNullOrWhiteSpace(_template.TemplateNameEn) Then
            Return _template.TemplateNameEn
        End If
        If Not String.IsNullOrWhiteSpace(_template.TemplateNameAr) Then
            Return _template.TemplateNameAr
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Invariant culture keeps a dot decimal separator so the CSV column is stable; for example 50
    ''' by 25.5 gives "50x25.5mm".
    ''' </summary>
    Private Function TemplateSizeText() As String
        If _template Is Nothing OrElse _template.Page Is Nothing Then
            Return ""
        End If
        Return String.Format(CultureInfo.InvariantCulture, "{0:0.##}x{1:0.##}mm", _template.Page.WidthMm, _template.Page.HeightMm)
    End Function

    Private Function TemplateDpiText() As String
        If _template Is Nothing OrElse _template.Page Is Nothing Then
            Return ""
        End If
        Return _template.Page.Dpi.ToString(CultureInfo.InvariantCulture)
    End Function

    Private Function SelectedPrinterName() As String
        If _cboPrinter.SelectedItem Is Nothing Then
            Return ""
        End If
        Return Convert.ToString(_cboPrinter.SelectedItem, CultureInfo.CurrentCulture)
    End Function

    ''' <summary>
    ''' Falls back to Monochrome when nothing is selected, which is also the initial selection.
    ''' </summary>
    Private Function SelectedPrinterMode() As PrinterMode
        If TypeOf _cboMode.SelectedItem Is PrinterMode Then
            Return DirectCast(_cboMode.SelectedItem, PrinterMode)
        End If
        Return PrinterMode.Monochrome
    End Function

    ''' <summary>
    ''' Without a printer this is the template dpi. With one, the calibration profile for that
    ''' printer and mode gives per-axis values from the template dpi: equal axes give one number
    ''' like "203", and unequal ones give "300x600".
    ''' </summary>
    Private Function ProductionDpiText() As String
        If _template Is Nothing OrElse _template.Page Is Nothing Then
            Return ""
        End If

        Dim printerName As String = SelectedPrinterName()
        If String.IsNullOrWhiteSpace(printerName) Then
            Return TemplateDpiText()
        End If

        Dim profile As PrinterCalibrationProfile = PrinterResolutionResolver.CreateEffectiveProfile(
            PrinterCalibrationProfileStore.LoadForPrinterSafe(printerName, SelectedPrinterMode()),
            printerName,
            SelectedPrinterMode())
        Dim dpiX As Integer = profile.EffectiveDpiX(_template.Page.Dpi)
        Dim dpiY As Integer = profile.EffectiveDpiY(_template.Page.Dpi)
        If dpiX = dpiY Then
            Return dpiX.ToString(CultureInfo.InvariantCulture)
        End If
        Return dpiX.ToString(CultureInfo.InvariantCulture) & "x" & dpiY.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The timestamp goes down to the minute, so two exports within the same minute propose the
    ''' same name.
    ''' </summary>
    Private Function BuildDefaultExportFileName() As String
        Return SafeFilePart(TemplateCode()) & "_scanner_qa_" & DateTime.Now.ToString("yyyyMMdd_HHmm", CultureInfo.InvariantCulture) & ".csv"
    End Function

    ''' <summary>
    ''' Example: " My Label:v2 " trims to "My Label:v2", the colon is an invalid file-name
    ''' character, and spaces become underscores, giving "My_Label_v2". Blank input gives
    ''' "template", and results longer than 80 characters are cut.
    ''' </summary>
    Private Shared Function SafeFilePart(value As String) As String
        Dim safe As String = If(String.IsNullOrWhiteSpace(value), "template", value.Trim())
        For Each invalid As Char In Path.GetInvalidFileNameChars()
            safe = safe.Replace(invalid, "_"c)
        Next
        safe = safe.Replace(" "c, "_"c)
        If safe.Length > 80 Then
            safe = safe.Substring(0, 80)
        End If
        Return safe
    End Function

    ''' <summary>
    ''' Kept in the user's application-data folder; AppendHistory creates the subfolder when needed.
    ''' </summary>
    Private Shared Function HistoryFileName() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "BarcodeTemplateSuite", "scanner-qa-history.csv")
    End Function

    ''' <summary>
    ''' Releases the last preview bitmap, which this form owns, before the base close processing.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ReplacePreviewImage(Nothing)
        MyBase.OnFormClosed(e)
    End Sub

End Class
End Namespace
