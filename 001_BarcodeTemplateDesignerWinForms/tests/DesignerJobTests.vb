Imports BarcodeGenerator
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Serialization
Imports BarcodeTemplate.Designer.WinForms.Forms

''' <summary>
''' The main window's jobs, through its toolbar, editors and
''' dialogs as Program.Main builds it.
''' </summary>
Public Class DesignerJobTests

    ''' <summary>
    ''' The sample starts with 3 elements. Adding text makes 4 and marks the title with "* ". Cancel
    ''' on the save question keeps that work. No discards it and reloads the clean sample, so the
    ''' count is 3 again, the title shows RETAIL_50X30 and Undo is off.
    ''' </summary>
    <Fact>
    Public Sub NewAsksAboutUnsavedChangesThenLoadsTheRetailSample()
        Sta(Sub()
                Dim d = Designer()
                Click(d.btnAddText)
                Assert.StartsWith("* ", d.Text)
                OnModal(Box("Save changes before continuing?", DialogResult.Cancel))
                Click(d.btnNew)
                Assert.Equal(4, Tpl(d).Elements.Count)
                OnModal(Box("Save changes before continuing?", DialogResult.No))
                Click(d.btnNew)
                Assert.Equal(3, Tpl(d).Elements.Count)
                Assert.Equal("Barcode Template Designer - RETAIL_50X30", d.Text)
                Assert.False(d._btnUndo.Enabled)
            End Sub)
    End Sub

    ''' <summary>
    ''' "Logo" and "logo" differ only in case, yet the second becomes "logo 2", so layer names are
    ''' compared without regard to case. A later file that does not parse brings up an error box,
    ''' and the previously opened SHELF template stays loaded.
    ''' </summary>
    <Fact>
    Public Sub OpenXmlLoadsTheTemplateAndRenamesDuplicateLayers()
        Sta(Sub()
                Dim template As New LabelTemplate() With {.TemplateCode = "SHELF"}
                template.Elements.Add(New TextElement() With {.Name = "Logo", .WidthMm = 5, .HeightMm = 5})
                template.Elements.Add(New TextElement() With {.Name = "logo", .WidthMm = 5, .HeightMm = 5})
                Dim file = Path.Combine(Home, "shelf.xml")
                Directory.CreateDirectory(Home)
                IO.File.WriteAllText(file, New XmlTemplateSerializer().Serialize(template))
                Dim d = Designer()
                OnModal(PickFile(file))
                Click(d.btnOpen)
                Assert.Equal("Barcode Template Designer - shelf.xml", d.Text)
                Assert.Equal({"Logo", "logo 2"}, Tpl(d).Elements.Select(Function(e) e.Name).ToArray())
                IO.File.WriteAllText(file, "<not a template")
                OnModal(PickFile(file), Box("", DialogResult.OK))
                Click(d.btnOpen)
                Assert.Equal("SHELF", Tpl(d).TemplateCode)
            End Sub)
    End Sub

    ''' <summary>
    ''' Adding a line gives 4 elements, which Save As writes to the file. A second Save clears the
    ''' dirty star, keeps one before-save backup of label.xml, and leaves two saved_ copies, one for
    ''' each save.
    ''' </summary>
    <Fact>
    Public Sub SaveAsWritesTheFileAndSaveAgainBacksUpTheOldOne()
        Sta(Sub()
                Dim d = Designer()
                Click(d.btnAddLine)
                Directory.CreateDirectory(Home)
                Dim file = Path.Combine(Home, "label.xml")
                OnModal(PickFile(file))
                Click(d.btnSaveAs)
                Assert.Equal("Barcode Template Designer - label.xml", d.Text)
                Assert.Equal(4, New XmlTemplateSerializer().Deserialize(IO.File.ReadAllText(file)).Elements.Count)
                Click(d.btnAddRect)
                Click(d.btnSave)
                Assert.DoesNotContain("*", d.Text)
                Assert.Single(Files("Backups", "label_*_before-save.xml"))
                Assert.Equal(2, Files("Backups", "saved_*.xml").Length)
            End Sub)
    End Sub

    ''' <summary>
    ''' Closing an untouched designer asks nothing and leaves exactly one snapshot, named from the
    ''' template code and marked unsaved.
    ''' </summary>
    <Fact>
    Public Sub ClosingWritesAnAutoRecoverySnapshot()
        Sta(Sub()
                Dim d = Designer()
                d.Close()
                Assert.Single(Files("AutoRecovery", "autosave_RETAIL_50X30_unsaved_*.xml"))
            End Sub)
    End Sub

    ''' <summary>
    ''' The snapshot is taken through the private SaveAutoRecoverySnapshot with True. The recovery
    ''' list shows the template code in its second column. Restoring loads OLD as dirty work, so the
    ''' title gets "* ".
    ''' </summary>
    <Fact>
    Public Sub RecoveryRestoresASnapshotAsUnsavedWork()
        Sta(Sub()
                Dim d = Designer()
                Tpl(d).TemplateCode = "OLD"
                Invoke(d, "SaveAutoRecoverySnapshot", True)
                OnModal(Dialog(Of FrmRecoveryManager)(Sub(f)
                                                          Dim list = DirectCast(f.Controls.Find("_lstSnapshots", True)(0), ListView)
                                                          Assert.Equal("OLD", list.Items(0).SubItems(1).Text)
                                                          list.Items(0).Selected = True
                                                          DirectCast(f.AcceptButton, Button).PerformClick()
                                                      End Sub),
                        Box("Recovered template loaded.", DialogResult.OK))
                Click(d._btnRecovery)
                Assert.Equal("* Barcode Template Designer - OLD", d.Text)
            End Sub)
    End Sub

    ''' <summary>
    ''' Unlike a plain close, cancelling the unsaved-changes question keeps the form visible and
    ''' writes no snapshot at all.
    ''' </summary>
    <Fact>
    Public Sub CancellingTheCloseQuestionKeepsTheWindow()
        Sta(Sub()
                Dim d = Designer()
                Click(d.btnAddText)
                OnModal(Box("Save changes before continuing?", DialogResult.Cancel))
                d.Close()
                Assert.True(d.Visible)
                Assert.Empty(Files("AutoRecovery", "*.xml"))
            End Sub)
    End Sub

    ''' <summary>
    ''' The width changes from 50 to 40 mm and the dpi to 300. The status line shows the new page,
    ''' and Product Name's right edge (X + width) is pulled in to the new 40 mm edge. One Undo puts
    ''' the page width back to 50.
    ''' </summary>
    <Fact>
    Public Sub TemplateSettingsResizeThePageAndClampElements()
        Sta(Sub()
                Dim d = Designer()
                OnModal(Dialog(Of FrmTemplateSettings)(Sub(f)
                                                           f._nudWidth.Value = 40
                                                           f._cmbDpi.SelectedItem = "300"
                                                           f._btnOK.PerformClick()
                                                       End Sub))
                Click(d._btnTemplateSettings)
                Assert.StartsWith("40 x 30 mm  |  300 dpi", d._lblStatus.Text)
                Assert.Equal(40D, Named(d, "Product Name").Xmm + Named(d, "Product Name").WidthMm)
                Click(d._btnUndo)
                Assert.Equal(50D, Tpl(d).Page.WidthMm)
            End Sub)
    End Sub

    ''' <summary>
    ''' Each tool adds an element with the given millimetre geometry and selects it on the canvas.
    ''' New elements are appended at index 3, after the three sample elements; Border alone goes to
    ''' index 0. Its 0.5 + 49 + 0.5 = 50 by 0.5 + 29 + 0.5 = 30 fills the page inside a
    ''' half-millimetre margin. Names that clash with the sample get " 2". One Undo leaves 3
    ''' elements.
    ''' </summary>
    <Theory>
    <InlineData("btnAddText", "Text", 2, 2, 30, 5)>
    <InlineData("_btnToolProductName", "Product Name 2", 2, 2, 46, 7)>
    <InlineData("_btnToolPrice", "Price 2", 2, 21, 46, 7)>
    <InlineData("btnAddBarcode", "Barcode 2", 5, 8, 40, 14)>
    <InlineData("_btnToolQr", "QR Code", 2, 8, 18, 18)>
    <InlineData("btnAddRect", "Rectangle", 1, 1, 20, 10)>
    <InlineData("_btnToolBorder", "Border", 0.5, 0.5, 49, 29)>
    <InlineData("btnAddLine", "Line", 2, 2, 25, 0)>
    Public Sub EachToolAddsItsElementSelectedAndUndoable(button As String, name As String, x As Decimal, y As Decimal, w As Decimal, h As Decimal)
        Sta(Sub()
                Dim d = Designer()
                Click(Member(d, button))
                Dim added = Named(d, name)
                Assert.Equal({x, y, w, h}, {added.Xmm, added.Ymm, added.WidthMm, added.HeightMm})
                Assert.Same(added, d._canvas.SelectedElement)
                Assert.Equal(If(name = "Border", 0, 3), Tpl(d).Elements.IndexOf(added))
                Click(d._btnUndo)
                Assert.Equal(3, Tpl(d).Elements.Count)
            End Sub)
    End Sub

    ''' <summary>
    ''' The image element takes the file name without extension as its name and embeds the file's
    ''' exact bytes as Base64.
    ''' </summary>
    <Fact>
    Public Sub ImageIsEmbeddedFromTheChosenFile()
        Sta(Sub()
                Directory.CreateDirectory(Home)
                Dim file = Path.Combine(Home, "logo.png")
                Using bitmap As New Bitmap(8, 8)
                    bitmap.Save(file)
                End Using
                Dim d = Designer()
                OnModal(PickFile(file))
                Click(d.btnAddImage)
                Dim image = DirectCast(Named(d, "logo"), ImageElement)
                Assert.Equal(Convert.ToBase64String(IO.File.ReadAllBytes(file)), image.ImageBase64)
            End Sub)
    End Sub

    ''' <summary>
    ''' With Price hidden, select-all takes the 2 visible elements. Distribute stays disabled for
    ''' two elements, while Align stays enabled.
    ''' </summary>
    <Fact>
    Public Sub CtrlASelectsVisibleElementsOnly()
        Sta(Sub()
                Dim d = Designer()
                Named(d, "Price").Visible = False
                d._canvas.SelectAllElements()
                Application.DoEvents()
                Assert.StartsWith("Selected: 2 elements  Bounds X=2 Y=1 W=46", d._lblSelection.Text)
                Assert.False(d._distributeMenu.Enabled)
                Assert.True(d._alignMenu.Enabled)
            End Sub)
    End Sub

    ''' <summary>
    ''' Right, Ctrl+Down and Shift+Left are sent straight to the canvas key handler. The barcode
    ''' ends at X 0, Y 7.6 and the form is dirty. After one Undo, X reads 4 again.
    ''' </summary>
    <Fact>
    Public Sub ArrowKeysNudgeByGridCtrlAndShiftSteps()
        Sta(Sub()
                Dim d = Designer()
                SelectOnly(d, "Barcode")
                Invoke(d._canvas, "OnKeyDown", New KeyEventArgs(Keys.Right))
                Invoke(d._canvas, "OnKeyDown", New KeyEventArgs(Keys.Down Or Keys.Control))
                Invoke(d._canvas, "OnKeyDown", New KeyEventArgs(Keys.Left Or Keys.Shift))
                Assert.Equal({0D, 7.6D}, {Named(d, "Barcode").Xmm, Named(d, "Barcode").Ymm})
                Assert.StartsWith("* ", d.Text)
                Click(d._btnUndo)
                Assert.Equal(4D, Named(d, "Barcode").Xmm)
            End Sub)
    End Sub

    ''' <summary>
    ''' Setting Quick X to 4 moves Price but keeps its 46 mm width. Renaming it to the existing
    ''' "Barcode" yields "Barcode 2". The Bind-to text goes into TextExpression unchanged.
    ''' </summary>
    <Fact>
    Public Sub QuickEditorsAndBindToChangeTheSelectedElement()
        Sta(Sub()
                Dim d = Designer()
                SelectOnly(d, "Price")
                d._nudQuickX.Value = 4
                d._chkQuickItalic.Checked = True
                d._cmbQuickBindTo.Text = "{Price:0.000}"
                d._txtQuickName.Text = "Barcode"
                Dim price = DirectCast(Tpl(d).Elements(2), TextElement)
                Assert.Equal({4D, 46D}, {price.Xmm, price.WidthMm})
                Assert.True(price.Italic)
                Assert.Equal({"Barcode 2", "{Price:0.000}"}, {price.Name, price.TextExpression})
            End Sub)
    End Sub

    ''' <summary>
    ''' The grid's Enter and PropertyValueChanged handlers bracket a raw 500 mm width set through
    ''' TypeDescriptor; the 44 passed as the old value is the barcode's width before the edit. The
    ''' width is clamped so the right edge sits at the 50 mm page edge, and a single Undo restores
    ''' 44.
    ''' </summary>
    <Fact>
    Public Sub PropertyGridEditIsOneUndoStepAndClamped()
        Sta(Sub()
                Dim d = Designer()
                SelectOnly(d, "Barcode")
                Dim barcode = Named(d, "Barcode")
                Invoke(d._propertyGrid, "OnEnter", EventArgs.Empty)
                ComponentModel.TypeDescriptor.GetProperties(barcode)("WidthMm").SetValue(barcode, 500D)
                Invoke(d._propertyGrid, "OnPropertyValueChanged", New PropertyValueChangedEventArgs(Nothing, 44D))
                Assert.Equal(50D, barcode.Xmm + barcode.WidthMm)
                Click(d._btnUndo)
                Assert.Equal(44D, Named(d, "Barcode").WidthMm)
            End Sub)
    End Sub

    <Fact>
    Public Sub BarcodeSettingsDialogChangesTheSymbology()
        Sta(Sub()
                Dim d = Designer()
                ' Picked from the Layers tab, the barcode keeps its font editors in the Quick tab.
                d.tabsSide.SelectedTab = d.tabLayers
                SelectOnly(d, "Barcode")
                d.tabsSide.SelectedTab = d.tabProperties
                Assert.True(d._cmbQuickFont.Enabled)
                OnModal(Dialog(Of FrmBarcodeSettings)(Sub(f)
                                                          f._cmbSymbology.SelectedItem = BarcodeType.Ean13
                                                          f._chkShowText.Checked = False
                                                          f._btnOK.PerformClick()
                                                      End Sub))
                ' The dialog's Ean13 choice and hidden text land on the element, and the change is
                ' undoable.
                Click(d._btnQuickBarcodeSettings)
                Dim barcode = DirectCast(Named(d, "Barcode"), BarcodeElement)
                Assert.Equal({BarcodeType.Ean13.ToString(), "False"}, {barcode.Symbology.ToString(), barcode.ShowText.ToString()})
                Assert.True(d._btnUndo.Enabled)
            End Sub)
    End Sub

    ''' <summary>
    ''' Price is a text element, so the barcode preset changes nothing and Undo stays disabled. The
    ''' text preset then sets 7 pt on Price and refreshes the Quick size editor to 7.
    ''' </summary>
    <Fact>
    Public Sub PresetAppliesToTheMatchingElementKindOnly()
        Sta(Sub()
                Dim d = Designer()
                SelectOnly(d, "Price")
                d.tabsSide.SelectedTab = d.tabPresets
                d._lstPresets.SelectedItem = "Barcode without text"
                Click(d._btnApplyPreset)
                Assert.False(d._btnUndo.Enabled)
                d._lstPresets.SelectedItem = "Compact text - Tahoma 7pt"
                Click(d._btnApplyPreset)
                Assert.Equal(7.0F, DirectCast(Named(d, "Price"), TextElement).FontSizePt)
                Assert.Equal(7D, d._nudQuickFontSize.Value)
            End Sub)
    End Sub

    ''' <summary>
    ''' Elements past the three sample ones are checked as name@X,Y. Both pastes land at the same
    ''' 5,9.5 rather than stacking offsets, and the second copy's name gets " 2". Duplicate names
    ''' its copy "Price Copy".
    ''' </summary>
    <Fact>
    Public Sub CopyPasteAndDuplicateOffsetAndRename()
        Sta(Sub()
                Dim d = Designer()
                SelectOnly(d, "Barcode")
                Click(d._btnCopy)
                Click(d._btnPaste)
                Click(d._btnPaste)
                SelectOnly(d, "Price")
                Click(d._btnDuplicate)
                Dim names = Tpl(d).Elements.Select(Function(e) e.Name & "@" & e.Xmm.ToString() & "," & e.Ymm.ToString()).ToArray()
                Assert.Equal({"Barcode Copy@5,9.5", "Barcode Copy 2@5,9.5", "Price Copy@4,23"}, names.Skip(3).ToArray())
            End Sub)
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheSelection()
        Sta(Sub()
                Dim d = Designer()
                SelectOnly(d, "Barcode", "Price")
                Click(d._btnDelete)
                ' Deleting two of the three sample elements leaves only Product Name, and with
                ' nothing selected the label reads "Template selected".
                Assert.Equal({"Product Name"}, Tpl(d).Elements.Select(Function(e) e.Name).ToArray())
                Assert.Equal("Template selected", d._lblSelection.Text)
                ' Delete typed in a text box edits the text, not the canvas.
                SelectOnly(d, "Product Name")
                Assert.True(d._txtQuickName.Focus())
                ' The Delete key goes through ProcessCmdKey while the name box has focus; the
                ' single remaining element survives.
                Invoke(d, "ProcessCmdKey", New Message(), Keys.Delete)
                Assert.Single(Tpl(d).Elements)
            End Sub)
    End Sub

    ''' <summary>
    ''' Price starts at index 2. Backward moves it one step to 1, and Bottom moves it to 0. The
    ''' layer list shows the bottom element in its last row.
    ''' </summary>
    <Fact>
    Public Sub StackingOrderMovesOneStepOrToTheEdge()
        Sta(Sub()
                Dim d = Designer()
                SelectOnly(d, "Price")
                Click(d._btnBackward)
                Assert.Equal(1, Tpl(d).Elements.IndexOf(Named(d, "Price")))
                Click(d._btnLayerBottom)
                Assert.Equal(0, Tpl(d).Elements.IndexOf(Named(d, "Price")))
                Assert.Equal("Price", d._layerList.Items(d._layerList.Items.Count - 1).SubItems(1).Text)
            End Sub)
    End Sub

    ''' <summary>
    ''' "barcode" clashes with "Barcode" without regard to case, so the rename becomes "barcode 2".
    ''' </summary>
    <Fact>
    Public Sub RenameLayerMakesTheNameUnique()
        Sta(Sub()
                Dim d = Designer()
                SelectOnly(d, "Price")
                OnModal(Input("barcode"))
                Click(d._btnLayerRename)
                Assert.Equal("barcode 2", Tpl(d).Elements(2).Name)
            End Sub)
    End Sub

    ''' <summary>
    ''' One click locks both selected elements, and a locked selection disables Align. A second Lock
    ''' click unlocks them again.
    ''' </summary>
    <Fact>
    Public Sub LockAndHideToggleTheWholeSelection()
        Sta(Sub()
                Dim d = Designer()
                SelectOnly(d, "Barcode", "Price")
                Click(d._btnToggleLock)
                Assert.True(Named(d, "Barcode").Locked AndAlso Named(d, "Price").Locked)
                Assert.False(d._alignMenu.Enabled)
                Click(d._btnToggleVisible)
                Assert.False(Named(d, "Barcode").Visible OrElse Named(d, "Price").Visible)
                Click(d._btnToggleLock)
                Assert.False(Named(d, "Barcode").Locked)
            End Sub)
    End Sub

    ''' <summary>
    ''' X is set to 0/30/40 with widths 5/5/10. Distribute keeps the outer two and moves the middle
    ''' to 20: equal left-edge steps (0, 20, 40) and equal 15 mm gaps (0+5+15) both give that.
    ''' Align's second item then lines up right edges at 50: 45+5, 45+5, 40+10.
    ''' </summary>
    <Fact>
    Public Sub AlignAndDistribute()
        Sta(Sub()
                Dim d = Designer()
                Dim items = Tpl(d).Elements
                For index = 0 To 2
                    items(index).Xmm = {0D, 30D, 40D}(index)
                    items(index).WidthMm = {5D, 5D, 10D}(index)
                Next
                SelectOnly(d, "Product Name", "Barcode", "Price")
                Click(d._distributeMenu.DropDownItems(0))
                Assert.Equal({0D, 20D, 40D}, items.Select(Function(e) e.Xmm).ToArray())
                Click(d._alignMenu.DropDownItems(1))
                Assert.Equal({45D, 45D, 40D}, items.Select(Function(e) e.Xmm).ToArray())
            End Sub)
    End Sub

    ''' <summary>
    ''' Undoing back to the loaded state removes the star. Redo brings the rectangle back (4
    ''' elements) and the star.
    ''' </summary>
    <Fact>
    Public Sub UndoToTheSavedStateClearsTheStarAndRedoReapplies()
        Sta(Sub()
                Dim d = Designer()
                Click(d.btnAddRect)
                Click(d._btnUndo)
                Assert.Equal("Barcode Template Designer - RETAIL_50X30", d.Text)
                Click(d._btnRedo)
                Assert.Equal(4, Tpl(d).Elements.Count)
                Assert.StartsWith("* ", d.Text)
            End Sub)
    End Sub

    ''' <summary>
    ''' The 150% combo entry sets canvas zoom 1.5. Turning the grid off shows in the status bar,
    ''' while snap stays on.
    ''' </summary>
    <Fact>
    Public Sub ZoomGridAndSnapShowInTheStatusBar()
        Sta(Sub()
                Dim d = Designer()
                d._zoomCombo.SelectedItem = d._zoomCombo.Items.Cast(Of Object)().First(Function(i) i.ToString() = "150%")
                d._btnGrid.Checked = False
                Application.DoEvents()
                Assert.EndsWith("Zoom 150%  |  Grid off  |  Snap on", d._lblStatus.Text)
                Assert.Equal(1.5F, d._canvas.Zoom)
            End Sub)
    End Sub

    ''' <summary>
    ''' Under a German culture the sample preset still yields a price of 1.5. Sample data changes
    ''' never mark the template dirty.
    ''' </summary>
    <Fact>
    Public Sub SampleDataAndPresetsFeedThePreview()
        Sta(Sub()
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
                Dim d = Designer()
                d._txtSampleBarcode.Text = "987"
                Assert.Equal("987", d._canvas.SampleData.Barcode)
                d.tabsSide.SelectedTab = d.tabSampleData
                d._cmbSamplePreset.SelectedItem = "Arabic product name"
                Click(d._btnApplySamplePreset)
                Assert.Equal({"منتج تجريبي طويل", "د.ب"}, {d._canvas.SampleData.ProductNameAr, d._canvas.SampleData.Currency})
                Assert.Equal(1.5D, d._canvas.SampleData.Price)
                Assert.DoesNotContain("*", d.Text)
            End Sub)
    End Sub

    ''' <summary>
    ''' The sample first validates cleanly. Switching to Ean13 with sample barcode "ABC" makes the
    ''' Validation tab list a barcode error first.
    ''' </summary>
    <Fact>
    Public Sub ValidationListsBarcodeErrorsForTheSample()
        Sta(Sub()
                Dim d = Designer()
                OnModal(Box("Template is valid.", DialogResult.OK))
                Click(d.btnValidate)
                DirectCast(Named(d, "Barcode"), BarcodeElement).Symbology = BarcodeType.Ean13
                d._txtSampleBarcode.Text = "ABC"
                d.tabsSide.SelectedTab = d.tabValidation
                Click(d._btnRunValidation)
                Assert.StartsWith("Error - Barcode", d._validationList.Items(0).ToString())
            End Sub)
    End Sub

    ''' <summary>
    ''' The private static Program.HandleThreadException is called by reflection. It reports through
    ''' a message box and appends the context line and the exception message to designer.log under
    ''' the test home.
    ''' </summary>
    <Fact>
    Public Sub UiThreadErrorsAreLoggedAndReported()
        Sta(Sub()
                OnModal(Box("Details were written to the local designer log.", DialogResult.OK))
                Dim program = GetType(FrmTemplateDesigner).Assembly.GetType("BarcodeTemplate.Designer.WinForms.Program")
                program.GetMethod("HandleThreadException", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).
                    Invoke(Nothing, {Nothing, New Threading.ThreadExceptionEventArgs(New InvalidOperationException("boom"))})
                Dim log = IO.File.ReadAllText(Path.Combine(Home, "local", "BarcodeTemplateSuite", "designer.log"))
                Assert.Contains("Context: UI thread exception", log)
                Assert.Contains("boom", log)
            End Sub)
    End Sub
End Class
