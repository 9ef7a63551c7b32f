' These members push edits from the quick-edit panel and the style presets onto the one selected
' canvas element. They also fill the sample-data boxes from named presets, rebuild the validation
' list, and style the toolbars, splitters and buttons. Both edit paths follow the same order:
' serialize the template first, compare each control with the element, and only when something
' differed push that snapshot for undo. After that they refresh the canvas, property grid, layers,
' quick controls, validation, status and UI state. Flags such as _updatingQuickControls,
' _restoringHistory and _updatingSampleControls keep writes made by code from being handled as
' user edits.
Imports System.Globalization
Imports System.IO
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Validation
Imports BarcodeTemplate.Data.SqlServer
Imports BarcodeTemplate.Data.SqlServer.Models
Imports BarcodeTemplate.Designer.WinForms.Services
Imports BarcodeTemplate.Designer.WinForms.Dialogs

Namespace Forms
Partial Public Class FrmTemplateDesigner
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs only for exactly one selected element. It exits while the quick controls are being
    ''' filled by code or history is being restored, so those writes never count as user edits. With
    ''' no selection or several selected elements nothing happens.
    ''' </summary>
    Private Sub ApplyQuickEditorValues()
        If _updatingQuickControls OrElse _restoringHistory OrElse _canvas Is Nothing Then Exit Sub
        Dim selected = _canvas.SelectedElements
        If selected.Count <> 1 Then Exit Sub
        Dim element = selected(0)
        If element Is Nothing Then Exit Sub
        ' The snapshot is taken before any property is touched so that undo returns to the
        ' pre-edit state. It is pushed only when changed ends up True, so an edit that alters
        ' nothing leaves the undo stack as it was.
        Dim before = SafeSerializeTemplate()
        Dim changed = False
        Dim newName = If(_txtQuickName.Text, "").Trim()
        ' A blank or whitespace name falls back to the element's type name instead of being stored
        ' empty. Clashes with other names are resolved later by EnsureUniqueElementNames, after
        ' the edit has been applied.
        If String.IsNullOrWhiteSpace(newName) Then newName = ElementTypeName(element)
        If element.Name <> newName Then
            element.Name = newName
            changed = True
        End If
        ' The spinner values are passed through RoundMm before the comparison, so the element is
        ' compared against exactly the value it would store.
        Dim newX = RoundMm(_nudQuickX.Value)
        Dim newY = RoundMm(_nudQuickY.Value)
        Dim newW = RoundMm(_nudQuickWidth.Value)
        Dim newH = RoundMm(_nudQuickHeight.Value)
        If element.Xmm <> newX Then element.Xmm = newX : changed = True
        If element.Ymm <> newY Then element.Ymm = newY : changed = True
        If element.WidthMm <> newW Then element.WidthMm = newW : changed = True
        If element.HeightMm <> newH Then element.HeightMm = newH : changed = True
        If element.Visible <> _chkQuickVisible.Checked Then element.Visible = _chkQuickVisible.Checked : changed = True
        If element.Locked <> _chkQuickLocked.Checked Then element.Locked = _chkQuickLocked.Checked : changed = True

        ' Only text and barcode elements also take a binding expression, font and size. Every
        ' other element type gets just geometry, visibility and lock from this panel.
        If TypeOf element Is TextElement Then
            Dim textElement = DirectCast(element, TextElement)
            ' The combo's free text is used rather than its selected item, so a typed expression
            ' that is not in the list still applies. A Nothing text becomes an empty string, which
            ' clears the binding rather than skipping it.
            Dim newExpression = If(_cmbQuickBindTo.Text, "")
            If textElement.TextExpression <> newExpression Then
                textElement.TextExpression = newExpression
                changed = True
            End If
            ' The selected font item wins, and the typed text is used only when no item is
            ' selected. A font that is still blank leaves the element's font unchanged, unlike the
            ' expression, which is allowed to become empty.
            Dim newFont = Convert.ToString(_cmbQuickFont.SelectedItem, CultureInfo.CurrentCulture)
            If String.IsNullOrWhiteSpace(newFont) Then newFont = _cmbQuickFont.Text
            If Not String.IsNullOrWhiteSpace(newFont) AndAlso textElement.FontName <> newFont Then
                textElement.FontName = newFont
                changed = True
            End If
            Dim newSize = Convert.ToSingle(_nudQuickFontSize.Value)
            ' The size is compared with a 0.01 tolerance after converting the spinner's Decimal to
            ' Single. For example, 9.0 against 9.004 counts as unchanged, while 9.0 to 9.5 differs
            ' by 0.5 and is applied.
            If Math.Abs(textElement.FontSizePt - newSize) > 0.01F Then
                textElement.FontSizePt = newSize
                changed = True
            End If
            ' Alignment is applied only when the selected item really is a ContentAlignment value.
            ' A missing or differently typed item keeps the element's current alignment.
            If _cmbQuickAlign.SelectedItem IsNot Nothing AndAlso _cmbQuickAlign.SelectedItem.GetType() Is GetType(ContentAlignment) Then
                Dim align = DirectCast(_cmbQuickAlign.SelectedItem, ContentAlignment)
                If textElement.TextAlign <> align Then
                    textElement.TextAlign = align
                    changed = True
                End If
            End If
            If textElement.Bold <> _chkQuickBold.Checked Then textElement.Bold = _chkQuickBold.Checked : changed = True
            If textElement.Italic <> _chkQuickItalic.Checked Then textElement.Italic = _chkQuickItalic.Checked : changed = True
            If textElement.Underline <> _chkQuickUnderline.Checked Then textElement.Underline = _chkQuickUnderline.Checked : changed = True
            If textElement.RightToLeft <> _chkQuickRightToLeft.Checked Then textElement.RightToLeft = _chkQuickRightToLeft.Checked : changed = True
        ElseIf TypeOf element Is BarcodeElement Then
            Dim barcode = DirectCast(element, BarcodeElement)
            Dim newExpression = If(_cmbQuickBindTo.Text, "")
            If barcode.ValueExpression <> newExpression Then barcode.ValueExpression = newExpression : changed = True
            Dim newFont = Convert.ToString(_cmbQuickFont.SelectedItem, CultureInfo.CurrentCulture)
            If String.IsNullOrWhiteSpace(newFont) Then newFont = _cmbQuickFont.Text
            If Not String.IsNullOrWhiteSpace(newFont) AndAlso barcode.FontName <> newFont Then barcode.FontName = newFont : changed = True
            Dim newSize = Convert.ToSingle(_nudQuickFontSize.Value)
            If Math.Abs(barcode.FontSize - newSize) > 0.01F Then barcode.FontSize = newSize : changed = True
        End If

        ' When nothing differed, the method skips the snapshot, the dirty flag and all refreshes.
        If Not changed Then Exit Sub
        PushUndoSnapshot(before)
        ' Name de-duplication and clamping to the page run after the snapshot is pushed, so undo
        ' restores the values from before both the edit and these adjustments. They also run
        ' before the layout refresh and UpdateQuickControls, so the canvas and the panel show the
        ' adjusted name and geometry.
        EnsureUniqueElementNames()
        ClampElementToPage(element)
        _canvas.RefreshTemplateLayout()
        _propertyGrid.Refresh()
        MarkDirty()
        UpdateLayerList()
        UpdateQuickControls()
        RefreshValidationList()
        UpdateStatus()
        UpdateUiState()
    End Sub
    ''' <summary>
    ''' Builds a new menu on every call. Each entry writes its expression into the quick bind combo,
    ''' and a Nothing anchor shows nothing.
    ''' </summary>
    Private Sub ShowVariableMenu(anchor As Control)
        If anchor Is Nothing Then
            Exit Sub
        End If

        Dim menu = New ContextMenuStrip()
        AddVariableMenuItem(menu, "Barcode", "{Barcode}")
        AddVariableMenuItem(menu, "Item Code", "{ItemCode}")
        AddVariableMenuItem(menu, "Product Name", "{ProductName}")
        AddVariableMenuItem(menu, "Arabic Product Name", "{ProductNameAr}")
        menu.Items.Add(New ToolStripSeparator())
        AddVariableMenuItem(menu, "Price", "{Price}")
        ' The text after the colon is part of the inserted expression, so the entry writes the
        ' whole string {Price:0.000} into the combo.
        AddVariableMenuItem(menu, "Price 3 decimals", "{Price:0.000}")
        AddVariableMenuItem(menu, "Currency", "{Currency}")
        AddVariableMenuItem(menu, "Currency + Price", "{Currency} {Price:0.000}")
        menu.Items.Add(New ToolStripSeparator())
        AddVariableMenuItem(menu, "Company Name", "{CompanyName}")
        AddVariableMenuItem(menu, "Quantity", "{Quantity}")
        AddVariableMenuItem(menu, "Weight", "{Weight}")
        AddVariableMenuItem(menu, "Batch No", "{BatchNo}")
        AddVariableMenuItem(menu, "Production Date", "{ProDate:dd/MM/yyyy}")
        AddVariableMenuItem(menu, "Expiry Date", "{ExpDate:dd/MM/yyyy}")
        ' Disposal is queued with BeginInvoke so the menu is not disposed from inside its own
        ' Closed event. It is released after the current event processing finishes, and a new menu
        ' is created on the next call.
        AddHandler menu.Closed, Sub(sender As Object, e As ToolStripDropDownClosedEventArgs)
                                    BeginInvoke(New MethodInvoker(AddressOf menu.Dispose))
                                End Sub
        ' The point is in the anchor's own coordinates, so (0, anchor.Height) opens the menu flush
        ' under the anchor's bottom-left corner.
        menu.Show(anchor, New Point(0, anchor.Height))
    End Sub
    ''' <summary>
    ''' The caption shows the label and the expression separated by two spaces, for example "Price
    ''' {Price}". Clicking replaces the whole bind combo text rather than inserting at the caret.
    ''' </summary>
    Private Sub AddVariableMenuItem(menu As ContextMenuStrip, caption As String, expression As String)
        Dim item = New ToolStripMenuItem(caption & "  " & expression)
        AddHandler item.Click, Sub(s, e)
                                   If _cmbQuickBindTo Is Nothing Then Exit Sub
                                   _cmbQuickBindTo.Text = expression
                               End Sub
        menu.Items.Add(item)
    End Sub
    ''' <summary>
    ''' Clears and rebuilds the list on every call, with all errors listed before all warnings. Pass
    ''' selectTab as True to also bring the validation tab to the front when both tab controls
    ''' exist.
    ''' </summary>
    Private Sub RefreshValidationList(Optional selectTab As Boolean = False)
        If _validationList Is Nothing Then Exit Sub
        _validationList.Items.Clear()
        If _template Is Nothing Then
            _validationList.Items.Add("No template loaded.")
            Exit Sub
        End If
        ' When the template has no problems, the list shows a single OK line instead of an empty
        ' list.
        Dim errors = New List(Of String)()
        Dim warnings = New List(Of String)()
        BuildValidationMessages(errors, warnings)
        If errors.Count = 0 AndAlso warnings.Count = 0 Then
            _validationList.Items.Add("OK - Template is valid.")
        Else
            For Each message In errors
                _validationList.Items.Add("Error - " & message)
            Next
            For Each message In warnings
                _validationList.Items.Add("Warning - " & message)
            Next
        End If
        If selectTab AndAlso tabsSide IsNot Nothing AndAlso tabValidation IsNot Nothing Then
            tabsSide.SelectedTab = tabValidation
        End If
    End Sub
    ''' <summary>
    ''' Appends to the caller's lists rather than replacing them. Template-wide rules come from
    ''' TemplateValidator, then each barcode element is checked by BarcodeValidator against freshly
    ''' built sample data. Barcode messages are prefixed with the element's caption so the user can
    ''' tell which element each one belongs to.
    ''' </summary>
    Private Sub BuildValidationMessages(errors As List(Of String), warnings As List(Of String))
        If errors Is Nothing OrElse warnings Is Nothing OrElse _template Is Nothing Then Exit Sub
        Dim validator = New TemplateValidator()
        Dim result = validator.Validate(_template)
        errors.AddRange(result.Errors)
        warnings.AddRange(result.Warnings)
        ' A template with no element collection still reports its template-level messages and then
        ' stops.
        If _template.Elements Is Nothing Then Exit Sub
        Dim barcodeValidator = New BarcodeValidator()
        For Each element In _template.Elements
            If TypeOf element Is BarcodeElement Then
                Dim barcode = DirectCast(element, BarcodeElement)
                ' BuildSampleData is called once per barcode element, so each check runs against
                ' the sample data as it stands at that moment.
                Dim barcodeResult = barcodeValidator.Validate(barcode, BuildSampleData())
                For Each message In barcodeResult.Errors
                    errors.Add(String.Format(CultureInfo.CurrentCulture, "{0}: {1}", ElementCaption(barcode), message))
                Next
                For Each message In barcodeResult.Warnings
                    warnings.Add(String.Format(CultureInfo.CurrentCulture, "{0}: {1}", ElementCaption(barcode), message))
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Replaces the sample data with a new LabelData and writes the preset's values into the sample
    ''' text boxes while _updatingSampleControls is set. The data is then rebuilt from the boxes
    ''' once, after the flag is cleared.
    ''' </summary>
    Private Sub ApplySelectedSamplePreset()
        If _cmbSamplePreset Is Nothing OrElse _cmbSamplePreset.SelectedItem Is Nothing Then Exit Sub
        Dim preset = Convert.ToString(_cmbSamplePreset.SelectedItem, CultureInfo.CurrentCulture)
        ' Starting from a new object resets fields that no text box supplies. Only the Arabic
        ' preset sets ProductNameAr directly, so every other preset leaves it at the new object's
        ' value.
        _currentSampleData = New LabelData()

        _updatingSampleControls = True
        Try
            ' Presets are matched by their exact display text. Any text that is not listed,
            ' including a renamed entry, falls through to the default sample values.
            Select Case preset
                Case "Long product name"
                    _txtSampleBarcode.Text = "123456789012"
                    _txtSampleProduct.Text = "Premium Imported Extra Long Product Name 500g"
                    _txtSamplePrice.Text = "12.345"
                    _txtSampleCurrency.Text = "BD"
                Case "Arabic product name"
                    _txtSampleBarcode.Text = "123456789012"
                    _txtSampleProduct.Text = "منتج تجريبي طويل"
                    _txtSamplePrice.Text = "1.500"
                    _txtSampleCurrency.Text = "د.ب"
                    _currentSampleData.ProductNameAr = "منتج تجريبي طويل"
                Case "EAN / UPC test"
                    _txtSampleBarcode.Text = "6291041500213"
                    _txtSampleProduct.Text = "Scanner Test Item"
                    _txtSamplePrice.Text = "0.950"
                    _txtSampleCurrency.Text = "BD"
                Case "QR URL test"
                    _txtSampleBarcode.Text = "https://example.com/item/123456789012"
                    _txtSampleProduct.Text = "QR Link Item"
                    _txtSamplePrice.Text = "3.250"
                    _txtSampleCurrency.Text = "BD"
                Case "Zero price"
                    _txtSampleBarcode.Text = "000000000000"
                    _txtSampleProduct.Text = "Free Sample"
                    _txtSamplePrice.Text = "0.000"
                    _txtSampleCurrency.Text = "BD"
                Case Else
                    _txtSampleBarcode.Text = "123456789012"
                    _txtSampleProduct.Text = "Sample Product"
                    _txtSamplePrice.Text = "1.500"
                    _txtSampleCurrency.Text = "BD"
            End Select
        Finally
            _updatingSampleControls = False
        End Try

        ' Called after the flag is cleared, so the sample data is rebuilt once from all four boxes
        ' instead of once per assignment.
        ApplySampleDataFromControls()
        RefreshValidationList()
    End Sub
    ''' <summary>
    ''' Uses the same snapshot, compare and push pattern as the quick editor for one selected
    ''' element. The preset is chosen by a case-insensitive prefix of the list text, and a preset
    ''' that does not fit the element's type changes nothing and records no undo step.
    ''' </summary>
    Private Sub ApplySelectedPreset()
        If _lstPresets Is Nothing OrElse _lstPresets.SelectedItem Is Nothing OrElse _canvas Is Nothing OrElse _canvas.SelectedElements.Count <> 1 Then Exit Sub
        Dim element = _canvas.SelectedElements(0)
        If element Is Nothing Then Exit Sub
        Dim before = SafeSerializeTemplate()
        Dim preset = Convert.ToString(_lstPresets.SelectedItem, CultureInfo.CurrentCulture)
        Dim changed = False
        If TypeOf element Is TextElement Then
            Dim textElement = DirectCast(element, TextElement)
            If preset.StartsWith("Readable text", StringComparison.OrdinalIgnoreCase) Then
                textElement.FontName = "Tahoma"
                textElement.FontSizePt = 9.0F
                textElement.TextAlign = ContentAlignment.MiddleLeft
                changed = True
            ElseIf preset.StartsWith("Compact text", StringComparison.OrdinalIgnoreCase) Then
                textElement.FontName = "Tahoma"
                textElement.FontSizePt = 7.0F
                textElement.TextAlign = ContentAlignment.MiddleLeft
                changed = True
            End If
        ElseIf TypeOf element Is BarcodeElement Then
            Dim barcodeElement = DirectCast(element, BarcodeElement)
            If preset.StartsWith("Barcode with", StringComparison.OrdinalIgnoreCase) Then
                barcodeElement.ShowText = True
                barcodeElement.FontName = "Arial"
                barcodeElement.FontSize = 8.0F
                changed = True
            ElseIf preset.StartsWith("Barcode without", StringComparison.OrdinalIgnoreCase) Then
                barcodeElement.ShowText = False
                changed = True
            End If
        End If
        ' Unlike the quick editor, this path does not de-duplicate names or clamp to the page,
        ' because these presets change neither names nor geometry.
        If Not changed Then Exit Sub
        PushUndoSnapshot(before)
        _canvas.RefreshTemplateLayout()
        _propertyGrid.Refresh()
        MarkDirty()
        UpdateQuickControls()
        UpdateLayerList()
        RefreshValidationList()
        UpdateStatus()
        UpdateUiState()
    End Sub
    ''' <summary>
    ''' An exception in any styling step is logged and swallowed. The steps after the failing one
    ''' are skipped, and the ones already run keep their effect.
    ''' </summary>
    Private Sub ApplyProfessionalUi()
        Try
            Font = New System.Drawing.Font("Segoe UI", 9.0F, FontStyle.Regular, GraphicsUnit.Point)
            BackColor = Color.FromArgb(245, 247, 250)

            ConfigureDesignerSplitContainers()

            ConfigureToolStrip(toolbarMain, ToolStripGripStyle.Visible)
            ConfigureToolStrip(layerToolbar, ToolStripGripStyle.Hidden)
            AssignDesignerIcons()
            StyleToolbox()
            StyleQuickPanels()
        Catch ex As Exception
            Diagnostics.DesignerLogger.LogException(ex, "ApplyProfessionalUi")
        End Try
    End Sub
    ''' <summary>
    ''' Both splitters become user-movable with a 7-pixel grip. With FixedPanel.None, resizing the
    ''' form spreads the change across both panels.
    ''' </summary>
    Private Sub ConfigureDesignerSplitContainers()
        If splitMain IsNot Nothing Then
            splitMain.FixedPanel = FixedPanel.None
            splitMain.IsSplitterFixed = False
            splitMain.SplitterWidth = 7
            splitMain.BackColor = Color.FromArgb(221, 226, 232)
        End If

        If splitWorkspace IsNot Nothing Then
            splitWorkspace.FixedPanel = FixedPanel.None
            splitWorkspace.IsSplitterFixed = False
            splitWorkspace.SplitterWidth = 7
            splitWorkspace.BackColor = Color.FromArgb(221, 226, 232)
        End If
    End Sub
    ''' <summary>
    ''' Shared, because it styles only the strip passed in. Margin and image scaling are applied
    ''' only to items present at the time of the call, so items added later keep their defaults.
    ''' </summary>
    Private Shared Sub ConfigureToolStrip(strip As ToolStrip, gripStyle As ToolStripGripStyle)
        If strip Is Nothing Then Exit Sub
        strip.Font = New System.Drawing.Font("Segoe UI", 9.0F, FontStyle.Regular, GraphicsUnit.Point)
        strip.BackColor = Color.White
        strip.RenderMode = ToolStripRenderMode.Professional
        strip.GripStyle = gripStyle
        strip.CanOverflow = True
        ' 18×18 matches the size of the icons that ApplyToolbarIcon generates, so SizeToFit does
        ' not rescale them.
        strip.ImageScalingSize = New Size(18, 18)
        strip.Padding = New Padding(6, 3, 6, 3)
        For Each item As ToolStripItem In strip.Items
            item.Margin = New Padding(1, 1, 1, 1)
            item.ImageScaling = ToolStripItemImageScaling.SizeToFit
        Next
    End Sub
    ''' <summary>
    ''' Toolbar items get 18-pixel icons through ApplyToolbarIcon, which skips Nothing items.
    ''' Entries given a runtime label switch to image-and-text display with that label, and the rest
    ''' show only the image.
    ''' </summary>
    Private Sub AssignDesignerIcons()
        ApplyToolbarIcon(btnNew, DesignerIconKind.NewFile)
        ApplyToolbarIcon(btnOpen, DesignerIconKind.Open)
        ApplyToolbarIcon(btnSave, DesignerIconKind.Save)
        ApplyToolbarIcon(btnSaveAs, DesignerIconKind.SaveAs)
        ApplyToolbarIcon(_btnRecovery, DesignerIconKind.Recovery)
        ApplyToolbarIcon(_btnSqlTemplates, DesignerIconKind.Database, ToolStripItemDisplayStyle.ImageAndText, "Templates")
        ApplyToolbarIcon(_btnItemLookup, DesignerIconKind.Search, ToolStripItemDisplayStyle.ImageAndText, "Items")
        ApplyToolbarIcon(_btnTemplateSettings, DesignerIconKind.Settings, ToolStripItemDisplayStyle.ImageAndText, "Settings")
        ApplyToolbarIcon(_btnCalibration, DesignerIconKind.Calibration, ToolStripItemDisplayStyle.ImageAndText, "Calibrate")
        ApplyToolbarIcon(_btnPrinterDiagnostics, DesignerIconKind.Printer, ToolStripItemDisplayStyle.ImageAndText, "Printer")
        ApplyToolbarIcon(_btnUndo, DesignerIconKind.Undo)
        ApplyToolbarIcon(_btnRedo, DesignerIconKind.Redo)
        ApplyToolbarIcon(btnAddText, DesignerIconKind.Text)
        btnAddText.ToolTipText = "Add text element"
        ApplyToolbarIcon(btnAddBarcode, DesignerIconKind.Barcode)
        btnAddBarcode.ToolTipText = "Add barcode element"
        ApplyToolbarIcon(btnAddImage, DesignerIconKind.Image)
        btnAddImage.ToolTipText = "Add image element"
        ApplyToolbarIcon(btnAddRect, DesignerIconKind.Rectangle)
        btnAddRect.ToolTipText = "Add rectangle element"
        ApplyToolbarIcon(btnAddLine, DesignerIconKind.Line)
        btnAddLine.ToolTipText = "Add line element"
        ApplyToolbarIcon(_btnCopy, DesignerIconKind.Copy)
        ApplyToolbarIcon(_btnPaste, DesignerIconKind.Paste)
        ApplyToolbarIcon(_btnDuplicate, DesignerIconKind.Duplicate)
        ApplyToolbarIcon(_btnDelete, DesignerIconKind.Delete)
        ApplyToolbarIcon(_btnBackward, DesignerIconKind.Backward)
        ApplyToolbarIcon(_btnForward, DesignerIconKind.Forward)
        ApplyToolbarIcon(_alignMenu, DesignerIconKind.Align, ToolStripItemDisplayStyle.ImageAndText, "Align")
        ApplyToolbarIcon(_distributeMenu, DesignerIconKind.Distribute, ToolStripItemDisplayStyle.ImageAndText, "Distribute")
        ApplyToolbarIcon(_btnToggleLock, DesignerIconKind.Lock)
        ApplyToolbarIcon(_btnToggleVisible, DesignerIconKind.Visible)
        ApplyToolbarIcon(_btnGrid, DesignerIconKind.Grid, ToolStripItemDisplayStyle.ImageAndText, "Grid")
        ApplyToolbarIcon(_btnSnap, DesignerIconKind.Snap, ToolStripItemDisplayStyle.ImageAndText, "Snap")
        ApplyToolbarIcon(btnValidate, DesignerIconKind.Validate, ToolStripItemDisplayStyle.ImageAndText, "Validate")
        ApplyToolbarIcon(_btnPreflight, DesignerIconKind.Preflight, ToolStripItemDisplayStyle.ImageAndText, "Preflight")
        ApplyToolbarIcon(_btnScannerQa, DesignerIconKind.Scanner, ToolStripItemDisplayStyle.ImageAndText, "Scanner")
        ApplyToolbarIcon(btnPrintForm, DesignerIconKind.Printer, ToolStripItemDisplayStyle.ImageAndText, "Print")
        ApplyToolbarIcon(_btnBatchPrint, DesignerIconKind.Batch, ToolStripItemDisplayStyle.ImageAndText, "Batch")
        ApplyToolbarIcon(_btnLayerUp, DesignerIconKind.Up)
        ApplyToolbarIcon(_btnLayerDown, DesignerIconKind.Down)
        ApplyToolbarIcon(_btnLayerTop, DesignerIconKind.Top)
        ApplyToolbarIcon(_btnLayerBottom, DesignerIconKind.Bottom)
        ApplyToolbarIcon(_btnLayerRename, DesignerIconKind.Rename)
        ApplyToolbarIcon(_btnLayerLock, DesignerIconKind.Lock)
        ApplyToolbarIcon(_btnLayerVisible, DesignerIconKind.Visible)
        ApplyToolbarIcon(_btnLayerDelete, DesignerIconKind.Delete)

        ' The browse button shows only a 16-pixel icon, centered, with its text cleared.
        _btnQuickBindBrowse.Image = DesignerIconFactory.Create(DesignerIconKind.Search, 16)
        _btnQuickBindBrowse.Text = ""
        _btnQuickBindBrowse.ImageAlign = ContentAlignment.MiddleCenter
        ApplyButtonIcon(_btnQuickBarcodeSettings, DesignerIconKind.Settings)
        ApplyButtonIcon(_btnRunValidation, DesignerIconKind.Validate)
        ApplyButtonIcon(_btnApplyPreset, DesignerIconKind.Validate)
        ApplyButtonIcon(_btnApplySamplePreset, DesignerIconKind.Validate)
    End Sub
    ''' <summary>
    ''' The default display style is image only. Passing runtimeText replaces the item's Text, while
    ''' Nothing keeps whatever text it already had.
    ''' </summary>
    Private Shared Sub ApplyToolbarIcon(item As ToolStripItem, kind As DesignerIconKind, Optional displayStyle As ToolStripItemDisplayStyle = ToolStripItemDisplayStyle.Image, Optional runtimeText As String = Nothing)
        If item Is Nothing Then Exit Sub
        item.Image = DesignerIconFactory.Create(kind, 18)
        item.ImageTransparentColor = Color.Transparent
        item.DisplayStyle = displayStyle
        If runtimeText IsNot Nothing Then item.Text = runtimeText
    End Sub

End Class
End Namespace
