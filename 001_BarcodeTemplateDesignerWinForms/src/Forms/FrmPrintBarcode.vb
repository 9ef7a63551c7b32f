' Fills a label template with sample values typed by the user and shows the result, then prints
' it, saves the preview image, exports a printer command file or opens batch printing. Every edit
' to a sample field and every change of printer or mode re-renders the preview through
' RefreshPreview. When no printer is selected the plain renderer is used; otherwise the production
' monochrome raster for that printer and mode is used. BuildData reads the text boxes on each
' call, so preview, print and export always use the current values.
Imports System.Drawing.Printing
Imports System.IO
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Printing
Imports BarcodeTemplate.Core.Rendering

Namespace Forms
Public Class FrmPrintBarcode

    ''' <summary>
    ''' Set once in the constructor and may be Nothing when the parameterless constructor is used;
    ''' preview and image saving then do nothing, and command export reports an error.
    ''' </summary>
    Private ReadOnly _template As LabelTemplate
    ''' <summary>
    ''' One renderer instance is shared by the plain preview, the production raster service and the
    ''' command exporter.
    ''' </summary>
    Private ReadOnly _renderer As ILabelRenderer = New BitmapLabelRenderer()

    Public Sub New()
        Me.New(Nothing)
    End Sub

    ''' <summary>
    ''' _template is assigned before InitializeRuntimeControls because the text assignments there
    ''' raise the TextChanged handlers, which call RefreshPreview and need the template.
    ''' </summary>
    Public Sub New(template As LabelTemplate)
        InitializeComponent()
        _template = template
        InitializeRuntimeControls()
        ' Final render after all defaults are set, so the preview matches every field even if no
        ' change event fired.
        RefreshPreview()
    End Sub

    Private Sub InitializeRuntimeControls()
        ' Each assignment fires SampleValueChanged, so the preview is redrawn several times during
        ' setup. The price "1.500" is read by BuildData's parse rules.
        _txtBarcode.Text = "123456789012"
        _txtProductName.Text = "Sample Product"
        _txtPrice.Text = "1.500"
        _txtCurrency.Text = "BD"
        ' Minimum and Maximum are set before Value so that 1 lies inside the allowed 1 to 999
        ' range when it is assigned.
        _numQty.Minimum = 1D
        _numQty.Maximum = 999D
        _numQty.Value = 1D

        _cboMode.DropDownStyle = ComboBoxStyle.DropDownList
        ' The items are boxed PrinterMode values, which is what SelectedPrinterMode's type test
        ' and PrintLabel's DirectCast depend on.
        _cboMode.DataSource = System.Enum.GetValues(GetType(PrinterMode))
        LoadPrinters()
        UpdateTemplateInfo()
    End Sub

    Private Sub LoadPrinters()
        _cboPrinter.Items.Clear()
        ' Selecting the first printer switches the preview to the production raster. With no
        ' printers installed the list stays empty and the plain renderer is used.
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

        ' "0.##" drops trailing zeros: a 50.00 x 25.50 mm page shows as "50 x 25.5 mm".
        _lblTemplateInfo.Text = String.Format(
            System.Globalization.CultureInfo.CurrentCulture,
            "Template: {0}  |  {1:0.##} x {2:0.##} mm  |  {3} dpi",
            If(String.IsNullOrWhiteSpace(_template.TemplateCode), "Untitled", _template.TemplateCode),
            _template.Page.WidthMm,
            _template.Page.HeightMm,
            _template.Page.Dpi)
    End Sub

    Private Function BuildData() As LabelData
        Dim parsedPrice As Decimal = 0D
        ' A failed parse leaves the price at 0 and no error is shown. Group separators are not
        ' accepted, and text the current culture cannot read is read in the invariant culture, so
        ' "1.500" is 1.5 even where '.' groups thousands.
        If Not Decimal.TryParse(_txtPrice.Text, Globalization.NumberStyles.Any And Not Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.CurrentCulture, parsedPrice) Then
            Decimal.TryParse(_txtPrice.Text, Globalization.NumberStyles.Any And Not Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.InvariantCulture, parsedPrice)
        End If

        ' Barcode, product name and currency are passed exactly as typed, without trimming.
        Return New LabelData() With {
            .Barcode = _txtBarcode.Text,
            .ProductName = _txtProductName.Text,
            .Price = parsedPrice,
            .Currency = _txtCurrency.Text
        }
    End Function

    ''' <summary>
    ''' Does nothing without a template. A render failure is shown only in the status label, and the
    ''' previous preview image stays visible.
    ''' </summary>
    Private Sub RefreshPreview()
        If _template Is Nothing Then
            Return
        End If

        Try
            Using bitmap = RenderSelectedPreview()
                Dim old = _preview.Image
                ' The rendered bitmap is disposed when the Using block ends, so the picture box
                ' gets its own copy. The old image is disposed only after it has been replaced, so
                ' the box never holds a disposed image.
                _preview.Image = New Bitmap(bitmap)
                If old IsNot Nothing Then
                    old.Dispose()
                End If
            End Using
            Dim printerName As String = SelectedPrinterName()
            _lblStatus.Text = If(String.IsNullOrWhiteSpace(printerName), "Design preview ready.",
                                 "Production preview ready for " & printerName & " (" & SelectedPrinterMode().ToString() & ").")
        Catch ex As Exception
            _lblStatus.Text = "Preview error: " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Uses the plain renderer when no printer or no mode is selected; otherwise it builds a new
    ''' ProductionPrintRasterService for this call. The caller owns the returned bitmap.
    ''' </summary>
    Private Function RenderSelectedPreview() As Bitmap
        Dim printerName As String = SelectedPrinterName()
        If String.IsNullOrWhiteSpace(printerName) OrElse _cboMode.SelectedItem Is Nothing Then
            Return _renderer.Render(_template, BuildData())
        End If

        Return New ProductionPrintRasterService(_renderer).RenderMonochromeBitmap(_template, BuildData(), printerName, SelectedPrinterMode())
    End Function

    ''' <summary>
    ''' Returns an empty string rather than Nothing, so callers can test for no printer with
    ''' IsNullOrWhiteSpace.
    ''' </summary>
    Private Function SelectedPrinterName() As String
        If _cboPrinter.SelectedItem Is Nothing Then
            Return ""
        End If

        Return Convert.ToString(_cboPrinter.SelectedItem, Globalization.CultureInfo.CurrentCulture)
    End Function

    Private Function SelectedPrinterMode() As PrinterMode
        If TypeOf _cboMode.SelectedItem Is PrinterMode Then
            Return DirectCast(_cboMode.SelectedItem, PrinterMode)
        End If

        ' Falls back to Image when nothing, or a non-PrinterMode item, is selected.
        Return PrinterMode.Image
    End Function

    Private Sub ProductionPreviewSelectionChanged(sender As Object, e As EventArgs) Handles _cboPrinter.SelectedIndexChanged, _cboMode.SelectedIndexChanged
        RefreshPreview()
    End Sub

    ''' <summary>
    ''' Requires both a printer and a mode. Success and failure are both reported in the status
    ''' label and in a message box.
    ''' </summary>
    Private Sub PrintLabel()
        Try
            If _cboPrinter.SelectedItem Is Nothing Then
                Throw New InvalidOperationException("Select a printer first.")
            End If

            If _cboMode.SelectedItem Is Nothing Then
                Throw New InvalidOperationException("Select a printer mode first.")
            End If

            Dim mode As PrinterMode = DirectCast(_cboMode.SelectedItem, PrinterMode)
            Dim printerName As String = Convert.ToString(_cboPrinter.SelectedItem, Globalization.CultureInfo.CurrentCulture)
            ' The factory chooses the printer implementation from the mode. The quantity from the
            ' numeric box goes to that printer.
            Dim printer = LabelPrinterFactory.Create(mode)
            printer.Print(printerName, _template, BuildData(), Convert.ToInt32(_numQty.Value))
            _lblStatus.Text = "Print job sent."
            MessageBox.Show(Me, "Print job sent.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            _lblStatus.Text = "Print error: " & ex.Message
            MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the same image the preview shows, which is the production raster when a printer is
    ''' selected.
    ''' </summary>
    Private Sub SavePreviewImage()
        If _template Is Nothing Then
            Return
        End If

        Using dlg As New SaveFileDialog()
            dlg.Filter = "PNG image (*.png)|*.png|Bitmap image (*.bmp)|*.bmp|All files (*.*)|*.*"
            dlg.FileName = If(String.IsNullOrWhiteSpace(_template.TemplateCode), "label-preview", _template.TemplateCode) & ".png"

            If dlg.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If

            Try
                Using bitmap = RenderSelectedPreview()
                    ' Only a .bmp extension, in any letter case, gives BMP. Every other extension,
                    ' such as "label.jpg", is written as PNG data.
                    Dim imageFormat = If(IO.Path.GetExtension(dlg.FileName).ToLowerInvariant() = ".bmp", Imaging.ImageFormat.Bmp, Imaging.ImageFormat.Png)
                    bitmap.Save(dlg.FileName, imageFormat)
                End Using

                _lblStatus.Text = "Production print preview saved."
            Catch ex As Exception
                _lblStatus.Text = "Save error: " & ex.Message
                MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    Private Sub SavePrinterCommand()
        Try
            If _template Is Nothing Then
                Throw New InvalidOperationException("No template loaded.")
            End If

            ' With no mode selected, the export falls back to Image. The printer name may be
            ' empty.
            Dim mode = If(_cboMode.SelectedItem Is Nothing, PrinterMode.Image, CType(_cboMode.SelectedItem, PrinterMode))
            Dim printerName As String = If(_cboPrinter.SelectedItem Is Nothing, "", Convert.ToString(_cboPrinter.SelectedItem, Globalization.CultureInfo.CurrentCulture))

            Using dlg As New SaveFileDialog()
                ' The filter and default extension follow the mode. Any mode other than Image and
                ' Zpl is treated as EPL.
                If mode = PrinterMode.Image Then
                    dlg.Filter = "PNG image (*.png)|*.png|All files (*.*)|*.*"
                    dlg.FileName = BaseExportFileName() & ".png"
                ElseIf mode = PrinterMode.Zpl Then
                    dlg.Filter = "ZPL command (*.zpl)|*.zpl|Text files (*.txt)|*.txt|All files (*.*)|*.*"
                    dlg.FileName = BaseExportFileName() & ".zpl"
                Else
                    dlg.Filter = "EPL command (*.epl)|*.epl|All files (*.*)|*.*"
                    dlg.FileName = BaseExportFileName() & ".epl"
                End If

                If dlg.ShowDialog(Me) <> DialogResult.OK Then
                    Return
                End If

                If mode = PrinterMode.Image Then
                    ' Image mode writes a production preview PNG, and the quantity is not used.
                    PrinterCommandExporter.RenderProductionPreviewPng(_template, BuildData(), dlg.FileName, printerName, mode, _renderer)
                Else
                    ' The exporter returns either text or bytes. Text is written as ASCII, so any
                    ' character outside ASCII becomes '?'.
                    Dim exportData = PrinterCommandExporter.Export(mode, _template, BuildData(), Convert.ToInt32(_numQty.Value), printerName, _renderer)
                    If exportData.IsText Then
                        File.WriteAllText(dlg.FileName, exportData.TextCommand, System.Text.Encoding.ASCII)
                    Else
                        File.WriteAllBytes(dlg.FileName, exportData.BytesCommand)
                    End If
                End If
            End Using

            _lblStatus.Text = "Printer command / preview saved."
        Catch ex As Exception
            _lblStatus.Text = "Export error: " & ex.Message
            MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Example: an empty template code and the barcode "  12 34 " give "label_12_34".
    ''' </summary>
    Private Function BaseExportFileName() As String
        Dim templateCodeText As String = If(_template IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(_template.TemplateCode), _template.TemplateCode, "label")
        Dim barcodeText As String = If(String.IsNullOrWhiteSpace(_txtBarcode.Text), "preview", _txtBarcode.Text.Trim())
        Return SafeFilePart(templateCodeText) & "_" & SafeFilePart(barcodeText)
    End Function

    ''' <summary>
    ''' Whitespace-only input becomes "item". Invalid file name characters and spaces become
    ''' underscores, and the result is cut to 60 characters, so "A/B C" gives "A_B_C".
    ''' </summary>
    Private Shared Function SafeFilePart(value As String) As String
        Dim cleaned As String = If(String.IsNullOrWhiteSpace(value), "item", value.Trim())
        For Each c As Char In IO.Path.GetInvalidFileNameChars()
            cleaned = cleaned.Replace(c, "_"c)
        Next
        cleaned = cleaned.Replace(" "c, "_"c)
        If cleaned.Length > 60 Then
            cleaned = cleaned.Substring(0, 60)
        End If
        Return cleaned
    End Function

    ''' <summary>
    ''' Opens batch printing as a modal dialog on the same template and disposes it once the dialog
    ''' closes.
    ''' </summary>
    Private Sub ShowBatchPrint()
        Using dlg As New FrmBatchPrint(_template)
            dlg.ShowDialog(Me)
        End Using
    End Sub

    Private Sub btnPreview_Click(sender As Object, e As EventArgs) Handles _btnPreview.Click
        RefreshPreview()
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles _btnPrint.Click
        PrintLabel()
    End Sub

    Private Sub btnSavePreview_Click(sender As Object, e As EventArgs) Handles _btnSavePreview.Click
        SavePreviewImage()
    End Sub

    Private Sub btnSaveCommand_Click(sender As Object, e As EventArgs) Handles _btnSaveCommand.Click
        SavePrinterCommand()
    End Sub

    Private Sub btnBatchPrint_Click(sender As Object, e As EventArgs) Handles _btnBatchPrint.Click
        ShowBatchPrint()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles _btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The quantity box is not in this list because it does not change the rendered label.
    ''' </summary>
    Private Sub SampleValueChanged(sender As Object, e As EventArgs) Handles _txtBarcode.TextChanged, _txtProductName.TextChanged, _txtPrice.TextChanged, _txtCurrency.TextChanged
        RefreshPreview()
    End Sub

    ''' <summary>
    ''' The preview image was created by RefreshPreview, so the form disposes it here when it
    ''' closes.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        If _preview IsNot Nothing AndAlso _preview.Image IsNot Nothing Then
            _preview.Image.Dispose()
            _preview.Image = Nothing
        End If
        MyBase.OnFormClosed(e)
    End Sub
End Class
End Namespace
