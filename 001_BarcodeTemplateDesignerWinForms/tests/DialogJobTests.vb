Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Samples
Imports BarcodeTemplate.Designer.WinForms.Forms

''' <summary>
''' The QA, print and export dialogs the main window opens, and FrmDesignerTools as a
''' caller would open it. Printing itself needs a printer queue; these tests take the paths that
''' do not, with no printer chosen.
''' </summary>
Public Class DialogJobTests

    ''' <summary>
    ''' Home is assigned at the start of each Sta run, so this only yields a path inside the current
    ''' test's temporary home when it is called from within the Sta body; the folder is created
    ''' first because nothing else has made it yet.
    ''' </summary>
    Private Shared Function Temp(name As String) As String
        Directory.CreateDirectory(Home)
        Return Path.Combine(Home, name)
    End Function

    ''' <summary>
    ''' A new Rectangle is added, then the preflight dialog is opened; the queued handlers must
    ''' match the order in which modal windows appear: the preflight form, the yes/no confirmation
    ''' for auto-fix, the "Applied" notice, the save-file dialog, and the export confirmation.
    ''' </summary>
    <Fact>
    Public Sub PreflightAutoFixChangesTheTemplateAndExportsCsv()
        Sta(Sub()
                Dim d = Designer()
                Click(d.btnAddRect)
                Dim csv = Temp("preflight.csv")
                ' Each button click inside this handler opens its own modal box, which the timer
                ' answers with the next queued handler while PerformClick is still blocked. That
                ' is why all four follow-up handlers are queued together here.
                OnModal(Dialog(Of FrmPreflightReport)(Sub(f)
                                                          Assert.Contains("in 7 sample(s)", f._lblSummary.Text)
                                                          f._btnAutoFix.PerformClick()
                                                          f._btnExport.PerformClick()
                                                          f._btnClose.PerformClick()
                                                      End Sub),
                        Box("Apply safe automatic fixes", DialogResult.Yes), Box("Applied ", DialogResult.OK),
                        PickFile(csv), Box("exported successfully", DialogResult.OK))
                ' The click returns only after the preflight dialog closes, so the checks below
                ' see the template as the dialog left it.
                Click(d._btnPreflight)
                ' The auto-fix is expected to lock the new element, and a single undo is expected
                ' to unlock it. This shows the fix went into the designer's undo history rather
                ' than around it.
                Assert.True(Named(d, "Rectangle").Locked)
                Click(d._btnUndo)
                Assert.False(Named(d, "Rectangle").Locked)
                ' 0xEF is the first byte of the UTF-8 byte order mark (EF BB BF), so the exported
                ' CSV is expected to start with a BOM.
                Assert.Equal(&HEF, File.ReadAllBytes(csv)(0))
            End Sub)
    End Sub

    ''' <summary>
    ''' The scanned text is set to the expected text plus a trailing CRLF and must still be judged
    ''' Pass, so the comparison has to ignore the line break. A second, different scan on row 1 must
    ''' be judged Fail.
    ''' </summary>
    <Fact>
    Public Sub ScannerQaRecordsPassFailAndAppendsTheHistory()
        Sta(Sub()
                Dim d = Designer()
                OnModal(Dialog(Of FrmScannerQa)(Sub(f)
                                                    f._txtScanned.Text = f._txtExpected.Text & vbCrLf
                                                    Assert.Equal("Pass", f._cboResult.Text)
                                                    f._btnRecord.PerformClick()
                                                    ' Row 1 is both selected and made current so that
                                                    ' the second recording lands on that row and leaves
                                                    ' row 0's Pass result in place. Column 4 of the grid
                                                    ' holds the result.
                                                    f._gridResults.Rows(1).Selected = True
                                                    f._gridResults.CurrentCell = f._gridResults.Rows(1).Cells(0)
                                                    f._txtScanned.Text = "12345678901"
                                                    f._btnRecord.PerformClick()
                                                    Assert.Equal({"Pass", "Fail"}, {f._gridResults.Rows(0).Cells(4).Value, f._gridResults.Rows(1).Cells(4).Value})
                                                    f._btnClose.PerformClick()
                                                End Sub))
                Click(d._btnScannerQa)
                ' Two recordings are expected to leave a three-line history file. The file is
                ' found under Home/roaming because Sta points XDG_CONFIG_HOME there.
                Assert.Equal(3, File.ReadAllLines(Path.Combine(Home, "roaming", "BarcodeTemplateSuite", "scanner-qa-history.csv")).Length)
            End Sub)
    End Sub

    ''' <summary>
    ''' Setting SelectedIndex to -1 leaves no printer chosen. Print is then expected to show a
    ''' message box and also to write the same text into the status label with a "Print error: "
    ''' prefix.
    ''' </summary>
    <Fact>
    Public Sub PrintWithoutAPrinterIsRefused()
        Sta(Sub()
                Dim d = Designer()
                OnModal(Dialog(Of FrmPrintBarcode)(Sub(f)
                                                       f._cboPrinter.SelectedIndex = -1
                                                       f._btnPrint.PerformClick()
                                                       Assert.Equal("Print error: Select a printer first.", f._lblStatus.Text)
                                                       f._btnClose.PerformClick()
                                                   End Sub),
                        Box("Select a printer first.", DialogResult.OK))
                Click(d.btnPrintForm)
            End Sub)
    End Sub

    ''' <summary>
    ''' The thread runs under de-DE, where the decimal separator is a comma, yet the ZPL must still
    ''' contain "1.500". So price text in the command has to be formatted independently of the
    ''' current culture.
    ''' </summary>
    <Fact>
    Public Sub PreviewPngAndZplCommandAreSaved()
        Sta(Sub()
                ' The culture is set on the STA thread itself because the forms, and any
                ' formatting they do, run on that thread.
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
                Dim d = Designer()
                Dim png = Temp("label.png")
                Dim zpl = Temp("label.zpl")
                OnModal(Dialog(Of FrmPrintBarcode)(Sub(f)
                                                       f._cboPrinter.SelectedIndex = -1
                                                       f._txtProductName.Text = "Tea"
                                                       f._btnSavePreview.PerformClick()
                                                       ' The mode is switched to ZPL before the command is
                                                       ' saved. The second queued file handler receives the
                                                       ' .zpl path, and the first handler already took the
                                                       ' PNG path.
                                                       f._cboMode.SelectedItem = PrinterMode.Zpl
                                                       f._btnSaveCommand.PerformClick()
                                                       f._btnClose.PerformClick()
                                                   End Sub),
                        PickFile(png), PickFile(zpl))
                Click(d.btnPrintForm)
                Using bitmap = Image.FromFile(png)
                    ' The saved preview is expected to be 400 by 240 pixels.
                    Assert.Equal(New Size(400, 240), bitmap.Size)
                End Using
                Dim command = File.ReadAllText(zpl)
                ' ^XA opens a ZPL label format, and each ^FD…^FS pair wraps one field's data. The
                ' product name and the currency-plus-price text must each appear as a field.
                Assert.StartsWith("^XA", command)
                Assert.Contains("^FDTea^FS", command)
                Assert.Contains("^FDBD 1.500^FS", command)
            End Sub)
    End Sub

    ''' <summary>
    ''' The CSV has a header and three LF-separated rows: one valid row, one with an empty barcode,
    ''' and one whose price is "abc". Column 7 of the grid holds each row's validation status.
    ''' </summary>
    <Fact>
    Public Sub BatchCsvLoadValidatesRowsAndPrintNeedsAPrinter()
        Sta(Sub()
                Dim d = Designer()
                Dim csv = Temp("rows.csv")
                File.WriteAllText(csv, "Barcode,Item Code,Product Name,Price,Qty" & vbLf & "6291041500213,A,Tea,0.450,2" & vbLf & ",B,Blank,1,1" & vbLf & "123,C,Bad,abc,1")
                OnModal(Dialog(Of FrmBatchPrint)(Sub(f)
                                                     f._btnLoadCsv.PerformClick()
                                                     ' The grid's trailing new-row placeholder is
                                                     ' skipped, so the statuses line up one-to-one with
                                                     ' the three data rows.
                                                     Dim statuses = f._gridRows.Rows.Cast(Of DataGridViewRow)().Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(7).Value)).ToArray()
                                                     Assert.Equal("OK", statuses(0))
                                                     Assert.StartsWith("Error: barcode is empty", statuses(1))
                                                     Assert.StartsWith("Error: price is invalid", statuses(2))
                                                     ' With no printer selected, Print All is expected to
                                                     ' stop with a message box. That box is the second
                                                     ' handler queued after the file picker.
                                                     f._cboPrinter.SelectedIndex = -1
                                                     f._btnPrintAll.PerformClick()
                                                     f._btnClose.PerformClick()
                                                 End Sub),
                        PickFile(csv), Box("Select a printer first.", DialogResult.OK))
                Click(d._btnBatchPrint)
            End Sub)
    End Sub

    ''' <summary>
    ''' The form is opened directly and shown without blocking, so no modal handlers are needed.
    ''' Editing a price cell is expected to flip that row's status to Changed until Validate runs
    ''' again.
    ''' </summary>
    <Fact>
    Public Sub EditedRowShowsChangedUntilValidatedAgain()
        Sta(Sub()
                Using f As New FrmBatchPrint(SampleTemplateFactory.CreateRetail50x30())
                    f.Show()
                    f._gridRows.Rows(0).Cells(4).Value = "2.000"
                    Assert.Equal("Changed", f._gridRows.Rows(0).Cells(7).Value)
                    f._btnValidate.PerformClick()
                    Assert.Equal("OK", f._gridRows.Rows(0).Cells(7).Value)
                    ' The sample template is expected to fill three rows, and all of them pass
                    ' after the edit.
                    Assert.Equal("Validated 3 row(s). OK: 3, Error: 0.", f._lblStatus.Text)
                End Using
            End Sub)
    End Sub

    ''' <summary>
    ''' Blanking the barcode of the second row leaves two valid rows, and each gets one file. The
    ''' file name joins the template code, a three-digit row number and the barcode, so the skipped
    ''' row shows up as the gap between 001 and 003.
    ''' </summary>
    <Fact>
    Public Sub ExportCommandsWritesOneFilePerValidRow()
        Sta(Sub()
                Dim folder = Temp("commands")
                Directory.CreateDirectory(folder)
                ' Under de-DE the exported command must still write the price as "1.500", which is
                ' the same culture check as the preview test.
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
                Using f As New FrmBatchPrint(SampleTemplateFactory.CreateRetail50x30())
                    f.Show()
                    f._gridRows.Rows(1).Cells(0).Value = ""
                    f._cboMode.SelectedItem = PrinterMode.Zpl
                    f._gridRows.ClearSelection()
                    ' The folder handler is queued before the click. It answers the folder dialog
                    ' by setting SelectedPath on the FolderBrowserDialog found among the modal
                    ' form's fields.
                    OnModal(PickFolder(folder))
                    f._btnSaveCommands.PerformClick()
                    Assert.Equal({"RETAIL_50X30_001_123456789012.zpl", "RETAIL_50X30_003_123456789012.zpl"}, Directory.GetFiles(folder).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n).ToArray())
                    Assert.Contains("^FDBD 1.500^FS", File.ReadAllText(Path.Combine(folder, "RETAIL_50X30_001_123456789012.zpl")))
                End Using
            End Sub)
    End Sub

    ''' <summary>
    ''' The x-offset goes through save, reset to zero, and load back to 1.5, and each save and load
    ''' shows a confirmation box. A test print with no printer selected then raises the third queued
    ''' box.
    ''' </summary>
    <Fact>
    Public Sub CalibrationProfileIsSavedResetAndLoadedBack()
        Sta(Sub()
                Dim d = Designer()
                OnModal(Dialog(Of FrmPrinterCalibration)(Sub(f)
                                                             f._nudXOffset.Value = 1.5D
                                                             f._btnSaveProfile.PerformClick()
                                                             f._btnReset.PerformClick()
                                                             Assert.Equal(0D, f._nudXOffset.Value)
                                                             f._btnLoadProfile.PerformClick()
                                                             Assert.Equal(1.5D, f._nudXOffset.Value)
                                                             f._cmbPrinter.SelectedIndex = -1
                                                             f._btnTestPrint.PerformClick()
                                                             f._btnClose.PerformClick()
                                                         End Sub),
                        Box("Calibration profile saved.", DialogResult.OK), Box("Calibration profile loaded", DialogResult.OK),
                        Box("Select an installed printer", DialogResult.OK))
                Click(d._btnCalibration)
            End Sub)
    End Sub

    ''' <summary>
    ''' Inspect with no printer selected is expected to report that in the diagnostics text instead
    ''' of failing. Printing the diagnostics is then refused with a message box.
    ''' </summary>
    <Fact>
    Public Sub DiagnosticsDescribeTheTemplateAndNeedAPrinterToPrint()
        Sta(Sub()
                Dim d = Designer()
                OnModal(Dialog(Of FrmPrinterDiagnostics)(Sub(f)
                                                             f._cmbPrinter.SelectedIndex = -1
                                                             f._btnInspect.PerformClick()
                                                             Assert.Contains("No installed printer is selected.", f._txtDiagnostics.Text)
                                                             f._btnPrintDiagnostic.PerformClick()
                                                             f._btnClose.PerformClick()
                                                         End Sub),
                        Box("Select an installed printer before printing diagnostics.", DialogResult.OK))
                Click(d._btnPrinterDiagnostics)
            End Sub)
    End Sub

    ''' <summary>
    ''' FrmDesignerTools is built the way a caller would build it, with a template, its first
    ''' barcode element, sample data and "preflight" as the final argument. Its preflight report is
    ''' expected to count the sample template's three elements.
    ''' </summary>
    <Fact>
    Public Sub DesignerToolsTabsWorkWhenACallerOpensThem()
        Sta(Sub()
                Dim template = SampleTemplateFactory.CreateRetail50x30()
                Dim barcode = template.Elements.OfType(Of BarcodeElement)().First()
                Dim tools As New FrmDesignerTools(template, barcode, New LabelData() With {.Barcode = "123456789012"}, "preflight")
                tools.Show()
                Assert.Contains("Elements: 3", tools.txtPreflightReport.Text)
                ' Both confirmations are queued up front because each of the two save clicks below
                ' raises exactly one box, in this order.
                OnModal(Box("Printer calibration settings saved.", DialogResult.OK), Box("Recovery snapshot saved.", DialogResult.OK))
                tools.toolsTabs.SelectedTab = tools.tabCalibration
                tools.btnSaveCalibration.PerformClick()
                ' Calibration settings are written under Home/roaming, which Sta points the
                ' per-user config folder to.
                Assert.True(File.Exists(Path.Combine(Home, "roaming", "BarcodeTemplateSuite", "printer-calibration.txt")))
                tools.toolsTabs.SelectedTab = tools.tabRecovery
                tools.btnSaveSnapshot.PerformClick()
                ' Index 0 is the snapshot just saved. Restoring it must give back the same
                ' template code.
                tools.lstRecovery.SelectedIndex = 0
                tools.btnRestoreSnapshot.PerformClick()
                Assert.Equal("RETAIL_50X30", tools.SelectedTemplate.TemplateCode)
            End Sub)
    End Sub
End Class
