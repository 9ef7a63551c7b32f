' Lets a user hold many label rows in a grid, then validate, preview, print or export each one
' against a single label template. Each grid row becomes a LabelData through BuildData, and the
' preview, validation, printing and export paths all use that one conversion and the same
' renderer. When a printer and mode are chosen, previews and checks use a monochrome production
' raster; otherwise they use the plain design render. The _loadingRows flag is shared state:
' LoadCsv sets it so that selection, combo and cell-edit handlers do not re-render while the grid
' is being refilled. The PictureBox image is owned by the form and is swapped only through
' ReplacePreviewImage.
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

Public Class FrmBatchPrint
    ''' <summary>
    ''' Can be Nothing when the parameterless constructor is used, so every path that renders or
    ''' validates checks it first.
    ''' </summary>
    Private ReadOnly _template As LabelTemplate
    ''' <summary>
    ''' One renderer instance serves the on-screen preview, the production raster service and the
    ''' command exporter, so all three draw the label the same way.
    ''' </summary>
    Private ReadOnly _renderer As ILabelRenderer = New BitmapLabelRenderer()
    ''' <summary>
    ''' True only while LoadCsv refills the grid; the event handlers below return early while it is
    ''' set.
    ''' </summary>
    Private _loadingRows As Boolean

    Public Sub New()
        ' Passing Nothing leaves the form usable but empty of template: the info label says so and
        ' RefreshSelectedPreview does nothing.
        Me.New(Nothing)
    End Sub

    Public Sub New(template As LabelTemplate)
        MyBase.New()
        InitializeComponent()

        ' The template must be assigned before InitializeRuntimeControls, because
        ' UpdateTemplateInfo reads it; the preview is rendered last, once sample rows exist.
        _template = template
        InitializeRuntimeControls()
        AddSampleRowsIfEmpty()
        RefreshSelectedPreview()
    End Sub

    Private Sub InitializeRuntimeControls()
        _cboMode.DropDownStyle = ComboBoxStyle.DropDownList
        ' Binding to the enum values makes SelectedItem a boxed PrinterMode, which
        ' SelectedPrinterMode tests with TypeOf before casting.
        _cboMode.DataSource = System.Enum.GetValues(GetType(PrinterMode))

        LoadPrinters()
        UpdateTemplateInfo()
        ConfigureGridDefaults()
    End Sub

    Private Sub ConfigureGridDefaults()
        _gridRows.AutoGenerateColumns = False
        ' Allowing added rows leaves a trailing placeholder row, so every enumeration of rows in
        ' this class filters out IsNewRow.
        _gridRows.AllowUserToAddRows = True
        _gridRows.AllowUserToDeleteRows = True
        _gridRows.MultiSelect = True
        _gridRows.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        _gridRows.RowHeadersWidth = 34
        _gridRows.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

        ' In Fill mode the weights are relative: they sum to 783, so the product name column gets
        ' about 160/783 ≈ 20% of the width and quantity about 48/783 ≈ 6%.
        colBarcode.FillWeight = 95
        colItemCode.FillWeight = 75
        colProductName.FillWeight = 160
        colProductNameAr.FillWeight = 150
        colPrice.FillWeight = 65
        colCurrency.FillWeight = 60
        colQty.FillWeight = 48
        colStatus.FillWeight = 130
    End Sub

    Private Sub LoadPrinters()
        _cboPrinter.Items.Clear()
        ' The first installed printer is selected by default. With no printers,
        ' SelectedPrinterName returns "" and the preview falls back to the design render.
        For Each printerName As String In PrinterSettings.InstalledPrinters
            _cboPrinter.Items.Add(printerName)
        Next

        If _cboPrinter.Items.Count > 0 Then
            _cboPrinter.SelectedIndex = 0
        End If
    End Sub

    Private Sub UpdateTemplateInfo()
        If _template Is Nothing OrElse _template.Page Is Nothing Then
            _lblTemplateInfo.Text = "No template loaded."
            Return
        End If

        ' Widths use "0.##", so trailing zeros drop: a blank code, 50 x 25.5 mm at 203 dpi shows
        ' "Template: Untitled | 50 x 25.5 mm | 203 dpi".
        _lblTemplateInfo.Text = String.Format(
            CultureInfo.CurrentCulture,
            "Template: {0}  |  {1:0.##} x {2:0.##} mm  |  {3} dpi",
            If(String.IsNullOrWhiteSpace(_template.TemplateCode), "Untitled", _template.TemplateCode),
            _template.Page.WidthMm,
            _template.Page.HeightMm,
            _template.Page.Dpi)
    End Sub

    Private Sub AddSampleRowsIfEmpty()
        ' Only real rows count; the new-row placeholder alone still triggers the samples.
        If _gridRows.Rows.Cast(Of DataGridViewRow)().Any(Function(row) Not row.IsNewRow) Then
            Return
        End If

        AddRow("123456789012", "ITEM001", "Sample Product", "", "1.500", "BD", 1)
        AddRow("6291041500213", "ITEM002", "Scanner Test Item", "", "0.950", "BD", 1)
        AddRow("123456789012", "ITEM003", "Arabic Sample", "منتج تجريبي", "1.500", "د.ب", 1)
    End Sub

    Private Sub AddRow(
        barcode As String,
        itemCode As String,
        productName As String,
        productNameAr As String,
        price As String,
        currency As String,
        quantity As Integer)

        ' Rows.Add inserts above the placeholder row and returns the new index; cells are then
        ' addressed by column Name.
        Dim rowIndex = _gridRows.Rows.Add()
        Dim row = _gridRows.Rows(rowIndex)

        row.Cells(colBarcode.Name).Value = barcode
        row.Cells(colItemCode.Name).Value = itemCode
        row.Cells(colProductName.Name).Value = productName
        row.Cells(colProductNameAr.Name).Value = productNameAr
        row.Cells(colPrice.Name).Value = price
        row.Cells(colCurrency.Name).Value = currency
        ' Quantity is stored as invariant text and floored at 1, so 0 or -3 becomes "1". There is
        ' no upper bound here; GetQuantity caps the value at 999 when it is read.
        row.Cells(colQty.Name).Value = Math.Max(1, quantity).ToString(CultureInfo.InvariantCulture)
        row.Cells(colStatus.Name).Value = "New"
    End Sub

    ''' <summary>
    ''' Builds the label data the renderer, validator, printer and exporter all consume. Text that
    ''' fails to parse as a price silently becomes 0 here; ValidateRow reports it separately.
    ''' </summary>
    Private Function BuildData(row As DataGridViewRow) As LabelData
        Dim price As Decimal = 0D
        Dim priceText = GetCellText(row, colPrice.Name)
        ' Current culture is tried first, invariant only if that fails. Group separators are not
        ' accepted, so "1.500" is 1.5 even where '.' groups thousands.
        If Not Decimal.TryParse(priceText, NumberStyles.Any And Not NumberStyles.AllowThousands, CultureInfo.CurrentCulture, price) Then
            ' A failed TryParse leaves price at 0, so text such as "abc" yields 0D.
            Decimal.TryParse(priceText, NumberStyles.Any And Not NumberStyles.AllowThousands, CultureInfo.InvariantCulture, price)
        End If

        Return New LabelData() With {
            .Barcode = GetCellText(row, colBarcode.Name),
            .ItemCode = GetCellText(row, colItemCode.Name),
            .ProductName = GetCellText(row, colProductName.Name),
            .ProductNameAr = GetCellText(row, colProductNameAr.Name),
            .Price = price,
            .Currency = GetCellText(row, colCurrency.Name),
            .Quantity = GetQuantity(row)
        }
    End Function

    ''' <summary>
    ''' Always returns a value from 1 to 999. Empty or non-numeric text parses to 0, which becomes
    ''' 1; "5000" becomes 999. "1,000" also becomes 1, because NumberStyles.Integer allows no group
    ''' separators.
    ''' </summary>
    Private Function GetQuantity(row As DataGridViewRow) As Integer
        Dim qty = 1
        Integer.TryParse(GetCellText(row, colQty.Name), NumberStyles.Integer, CultureInfo.CurrentCulture, qty)

        If qty < 1 Then
            qty = 1
        End If

        If qty > 999 Then
            qty = 999
        End If

        Return qty
    End Function

    ''' <summary>
    ''' Returns "" for a missing row, a blank column name or a column not in the grid. A null cell
    ''' value converts to "", and the result is trimmed.
    ''' </summary>
    Private Shared Function GetCellText(row As DataGridViewRow, columnName As String) As String
        If row Is Nothing OrElse String.IsNullOrWhiteSpace(columnName) Then
            Return ""
        End If

        ' A row not attached to a grid skips the column check and is read directly.
        If row.DataGridView IsNot Nothing AndAlso Not row.DataGridView.Columns.Contains(columnName) Then
            Return ""
        End If

        Return Convert.ToString(row.Cells(columnName).Value, CultureInfo.CurrentCulture).Trim()
    End Function

    ''' <summary>
    ''' With selectedOnly but nothing selected, all rows are used. Selected rows are sorted by Index
    ''' because the SelectedRows collection need not follow grid order.
    ''' </summary>
    Private Function GetTargetRows(selectedOnly As Boolean) As List(Of DataGridViewRow)
        Dim rows As IEnumerable(Of DataGridViewRow)

        If selectedOnly AndAlso _gridRows.SelectedRows.Count > 0 Then
            rows = _gridRows.SelectedRows.Cast(Of DataGridViewRow)().OrderBy(Function(row) row.Index)
        Else
            rows = _gridRows.Rows.Cast(Of DataGridViewRow)()
        End If

        ' Materialised to a list, so callers can use Count and iterate without re-querying the
        ' grid.
        Return rows.Where(Function(row) row IsNot Nothing AndAlso Not row.IsNewRow).ToList()
    End Function

    ''' <summary>
    ''' Prefers the row of the current cell; falls back to the first real row, or Nothing when the
    ''' grid holds only the placeholder.
    ''' </summary>
    Private Function GetCurrentRow() As DataGridViewRow
        If _gridRows.CurrentRow IsNot Nothing AndAlso Not _gridRows.CurrentRow.IsNewRow Then
            Return _gridRows.CurrentRow
        End If

        Return GetTargetRows(False).FirstOrDefault()
    End Function

    Private Sub RefreshSelectedPreview()
        If _template Is Nothing Then
            Return
        End If

        Dim row = GetCurrentRow()
        If row Is Nothing Then
            ReplacePreviewImage(Nothing)
            _lblStatus.Text = "No row selected."
            Return
        End If

        Try
            ' The renderer's bitmap is disposed by the Using block, so the PictureBox receives an
            ' independent copy that it keeps.
            Using bitmap = RenderRowPreview(row)
                ReplacePreviewImage(New Bitmap(bitmap))
            End Using

            Dim printerName = SelectedPrinterName()
            ' The wording tells the user whether the image is the design render or the production
            ' raster for the chosen printer and mode.
            _lblStatus.Text = If(String.IsNullOrWhiteSpace(printerName), "Design preview ready.", $"Production preview ready for {printerName} ({SelectedPrinterMode().ToString()}).")
        Catch ex As Exception
            _lblStatus.Text = "Preview error: " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' The design render is used when no printer name or mode is available; otherwise the label is
    ''' rendered as the printer would receive it. The caller disposes the returned bitmap.
    ''' </summary>
    Private Function RenderRowPreview(row As DataGridViewRow) As Bitmap
        Dim printerName = SelectedPrinterName()
        If String.IsNullOrWhiteSpace(printerName) OrElse _cboMode.SelectedItem Is Nothing Then
            Return _renderer.Render(_template, BuildData(row))
        End If

        Return New ProductionPrintRasterService(_renderer).RenderMonochromeBitmap(_template, BuildData(row), printerName, SelectedPrinterMode())
    End Function

    Private Function SelectedPrinterName() As String
        If _cboPrinter.SelectedItem Is Nothing Then
            Return ""
        End If

        Return Convert.ToString(_cboPrinter.SelectedItem, CultureInfo.CurrentCulture)
    End Function

    Private Function SelectedPrinterMode() As PrinterMode
        If TypeOf _cboMode.SelectedItem Is PrinterMode Then
            Return CType(_cboMode.SelectedItem, PrinterMode)
        End If

        ' With no PrinterMode selected, the enum's zero value is returned.
        Return CType(Nothing, PrinterMode)
    End Function

    ''' <summary>
    ''' The new image is assigned before the old one is disposed, so the control never holds a
    ''' disposed image.
    ''' </summary>
    Private Sub ReplacePreviewImage(image As Image)
        Dim oldImage = _preview.Image
        _preview.Image = image
        If oldImage IsNot Nothing Then
            oldImage.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Collects messages from basic field checks, Error-severity preflight issues and, if all of
    ''' those pass, a trial production render. Placeholder rows return False without any status
    ''' change. With showOkStatus False, a passing row keeps its status so that print and export can
    ''' write their own.
    ''' </summary>
    Private Function ValidateRow(row As DataGridViewRow, showOkStatus As Boolean) As Boolean
        If row Is Nothing OrElse row.IsNewRow Then
            Return False
        End If

        Dim errors As New List(Of String)()

        If _template Is Nothing Then
            errors.Add("No template")
        End If

        If String.IsNullOrWhiteSpace(GetCellText(row, colBarcode.Name)) Then
            errors.Add("barcode is empty")
        End If

        Dim priceText = GetCellText(row, colPrice.Name)
        Dim price As Decimal = 0D
        ' An empty price is accepted (BuildData turns it into 0); only non-empty text that fails
        ' in both cultures, such as "abc", is an error.
        If Not String.IsNullOrWhiteSpace(priceText) AndAlso
           Not Decimal.TryParse(priceText, NumberStyles.Any And Not NumberStyles.AllowThousands, CultureInfo.CurrentCulture, price) AndAlso
           Not Decimal.TryParse(priceText, NumberStyles.Any And Not NumberStyles.AllowThousands, CultureInfo.InvariantCulture, price) Then
            errors.Add("price is invalid")
        End If

        If GetQuantity(row) < 1 Then
            errors.Add("quantity is invalid")
        End If

        If _template IsNot Nothing Then
            Dim data = BuildData(row)
            ' The sample name uses the 1-based row number, so grid index 0 is reported as "Batch
            ' row 1".
            Dim sample = PreflightSample.FromLabelData("Batch row " & (row.Index + 1).ToString(CultureInfo.InvariantCulture), data)
            Dim report = New PreflightValidator().Run(_template, New PreflightSample() {sample})

            For Each issue In report.Issues
                ' Warnings and other non-Error severities do not fail the row.
                If issue IsNot Nothing AndAlso issue.Severity = PreflightIssueSeverity.Error Then
                    errors.Add(issue.Message)
                End If
            Next

            Dim printerName = SelectedPrinterName()
            ' The production render runs only when no error was found so far and a printer and
            ' mode are selected. An exception or a zero-size bitmap becomes a row error.
            If errors.Count = 0 AndAlso Not String.IsNullOrWhiteSpace(printerName) AndAlso _cboMode.SelectedItem IsNot Nothing Then
                Try
                    Using bitmap = New ProductionPrintRasterService(_renderer).RenderMonochromeBitmap(_template, data, printerName, SelectedPrinterMode())
                        If bitmap.Width <= 0 OrElse bitmap.Height <= 0 Then
                            errors.Add("Production renderer returned an empty label.")
                        End If
                    End Using
                Catch ex As Exception
                    errors.Add(ex.Message)
                End Try
            End If
        End If

        If errors.Count = 0 Then
            If showOkStatus Then
                SetRowStatus(row, "OK", Color.White)
            End If
            Return True
        End If

        ' At most three messages are shown: four errors a, b, c, d give "Error: a; b; c" on a
        ' MistyRose row.
        SetRowStatus(row, "Error: " & String.Join("; ", errors.Take(3).ToArray()), Color.MistyRose)
        Return False
    End Function

    Private Sub SetRowStatus(row As DataGridViewRow, status As String, backColor As Color)
        If row Is Nothing OrElse row.IsNewRow Then
            Return
        End If

        ' Writing the Status cell raises CellValueChanged, which the handler ignores for this
        ' column, so a status write never turns into "Changed".
        row.Cells(colStatus.Name).Value = status
        row.DefaultCellStyle.BackColor = backColor
    End Sub

    Private Sub ValidateRows(selectedOnly As Boolean)
        Dim rows = GetTargetRows(selectedOnly)
        Dim okCount = 0

        For Each row In rows
            If ValidateRow(row, True) Then
                okCount += 1
            End If
        Next

        ' For example, 5 rows with 3 passing give "Validated 5 row(s). OK: 3, Error: 2."
        _lblStatus.Text = String.Format(
            CultureInfo.CurrentCulture,
            "Validated {0} row(s). OK: {1}, Error: {2}.",
            rows.Count,
            okCount,
            rows.Count - okCount)
    End Sub

    ''' <summary>
    ''' Missing template, printer, mode or rows are thrown as InvalidOperationException so that the
    ''' outer catch reports them. Within the loop, invalid rows keep their error status and are
    ''' skipped, and a print exception marks only that row, so the rest of the batch continues.
    ''' </summary>
    Private Sub PrintRows(selectedOnly As Boolean)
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

            Dim rows = GetTargetRows(selectedOnly)
            If rows.Count = 0 Then
                Throw New InvalidOperationException("No rows to print.")
            End If

            Dim printerName = Convert.ToString(_cboPrinter.SelectedItem, CultureInfo.CurrentCulture)
            ' One printer object, created for the selected mode, is reused for every row.
            Dim printer = LabelPrinterFactory.Create(CType(_cboMode.SelectedItem, PrinterMode))
            Dim printedOk = 0

            For Each row In rows
                If ValidateRow(row, False) Then
                    Try
                        ' The copy count is the row quantity clamped to 1–999.
                        printer.Print(printerName, _template, BuildData(row), GetQuantity(row))
                        printedOk += 1
                        SetRowStatus(row, "Printed", Color.Honeydew)
                    Catch ex As Exception
                        SetRowStatus(row, "Print error: " & ex.Message, Color.MistyRose)
                    End Try
                End If
            Next

            ' For example, 4 rows with one invalid and one print failure give "Printed 2 of 4
            ' row(s)."
            _lblStatus.Text = String.Format(CultureInfo.CurrentCulture, "Printed {0} of {1} row(s).", printedOk, rows.Count)
            MessageBox.Show(Me, _lblStatus.Text, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            _lblStatus.Text = "Print error: " & ex.Message
            MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Saves exactly what the preview shows: the design render, or the production raster when a
    ''' printer and mode are selected. Without a row it returns silently.
    ''' </summary>
    Private Sub SaveSelectedPreview()
        Dim row = GetCurrentRow()
        If row Is Nothing Then
            Return
        End If

        Using dialog As New SaveFileDialog()
            dialog.Filter = "PNG image (*.png)|*.png|Bitmap image (*.bmp)|*.bmp|All files (*.*)|*.*"
            ' The suggested name is built like export names, for example
            ' "SHELF_01_001_123456789012.png".
            dialog.FileName = BuildBaseFileName(row, "preview") & ".png"
            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If

            Try
                Using bitmap = RenderRowPreview(row)
                    Dim imageFormat As System.Drawing.Imaging.ImageFormat
                    ' The format follows the extension only: ".bmp" gives BMP, and any other
                    ' extension, such as "label.jpg", receives PNG data.
                    If Path.GetExtension(dialog.FileName).ToLowerInvariant() = ".bmp" Then
                        imageFormat = System.Drawing.Imaging.ImageFormat.Bmp
                    Else
                        imageFormat = System.Drawing.Imaging.ImageFormat.Png
                    End If
                    bitmap.Save(dialog.FileName, imageFormat)
                End Using
            Catch ex As Exception
                _lblStatus.Text = "Save error: " & ex.Message
                MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End Try
        End Using

        ' Reached only on success, because every failure path returns before this point.
        _lblStatus.Text = "Preview image saved."
    End Sub

    ''' <summary>
    ''' Works on the selected rows, or on all rows if none is selected. Unlike printing, a printer
    ''' is optional here and may be passed as "". Production mode writes one PNG preview per row;
    ''' other modes write the exporter's command as ASCII text or raw bytes, using the extension the
    ''' exporter returns.
    ''' </summary>
    Private Sub SaveCommandFiles()
        Try
            If _template Is Nothing Then
                Throw New InvalidOperationException("No template loaded.")
            End If

            If _cboMode.SelectedItem Is Nothing Then
                Throw New InvalidOperationException("Select a printer mode first.")
            End If

            Dim mode = CType(_cboMode.SelectedItem, PrinterMode)
            Dim printerName = If(_cboPrinter.SelectedItem Is Nothing, "", Convert.ToString(_cboPrinter.SelectedItem, CultureInfo.CurrentCulture))
            ' True means selected rows, with GetTargetRows falling back to every row when nothing
            ' is selected.
            Dim rows = GetTargetRows(True)
            If rows.Count = 0 Then
                Throw New InvalidOperationException("No rows to export.")
            End If

            Using folder As New FolderBrowserDialog()
                folder.Description = "Select folder for printer command / preview files"
                If folder.ShowDialog(Me) <> DialogResult.OK Then
                    Return
                End If

                Dim exportedCount = 0

                For Each row In rows
                    If ValidateRow(row, False) Then
                        Dim baseName = BuildBaseFileName(row, "row" & (row.Index + 1).ToString(CultureInfo.InvariantCulture))

                        If mode = PrinterMode.Production Then
                            Dim previewPath = Path.Combine(folder.SelectedPath, baseName & ".png")
                            PrinterCommandExporter.RenderProductionPreviewPng(_template, BuildData(row), previewPath, printerName, mode, _renderer)
                        Else
                            Dim result = PrinterCommandExporter.Export(mode, _template, BuildData(row), GetQuantity(row), printerName, _renderer)
                            Dim commandPath = Path.Combine(folder.SelectedPath, baseName & result.FileExtension)
                            If result.IsText Then
                                ' With Encoding.ASCII, any non-ASCII characters in the command
                                ' text are written as '?'.
                                File.WriteAllText(commandPath, result.TextCommand, Encoding.ASCII)
                            Else
                                File.WriteAllBytes(commandPath, result.BytesCommand)
                            End If
                        End If

                        ' A row counts only after its file is written. An exception aborts the
                        ' remaining rows through the outer catch, and files already written stay
                        ' on disk.
                        exportedCount += 1
                        SetRowStatus(row, "Exported", Color.Honeydew)
                    End If
                Next

                _lblStatus.Text = String.Format(CultureInfo.CurrentCulture, "Exported {0} file(s).", exportedCount)
            End Using

        Catch ex As Exception
            _lblStatus.Text = "Export error: " & ex.Message
            MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Example: template "SHELF 01", grid index 4 and barcode "629/1" give "SHELF_01_005_629_1".
    ''' The row number is padded to three digits, but longer numbers are not cut.
    ''' </summary>
    Private Function BuildBaseFileName(row As DataGridViewRow, fallback As String) As String
        Dim templateCode = "template"
        If _template IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(_template.TemplateCode) Then
            templateCode = _template.TemplateCode
        End If

        Dim barcode = GetCellText(row, colBarcode.Name)
        If String.IsNullOrWhiteSpace(barcode) Then
            barcode = fallback
        End If

        Return SafeFilePart(templateCode) & "_" & (row.Index + 1).ToString("000", CultureInfo.InvariantCulture) & "_" & SafeFilePart(barcode)
    End Function

    ''' <summary>
    ''' A blank value becomes "item". Characters invalid in file names and spaces become '_', and
    ''' the result is cut to 60 characters.
    ''' </summary>
    Private Shared Function SafeFilePart(value As String) As String
        Dim result = If(String.IsNullOrWhiteSpace(value), "item", value.Trim())
        For Each invalidChar In Path.GetInvalidFileNameChars()
            result = result.Replace(invalidChar, "_"c)
        Next
        result = result.Replace(" "c, "_"c)
        If result.Length > 60 Then
            result = result.Substring(0, 60)
        End If
        Return result
    End Function

    ''' <summary>
    ''' An empty file leaves the grid untouched. Otherwise the grid is cleared and refilled with
    ''' _loadingRows set; Finally clears the flag even if parsing throws. Every row is then
    ''' validated, so the loaded rows show OK or Error, before the preview is redrawn.
    ''' </summary>
    Private Sub LoadCsv()
        Using dialog As New OpenFileDialog()
            dialog.Filter = "CSV files (*.csv)|*.csv|All files (*.*)|*.*"
            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If

            Dim lines As String()
            Try
                lines = File.ReadAllLines(dialog.FileName, Encoding.UTF8)
            Catch ex As Exception
                _lblStatus.Text = "Load error: " & ex.Message
                MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End Try
            If lines.Length = 0 Then
                Return
            End If

            _loadingRows = True
            Try
                _gridRows.Rows.Clear()

                Dim firstCells = SplitCsvLine(lines(0))
                ' Without a recognised header, an empty map is passed and all columns are read by
                ' position.
                Dim hasHeader = LooksLikeHeader(firstCells)
                Dim header = If(hasHeader, BuildHeaderMap(firstCells), New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase))

                ' Starts after the header line when there is one; blank lines are skipped.
                For i = If(hasHeader, 1, 0) To lines.Length - 1
                    If String.IsNullOrWhiteSpace(lines(i)) Then
                        Continue For
                    End If

                    Dim cells = SplitCsvLine(lines(i))
                    AddCsvRow(cells, header, hasHeader)
                Next

            Finally
                _loadingRows = False
            End Try
        End Using

        ValidateRows(False)
        RefreshSelectedPreview()
    End Sub

    ''' <summary>
    ''' A headerless line with five or fewer cells is read as Barcode, Name, Price, Currency,
    ''' Quantity; otherwise the seven-column layout is used, by header name or by position. For
    ''' example, "123,Milk,0.500" gives barcode 123, name Milk, price 0.500, currency BD and
    ''' quantity 1.
    ''' </summary>
    Private Sub AddCsvRow(cells As List(Of String), header As Dictionary(Of String, Integer), hasHeader As Boolean)
        If Not hasHeader AndAlso cells IsNot Nothing AndAlso cells.Count <= 5 Then
            Dim legacyBarcode = CsvValue(cells, header, hasHeader, Nothing, 0)
            Dim legacyName = CsvValue(cells, header, hasHeader, Nothing, 1)
            Dim legacyPrice = CsvValue(cells, header, hasHeader, Nothing, 2)
            Dim legacyCurrency = CsvValue(cells, header, hasHeader, Nothing, 3)
            Dim legacyQuantity = CsvValue(cells, header, hasHeader, Nothing, 4)
            Dim qty = 1
            ' A failed parse gives 0, which becomes 1. There is no upper cap here, so "5000" is
            ' stored as typed and GetQuantity caps it at 999 on use.
            Integer.TryParse(legacyQuantity, NumberStyles.Integer, CultureInfo.CurrentCulture, qty)
            If qty < 1 Then
                qty = 1
            End If
            AddRow(legacyBarcode, "", legacyName, "", legacyPrice, If(String.IsNullOrWhiteSpace(legacyCurrency), "BD", legacyCurrency), qty)
            Return
        End If

        ' Aliases are tried in order, matched case-insensitively against the trimmed header text;
        ' the first alias whose column exists in this line wins.
        Dim barcode = CsvValue(cells, header, hasHeader, New String() {"barcode", "bar code", "item barcode"}, 0)
        Dim itemCode = CsvValue(cells, header, hasHeader, New String() {"itemcode", "item code", "code", "sku"}, 1)
        Dim productName = CsvValue(cells, header, hasHeader, New String() {"productname", "product name", "name", "description"}, 2)
        Dim productNameAr = CsvValue(cells, header, hasHeader, New String() {"productnamear", "product name ar", "arabic name", "name2"}, 3)
        Dim price = CsvValue(cells, header, hasHeader, New String() {"price", "amount"}, 4)
        Dim currency = CsvValue(cells, header, hasHeader, New String() {"currency", "curr"}, 5)
        Dim quantityText = CsvValue(cells, header, hasHeader, New String() {"quantity", "qty", "copies"}, 6)

        Dim quantity = 1
        Integer.TryParse(quantityText, NumberStyles.Integer, CultureInfo.CurrentCulture, quantity)
        If quantity < 1 Then
            quantity = 1
        End If

        AddRow(barcode, itemCode, productName, productNameAr, price, If(String.IsNullOrWhiteSpace(currency), "BD", currency), quantity)
    End Sub

    ''' <summary>
    ''' With a header, only the named aliases are used and fallbackIndex is ignored, so a missing
    ''' column or a short line gives "". Without a header, the value comes from fallbackIndex.
    ''' </summary>
    Private Shared Function CsvValue(cells As List(Of String), header As Dictionary(Of String, Integer), hasHeader As Boolean, names As String(), fallbackIndex As Integer) As String
        If cells Is Nothing Then
            Return ""
        End If

        If hasHeader Then
            If header IsNot Nothing AndAlso names IsNot Nothing Then
                For Each name As String In names
                    If header.ContainsKey(name) Then
                        Dim index = header(name)
                        If index >= 0 AndAlso index < cells.Count Then
                            Return cells(index).Trim()
                        End If
                    End If
                Next
            End If

            Return ""
        End If

        If fallbackIndex >= 0 AndAlso fallbackIndex < cells.Count Then
            Return cells(fallbackIndex).Trim()
        End If

        Return ""
    End Function

    ''' <summary>
    ''' One recognised cell is enough. "Price" and "Currency" are not in the list, so a first line
    ''' of "Price,Currency" is read as data.
    ''' </summary>
    Private Shared Function LooksLikeHeader(cells As List(Of String)) As Boolean
        If cells Is Nothing Then
            Return False
        End If

        Return cells.Any(Function(cell) String.Equals(cell.Trim(), "Barcode", StringComparison.OrdinalIgnoreCase) OrElse
                                       String.Equals(cell.Trim(), "ItemCode", StringComparison.OrdinalIgnoreCase) OrElse
                                       String.Equals(cell.Trim(), "Item Code", StringComparison.OrdinalIgnoreCase) OrElse
                                       String.Equals(cell.Trim(), "ProductName", StringComparison.OrdinalIgnoreCase) OrElse
                                       String.Equals(cell.Trim(), "Product Name", StringComparison.OrdinalIgnoreCase) OrElse
                                       String.Equals(cell.Trim(), "ProductNameAr", StringComparison.OrdinalIgnoreCase) OrElse
                                       String.Equals(cell.Trim(), "Arabic Name", StringComparison.OrdinalIgnoreCase) OrElse
                                       String.Equals(cell.Trim(), "Quantity", StringComparison.OrdinalIgnoreCase) OrElse
                                       String.Equals(cell.Trim(), "Qty", StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Maps trimmed header names to column indexes. Blank names are skipped, and for duplicates the
    ''' first wins; because the comparer ignores case, "Qty,,qty" maps only "Qty" to 0.
    ''' </summary>
    Private Shared Function BuildHeaderMap(cells As List(Of String)) As Dictionary(Of String, Integer)
        Dim result As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        If cells Is Nothing Then
            Return result
        End If

        For i = 0 To cells.Count - 1
            Dim name = cells(i).Trim()
            If Not String.IsNullOrWhiteSpace(name) AndAlso Not result.ContainsKey(name) Then
                result.Add(name, i)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Splits one line on commas outside quotes. A doubled quote inside quotes is a literal quote,
    ''' and any other quote toggles quoting, even mid-field. For example, a,"b,""c""", gives a, b,"c
    ''' and "". The result always has at least one element, [""] for an empty line.
    ''' </summary>
    Private Shared Function SplitCsvLine(line As String) As List(Of String)
        Dim result As New List(Of String)()
        Dim current As New StringBuilder()
        Dim inQuotes = False

        For i = 0 To If(line, "").Length - 1
            Dim ch = line(i)

            If ch = """"c Then
                If inQuotes AndAlso i + 1 < line.Length AndAlso line(i + 1) = """"c Then
                    current.Append(""""c)
                    ' Changing the loop variable skips the second quote of the pair.
                    i += 1
                Else
                    inQuotes = Not inQuotes
                End If
            ElseIf ch = ","c AndAlso Not inQuotes Then
                result.Add(current.ToString())
                current.Length = 0
            Else
                current.Append(ch)
            End If
        Next

        result.Add(current.ToString())
        Return result
    End Function

    ''' <summary>
    ''' Writes every real row, whatever the selection. The header uses names that LooksLikeHeader
    ''' and the CsvValue aliases recognise, so LoadCsv reads the file back by name. Quantity is
    ''' written as the clamped value.
    ''' </summary>
    Private Sub SaveCsv()
        Using dialog As New SaveFileDialog()
            dialog.Filter = "CSV files (*.csv)|*.csv|All files (*.*)|*.*"
            dialog.FileName = "batch_print_rows.csv"
            If dialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If

            Dim sb As New StringBuilder()
            sb.AppendLine("Barcode,ItemCode,ProductName,ProductNameAr,Price,Currency,Quantity")

            For Each row In GetTargetRows(False)
                sb.AppendLine(String.Join(",", New String() {
                    CsvEscape(GetCellText(row, colBarcode.Name)),
                    CsvEscape(GetCellText(row, colItemCode.Name)),
                    CsvEscape(GetCellText(row, colProductName.Name)),
                    CsvEscape(GetCellText(row, colProductNameAr.Name)),
                    CsvEscape(GetCellText(row, colPrice.Name)),
                    CsvEscape(GetCellText(row, colCurrency.Name)),
                    CsvEscape(GetQuantity(row).ToString(CultureInfo.InvariantCulture))
                }))
            Next

            Try
                File.WriteAllText(dialog.FileName, sb.ToString(), Encoding.UTF8)
            Catch ex As Exception
                _lblStatus.Text = "Save error: " & ex.Message
                MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End Try
        End Using

        _lblStatus.Text = "CSV saved."
    End Sub

    ''' <summary>
    ''' Quotes a field only when needed: Box, large becomes "Box, large", and 5" tile becomes "5""
    ''' tile".
    ''' </summary>
    Private Shared Function CsvEscape(value As String) As String
        Dim result = If(value, "")
        Dim quote = """"
        If result.Contains(",") OrElse result.Contains(quote) OrElse result.Contains(vbCr) OrElse result.Contains(vbLf) Then
            result = quote & result.Replace(quote, quote & quote) & quote
        End If
        Return result
    End Function

    Private Sub btnAddSample_Click(sender As Object, e As EventArgs) Handles _btnAddSample.Click
        ' Adds one more sample row each click, whether or not rows exist.
        AddRow("123456789012", "ITEM001", "Sample Product", "", "1.500", "BD", 1)
    End Sub

    Private Sub btnLoadCsv_Click(sender As Object, e As EventArgs) Handles _btnLoadCsv.Click
        LoadCsv()
    End Sub

    Private Sub btnSaveCsv_Click(sender As Object, e As EventArgs) Handles _btnSaveCsv.Click
        SaveCsv()
    End Sub

    Private Sub btnValidate_Click(sender As Object, e As EventArgs) Handles _btnValidate.Click
        ValidateRows(False)
    End Sub

    Private Sub btnPreview_Click(sender As Object, e As EventArgs) Handles _btnPreview.Click
        RefreshSelectedPreview()
    End Sub

    Private Sub btnPrintSelected_Click(sender As Object, e As EventArgs) Handles _btnPrintSelected.Click
        PrintRows(True)
    End Sub

    Private Sub btnPrintAll_Click(sender As Object, e As EventArgs) Handles _btnPrintAll.Click
        PrintRows(False)
    End Sub

    Private Sub btnSavePreview_Click(sender As Object, e As EventArgs) Handles _btnSavePreview.Click
        SaveSelectedPreview()
    End Sub

    Private Sub btnSaveCommands_Click(sender As Object, e As EventArgs) Handles _btnSaveCommands.Click
        SaveCommandFiles()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles _btnClose.Click
        Me.Close()
    End Sub

    Private Sub gridRows_SelectionChanged(sender As Object, e As EventArgs) Handles _gridRows.SelectionChanged
        ' During a CSV load, this suppresses one preview render per row change.
        If _loadingRows Then
            Return
        End If

        RefreshSelectedPreview()
    End Sub

    ''' <summary>
    ''' The preview depends on printer and mode, so changing either re-renders it.
    ''' </summary>
    Private Sub ProductionPreviewSelectionChanged(sender As Object, e As EventArgs) Handles _cboPrinter.SelectedIndexChanged, _cboMode.SelectedIndexChanged
        If _loadingRows Then
            Return
        End If

        RefreshSelectedPreview()
    End Sub

    Private Sub gridRows_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles _gridRows.CellValueChanged
        ' A negative RowIndex means the column header.
        ' The Status column is written by the form itself, so its own changes are not user edits.
        If _loadingRows OrElse e.RowIndex < 0 OrElse e.ColumnIndex = colStatus.Index Then
            Return
        End If

        Dim row = _gridRows.Rows(e.RowIndex)
        If row Is Nothing OrElse row.IsNewRow Then
            Return
        End If

        ' Any user edit resets the row to "Changed" with a white background, so an earlier OK or
        ' Error is not left showing. The preview is refreshed only when the edited row is selected
        ' or current.
        SetRowStatus(row, "Changed", Color.White)
        If row.Selected OrElse ReferenceEquals(row, _gridRows.CurrentRow) Then
            RefreshSelectedPreview()
        End If
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' Disposes the last preview image the form owns.
        ReplacePreviewImage(Nothing)
        MyBase.OnFormClosed(e)
    End Sub
End Class

End Namespace
