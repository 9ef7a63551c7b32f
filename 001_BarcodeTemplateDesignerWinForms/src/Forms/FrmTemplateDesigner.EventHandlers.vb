' Connects the template designer form's toolbar buttons, context and arrange menus, canvas events,
' split containers and quick editor controls to the form's editing routines. It also fills the
' quick editor panel and keeps it in step with the selection. The parameterless constructor loads
' a built-in retail sample template. The SQL constructor runs that setup first, then checks the
' connection settings and swaps in the caller's template. Most handlers just forward a call, so
' several buttons and menu items share one routine. The preflight handler instead compares
' serialized snapshots taken before and after its dialog to decide whether an undo step and a full
' refresh are needed. UpdateQuickControls reads the canvas selection and writes element values
' into the editors through shared helpers that clamp numbers, match combo items and set enablement
' in a fixed order.
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Serialization
Imports BarcodeTemplate.Core.Samples
Imports BarcodeTemplate.Designer.WinForms.Controls

Namespace Forms
    Partial Public Class FrmTemplateDesigner
        Inherits Form

        ''' <summary>
        ''' One serializer instance is reused. The SQL constructor uses it to serialize and
        ''' deserialize the caller's template, and the form then works on the deserialized result.
        ''' </summary>
        Private ReadOnly _serializer As New XmlTemplateSerializer()
        ''' <summary>
        ''' These stay empty for the parameterless constructor. Only the SQL constructor fills them,
        ''' together with the printer mode and the SQL save flag.
        ''' </summary>
        Private _sqlConnectionString As String = ""
        Private _sqlCompanyCode As String = ""
        Private _lastAutoRecoverySnapshot As String = ""
        ''' <summary>
        ''' Both stacks hold strings, not element objects, so each undo or redo entry is text. The
        ''' preflight handler passes PushUndoSnapshot a string from SafeSerializeTemplate.
        ''' </summary>
        Private ReadOnly _undoStack As New Stack(Of String)()
        Private ReadOnly _redoStack As New Stack(Of String)()
        ''' <summary>
        ''' Private to this form instance, so the copied elements last only as long as the form
        ''' does.
        ''' </summary>
        Private ReadOnly _clipboardElements As New List(Of LabelElement)()
        Private _currentFileName As String = ""
        Private _pendingPropertyEditSnapshot As String = ""
        Private _savedSnapshot As String = ""
        ''' <summary>
        ''' Starts as an empty LabelData rather than Nothing, so the field holds an object from
        ''' construction onward.
        ''' </summary>
        Private _currentSampleData As LabelData = New LabelData()


        ''' <summary>
        ''' The quick editor lists are filled before the sample template is bound, so the font,
        ''' alignment and variable lists already exist when element values are shown. Auto-recovery
        ''' is initialized last, once a template is in place.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
            ApplyProfessionalUi()
            InitializeQuickEditors()
            ' The parameterless form starts on this sample template. The SQL constructor replaces
            ' it only when it is given a template.
            _template = SampleTemplateFactory.CreateRetail50x30()
            BindTemplate(False)
            ApplyDesignerSplitLayout(True)
            InitializeAutoRecovery()
        End Sub

        ''' <summary>
        ''' Me.New() runs the full default setup first, including the sample template and
        ''' auto-recovery, so a blank connection string throws only after the form has been built. A
        ''' Nothing company code becomes an empty string, and spaces around it are trimmed, e.g. "
        ''' 01 " becomes "01".
        ''' </summary>
        Public Sub New(sqlConnectionString As String, companyCode As String, template As LabelTemplate, printerMode As PrinterMode)
            Me.New()

            If String.IsNullOrWhiteSpace(sqlConnectionString) Then
                Throw New ArgumentException("SQL connection string is required.", NameOf(sqlConnectionString))
            End If

            _sqlSaveEnabled = True
            _sqlConnectionString = sqlConnectionString
            _sqlCompanyCode = If(companyCode, "").Trim()
            _sqlPrinterMode = printerMode

            ' When no template is passed, the sample template loaded by the parameterless
            ' constructor stays in use. Otherwise the field takes the deserialized result of the
            ' serialized argument, not the argument's own reference.
            If template IsNot Nothing Then
                _template = _serializer.Deserialize(_serializer.Serialize(template))
            End If

            ' The template must be bound again here, because the BindTemplate call inside Me.New()
            ' bound the sample template, not the one set just above.
            _currentFileName = ""
            BindTemplate(False)
        End Sub


#Region "Toolbar File"

        Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
            NewTemplate()
        End Sub

        Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click
            OpenTemplateXml()
        End Sub

        Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
            SaveTemplateXml(False)
        End Sub

        Private Sub btnSaveAs_Click(sender As Object, e As EventArgs) Handles btnSaveAs.Click
            SaveTemplateXml(True)
        End Sub
        Private Sub btnRecovery_Click(sender As Object, e As EventArgs) Handles _btnRecovery.Click
            ShowRecoveryManager()
        End Sub

        Private Sub btnSqlTemplates_Click(sender As Object, e As EventArgs) Handles _btnSqlTemplates.Click
            ShowTemplateBrowser()
        End Sub

        Private Sub btnItemLookup_Click(sender As Object, e As EventArgs) Handles _btnItemLookup.Click
            ShowItemLookup()
        End Sub

        Private Sub btnUndo_Click(sender As Object, e As EventArgs) Handles _btnUndo.Click
            UndoTemplateChange()
        End Sub

        Private Sub btnRedo_Click(sender As Object, e As EventArgs) Handles _btnRedo.Click
            RedoTemplateChange()
        End Sub

#End Region

#Region "Toolbar Tools"

        ''' <summary>
        ''' Each tool can be reached from two buttons, one in the toolbox and one in the toolbar,
        ''' and both handlers run the same routine.
        ''' </summary>
        Private Sub btnAddText_Click(sender As Object, e As EventArgs) Handles _btnToolText.Click, btnAddText.Click
            AddTextElement()
        End Sub

        Private Sub btnAddBarcode_Click(sender As Object, e As EventArgs) Handles _btnToolBarcode.Click, btnAddBarcode.Click
            AddBarcodeElement()
        End Sub

        Private Sub btnAddImage_Click(sender As Object, e As EventArgs) Handles _btnToolImage.Click, btnAddImage.Click
            AddImageElement()
        End Sub

        Private Sub btnAddRect_Click(sender As Object, e As EventArgs) Handles _btnToolRectangle.Click, btnAddRect.Click
            AddRectangleElement()
        End Sub

        Private Sub btnAddLine_Click(sender As Object, e As EventArgs) Handles _btnToolLine.Click, btnAddLine.Click
            AddLineElement()
        End Sub

        Private Sub btnToolProductName_Click(sender As Object, e As EventArgs) Handles _btnToolProductName.Click
            AddProductNameElement()
        End Sub

        Private Sub btnToolPrice_Click(sender As Object, e As EventArgs) Handles _btnToolPrice.Click
            AddPriceElement()
        End Sub

        Private Sub btnToolQr_Click(sender As Object, e As EventArgs) Handles _btnToolQr.Click
            AddQrCodeElement()
        End Sub

        Private Sub btnToolBorder_Click(sender As Object, e As EventArgs) Handles _btnToolBorder.Click
            AddBorderElement()
        End Sub

#End Region

#Region "Toolbar Edit / Arrange"

        Private Sub btnCopy_Click(sender As Object, e As EventArgs) Handles _btnCopy.Click
            CopySelectedElements()
        End Sub

        Private Sub btnPaste_Click(sender As Object, e As EventArgs) Handles _btnPaste.Click
            PasteClipboardElements()
        End Sub

        Private Sub btnDuplicate_Click(sender As Object, e As EventArgs) Handles _btnDuplicate.Click
            DuplicateSelectedElements()
        End Sub

        ''' <summary>
        ''' -1 moves the selection one step back in the layer order and 1 moves it one step forward.
        ''' The context menu and the layer panel pass the same values.
        ''' </summary>
        Private Sub btnBackward_Click(sender As Object, e As EventArgs) Handles _btnBackward.Click
            MoveSelectedElements(-1)
        End Sub

        Private Sub btnForward_Click(sender As Object, e As EventArgs) Handles _btnForward.Click
            MoveSelectedElements(1)
        End Sub

        Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles _btnDelete.Click
            DeleteSelectedElements()
        End Sub

        Private Sub btnToggleLock_Click(sender As Object, e As EventArgs) Handles _btnToggleLock.Click
            ToggleSelectedLocked()
        End Sub

        Private Sub btnToggleVisible_Click(sender As Object, e As EventArgs) Handles _btnToggleVisible.Click
            ToggleSelectedVisible()
        End Sub

#End Region

#Region "Context Menu / Canvas Actions"

        ''' <summary>
        ''' Context menu items forward to the same routines as the toolbar, so both routes behave
        ''' the same way.
        ''' </summary>
        Private Sub CanvasCopy_Click(sender As Object, e As EventArgs) Handles mnuCanvasCopy.Click
            CopySelectedElements()
        End Sub

        Private Sub CanvasPaste_Click(sender As Object, e As EventArgs) Handles mnuCanvasPaste.Click
            PasteClipboardElements()
        End Sub

        Private Sub CanvasDuplicate_Click(sender As Object, e As EventArgs) Handles mnuCanvasDuplicate.Click
            DuplicateSelectedElements()
        End Sub

        Private Sub CanvasDelete_Click(sender As Object, e As EventArgs) Handles mnuCanvasDelete.Click
            DeleteSelectedElements()
        End Sub

        Private Sub CanvasForward_Click(sender As Object, e As EventArgs) Handles mnuCanvasForward.Click
            MoveSelectedElements(1)
        End Sub

        Private Sub CanvasBackward_Click(sender As Object, e As EventArgs) Handles mnuCanvasBackward.Click
            MoveSelectedElements(-1)
        End Sub

        Private Sub CanvasLock_Click(sender As Object, e As EventArgs) Handles mnuCanvasLock.Click
            ToggleSelectedLocked()
        End Sub

        Private Sub CanvasVisible_Click(sender As Object, e As EventArgs) Handles mnuCanvasVisible.Click
            ToggleSelectedVisible()
        End Sub

#End Region

#Region "Validation / Print"

        Private Sub btnValidate_Click(sender As Object, e As EventArgs) Handles btnValidate.Click
            ValidateTemplate()
        End Sub
        ''' <summary>
        ''' Records an undo step only when the preflight dialog returns OK and the template's
        ''' serialized text has changed while the dialog was open.
        ''' </summary>
        Private Sub btnPreflight_Click(sender As Object, e As EventArgs) Handles _btnPreflight.Click
            ' The text is taken before the dialog opens because the dialog receives the live
            ' template object, not a copy made here.
            Dim before As String = SafeSerializeTemplate()
            Using dlg As New FrmPreflightReport(_template, BuildSampleData())
                ' Only an OK result is examined. With any other result no undo step is pushed and
                ' nothing is refreshed here.
                If dlg.ShowDialog(Me) = DialogResult.OK Then
                    Dim after As String = SafeSerializeTemplate()
                    ' The ordinal comparison means that an OK with no real change leaves the undo
                    ' stack and the dirty state alone. The before text is what gets pushed, so
                    ' undo returns to the state the template had before the dialog.
                    If Not String.Equals(before, after, StringComparison.Ordinal) Then
                        PushUndoSnapshot(before)
                        ' After the dialog's changes, template integrity and page bounds are
                        ' enforced first, so the canvas, property grid, quick editors, layer list
                        ' and validation list all show the corrected template.
                        EnsureTemplateIntegrity()
                        ClampAllElementsToPage()
                        _canvas.RefreshTemplateLayout()
                        _propertyGrid.Refresh()
                        SetPropertyGridForCurrentSelection()
                        UpdateQuickControls()
                        UpdateLayerList()
                        RefreshValidationList(False)
                        MarkDirty()
                        UpdateStatus()
                        UpdateUiState()
                    End If
                End If
            End Using
        End Sub

        Private Sub btnScannerQa_Click(sender As Object, e As EventArgs) Handles _btnScannerQa.Click
            ' The scanner QA, print and batch print dialogs also receive the live template, but no
            ' snapshot is taken around them, so this code pushes no undo step for them.
            Using dlg As New FrmScannerQa(_template, BuildSampleData())
                dlg.ShowDialog(Me)
            End Using
        End Sub

        Private Sub btnPrintForm_Click(sender As Object, e As EventArgs) Handles btnPrintForm.Click
            Using dlg As New FrmPrintBarcode(_template)
                dlg.ShowDialog(Me)
            End Using
        End Sub


        Private Sub btnBatchPrint_Click(sender As Object, e As EventArgs) Handles _btnBatchPrint.Click
            Using dlg As New FrmBatchPrint(_template)
                dlg.ShowDialog(Me)
            End Using
        End Sub

        ''' <summary>
        ''' Shared by the toolbar button and the canvas context menu.
        ''' </summary>
        Private Sub btnTemplateSettings_Click(sender As Object, e As EventArgs) Handles _btnTemplateSettings.Click, mnuCanvasTemplateSettings.Click
            ShowTemplateSettings()
        End Sub

        Private Sub btnCalibration_Click(sender As Object, e As EventArgs) Handles _btnCalibration.Click
            ShowPrinterCalibration()
        End Sub

        Private Sub btnPrinterDiagnostics_Click(sender As Object, e As EventArgs) Handles _btnPrinterDiagnostics.Click
            ShowPrinterDiagnostics()
        End Sub

#End Region

#Region "Grid / Zoom"

        ''' <summary>
        ''' The canvas setting comes straight from the button's check state, and the status bar is
        ''' refreshed after each toggle.
        ''' </summary>
        Private Sub btnGrid_CheckedChanged(sender As Object, e As EventArgs) Handles _btnGrid.CheckedChanged
            _canvas.GridVisible = _btnGrid.Checked
            UpdateStatus()
        End Sub

        Private Sub btnSnap_CheckedChanged(sender As Object, e As EventArgs) Handles _btnSnap.CheckedChanged
            _canvas.SnapToGrid = _btnSnap.Checked
            UpdateStatus()
        End Sub

        Private Sub zoomCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _zoomCombo.SelectedIndexChanged
            ApplyZoomComboValue()
        End Sub

#End Region

#Region "Canvas Events"

        ''' <summary>
        ''' Deletes raised by the canvas go through the same routine as the toolbar, the context
        ''' menu and the layer panel.
        ''' </summary>
        Private Sub canvas_DeleteSelectedRequested(sender As Object, e As EventArgs) Handles _canvas.DeleteSelectedRequested
            DeleteSelectedElements()
        End Sub

        ''' <summary>
        ''' BeginDesignerChange runs as soon as the canvas signals that an edit is starting.
        ''' </summary>
        Private Sub canvas_EditStarting(sender As Object, e As EventArgs) Handles _canvas.EditStarting
            BeginDesignerChange()
        End Sub

        ''' <summary>
        ''' Keeps the zoom combo in step when the zoom changes on the canvas itself rather than
        ''' through the combo.
        ''' </summary>
        Private Sub canvas_ZoomChanged(sender As Object, e As EventArgs) Handles _canvas.ZoomChanged
            UpdateZoomCombo()
            UpdateStatus()
        End Sub

#End Region

#Region "Workspace Layout"

        ''' <summary>
        ''' ApplyDesignerSplitLayout receives True in the constructor, when this container's handle
        ''' is created and when the form is first shown, and False on every resize. The toolbox
        ''' split follows the same True and False pattern.
        ''' </summary>
        Private Sub splitMain_HandleCreated(sender As Object, e As EventArgs) Handles splitMain.HandleCreated
            Me.ApplyDesignerSplitLayout(True)
        End Sub

        Private Sub splitMain_SizeChanged(sender As Object, e As EventArgs) Handles splitMain.SizeChanged
            Me.ApplyDesignerSplitLayout(False)
        End Sub

        Private Sub splitWorkspace_HandleCreated(sender As Object, e As EventArgs) Handles splitWorkspace.HandleCreated
            Me.ApplyToolboxSplitLayout(splitWorkspace, True)
        End Sub

        Private Sub splitWorkspace_SizeChanged(sender As Object, e As EventArgs) Handles splitWorkspace.SizeChanged
            Me.ApplyToolboxSplitLayout(splitWorkspace, False)
        End Sub

        Private Sub FrmTemplateDesigner_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
            Me.ApplyDesignerSplitLayout(True)
        End Sub

#End Region

#Region "Arrange Menu Actions"

        Private Sub AlignLeft_Click(sender As Object, e As EventArgs) Handles mnuAlignLeft.Click
            AlignSelectedElements(ArrangeCommand.AlignLeft)
        End Sub

        Private Sub AlignRight_Click(sender As Object, e As EventArgs) Handles mnuAlignRight.Click
            AlignSelectedElements(ArrangeCommand.AlignRight)
        End Sub

        Private Sub AlignTop_Click(sender As Object, e As EventArgs) Handles mnuAlignTop.Click
            AlignSelectedElements(ArrangeCommand.AlignTop)
        End Sub

        Private Sub AlignBottom_Click(sender As Object, e As EventArgs) Handles mnuAlignBottom.Click
            AlignSelectedElements(ArrangeCommand.AlignBottom)
        End Sub

        Private Sub AlignHorizontalCenter_Click(sender As Object, e As EventArgs) Handles mnuAlignHorizontalCenter.Click
            AlignSelectedElements(ArrangeCommand.AlignHorizontalCenter)
        End Sub

        Private Sub AlignVerticalCenter_Click(sender As Object, e As EventArgs) Handles mnuAlignVerticalCenter.Click
            AlignSelectedElements(ArrangeCommand.AlignVerticalCenter)
        End Sub

        Private Sub SameWidth_Click(sender As Object, e As EventArgs) Handles mnuSameWidth.Click
            AlignSelectedElements(ArrangeCommand.SameWidth)
        End Sub

        Private Sub SameHeight_Click(sender As Object, e As EventArgs) Handles mnuSameHeight.Click
            AlignSelectedElements(ArrangeCommand.SameHeight)
        End Sub

        Private Sub DistributeHorizontal_Click(sender As Object, e As EventArgs) Handles mnuDistributeHorizontal.Click
            DistributeSelectedElements(True)
        End Sub

        Private Sub DistributeVertical_Click(sender As Object, e As EventArgs) Handles mnuDistributeVertical.Click
            DistributeSelectedElements(False)
        End Sub

        ''' <summary>
        ''' Layer panel buttons and arrange menu items share these handlers. Up passes 1, down
        ''' passes -1, and top and bottom move the selection to the edge of the layer order.
        ''' </summary>
        Private Sub LayerMoveUp_Click(sender As Object, e As EventArgs) Handles mnuLayerUp.Click, _btnLayerUp.Click
            MoveSelectedElements(1)
        End Sub

        Private Sub LayerMoveDown_Click(sender As Object, e As EventArgs) Handles mnuLayerDown.Click, _btnLayerDown.Click
            MoveSelectedElements(-1)
        End Sub

        Private Sub LayerMoveTop_Click(sender As Object, e As EventArgs) Handles mnuLayerTop.Click, _btnLayerTop.Click
            MoveSelectedElementsToEdge(True)
        End Sub

        Private Sub LayerMoveBottom_Click(sender As Object, e As EventArgs) Handles mnuLayerBottom.Click, _btnLayerBottom.Click
            MoveSelectedElementsToEdge(False)
        End Sub

        Private Sub LayerRename_Click(sender As Object, e As EventArgs) Handles mnuLayerRename.Click, _btnLayerRename.Click
            RenameSelectedLayer()
        End Sub

        Private Sub LayerLock_Click(sender As Object, e As EventArgs) Handles mnuLayerLock.Click, _btnLayerLock.Click
            ToggleSelectedLocked()
        End Sub

        Private Sub LayerVisible_Click(sender As Object, e As EventArgs) Handles mnuLayerVisible.Click, _btnLayerVisible.Click
            ToggleSelectedVisible()
        End Sub

        Private Sub LayerDelete_Click(sender As Object, e As EventArgs) Handles mnuLayerDelete.Click, _btnLayerDelete.Click
            DeleteSelectedElements()
        End Sub

#End Region

#Region "Property Grid Undo Safety"

        ''' <summary>
        ''' Entering the grid by focus, by mouse click or by key press runs the same preparation, so
        ''' none of these routes starts a property edit without it.
        ''' </summary>
        Private Sub PropertyGrid_Enter(sender As Object, e As EventArgs) Handles _propertyGrid.Enter
            PreparePropertyGridEdit()
        End Sub

        Private Sub PropertyGrid_MouseDown(sender As Object, e As MouseEventArgs) Handles _propertyGrid.MouseDown
            PreparePropertyGridEdit()
        End Sub

        Private Sub PropertyGrid_KeyDown(sender As Object, e As KeyEventArgs) Handles _propertyGrid.KeyDown
            PreparePropertyGridEdit()
        End Sub

        ''' <summary>
        ''' A change in any of the four sample fields re-applies all sample values from the
        ''' controls, once per text change.
        ''' </summary>
        Private Sub SampleData_TextChanged(sender As Object, e As EventArgs) _
            Handles _txtSampleBarcode.TextChanged, _txtSampleProduct.TextChanged,
                    _txtSamplePrice.TextChanged, _txtSampleCurrency.TextChanged
            ApplySampleDataFromControls()
        End Sub

#End Region

#Region "Quick Editor Events"

        ''' <summary>
        ''' One handler serves every quick editor control. WinForms raises these change events for
        ''' assignments made in code as well, so it also fires while UpdateQuickControls fills the
        ''' controls with _updatingQuickControls set.
        ''' </summary>
        Private Sub QuickEditorValueChanged(sender As Object, e As EventArgs) _
            Handles _txtQuickName.TextChanged, _cmbQuickBindTo.TextChanged,
                    _nudQuickX.ValueChanged, _nudQuickY.ValueChanged, _nudQuickWidth.ValueChanged, _nudQuickHeight.ValueChanged,
                    _cmbQuickFont.SelectedIndexChanged, _nudQuickFontSize.ValueChanged, _cmbQuickAlign.SelectedIndexChanged,
                    _chkQuickBold.CheckedChanged, _chkQuickItalic.CheckedChanged, _chkQuickUnderline.CheckedChanged,
                    _chkQuickRightToLeft.CheckedChanged, _chkQuickVisible.CheckedChanged, _chkQuickLocked.CheckedChanged
            ApplyQuickEditorValues()
        End Sub

        Private Sub QuickBindBrowse_Click(sender As Object, e As EventArgs) Handles _btnQuickBindBrowse.Click
            ShowVariableMenu(_btnQuickBindBrowse)
        End Sub

        Private Sub QuickBarcodeSettings_Click(sender As Object, e As EventArgs) Handles _btnQuickBarcodeSettings.Click
            ShowBarcodeSettingsForSelectedElement()
        End Sub

        ''' <summary>
        ''' Validation is refreshed first. The side panel then switches to the Validation tab, but
        ''' only when both the tab control and the tab exist.
        ''' </summary>
        Private Sub RunValidation_Click(sender As Object, e As EventArgs) Handles _btnRunValidation.Click
            RefreshValidationList(False)

            If tabsSide IsNot Nothing AndAlso tabValidation IsNot Nothing Then
                tabsSide.SelectedTab = tabValidation
            End If
        End Sub
        Private Sub ApplyPreset_Click(sender As Object, e As EventArgs) Handles _btnApplyPreset.Click
            ApplySelectedPreset()
        End Sub

        Private Sub ApplySamplePreset_Click(sender As Object, e As EventArgs) Handles _btnApplySamplePreset.Click
            ApplySelectedSamplePreset()
        End Sub

        Private Sub TabsSide_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tabsSide.SelectedIndexChanged
            RefreshCanvasPreviewAfterSideTabChange()
        End Sub

        ''' <summary>
        ''' Returns early when the template is missing or the canvas is missing or disposed.
        ''' </summary>
        Private Sub RefreshCanvasPreviewAfterSideTabChange()
            If _template Is Nothing OrElse _canvas Is Nothing OrElse _canvas.IsDisposed Then Return

            ' The template is reassigned only when the canvas holds a different object, so an
            ' already attached template is not set again.
            If Not Object.ReferenceEquals(_canvas.Template, _template) Then
                _canvas.Template = _template
            End If

            ' Sample data is rebuilt on every tab change, so sample values edited on another tab
            ' appear on the canvas.
            _canvas.SampleData = BuildSampleData()
            _canvas.RefreshTemplateLayout()

            ' The full layer list is rebuilt only while the Layers tab is showing. Otherwise only
            ' its selection is synced.
            If tabsSide IsNot Nothing AndAlso tabLayers IsNot Nothing AndAlso Object.ReferenceEquals(tabsSide.SelectedTab, tabLayers) Then
                UpdateLayerList()
            Else
                UpdateLayerListSelection()
            End If

            UpdateStatus()
        End Sub



        ''' <summary>
        ''' Fills the quick editor lists once, at construction. Each populate routine returns early
        ''' if its control does not exist.
        ''' </summary>
        Private Sub InitializeQuickEditors()
            PopulateVariableCombo()
            PopulateFontCombo()
            PopulateAlignmentCombo()
            PopulatePresets()
            PopulateSamplePresets()
        End Sub


        Private Sub PopulateVariableCombo()
            If _cmbQuickBindTo Is Nothing Then Return

            _cmbQuickBindTo.Items.Clear()
            ' Entries are binding expressions in braces, and any text after a colon is a format,
            ' e.g. {Price:0.000} shows the price with three decimal places. One entry combines two
            ' expressions. UpdateQuickControls writes the combo's Text directly, so an element's
            ' expression does not have to be one of these items.
            _cmbQuickBindTo.Items.AddRange(New Object() {
        "{Barcode}",
        "{ItemCode}",
        "{ProductName}",
        "{ProductNameAr}",
        "{Price}",
        "{Price:0.000}",
        "{Currency}",
        "{Currency} {Price:0.000}",
        "{CompanyName}",
        "{Quantity}",
        "{Weight}",
        "{BatchNo}",
        "{ProDate:dd/MM/yyyy}",
        "{ExpDate:dd/MM/yyyy}"
    })
        End Sub
        Private Sub PopulateFontCombo()
            If _cmbQuickFont Is Nothing Then Return

            Dim installedFonts As New List(Of String)()

            Try
                ' FontFamily.Families lists the installed font families. Any exception while
                ' reading them is swallowed, and whatever names were gathered so far are kept.
                For Each family As FontFamily In FontFamily.Families
                    If family IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(family.Name) Then
                        installedFonts.Add(family.Name)
                    End If
                Next
            Catch
            End Try

            ' The fallback names are used only when enumeration produced nothing, so the combo is
            ' never left empty.
            If installedFonts.Count = 0 Then
                installedFonts.AddRange(New String() {
            "Arial",
            "Tahoma",
            "Calibri",
            "Segoe UI",
            "Times New Roman",
            "Courier New"
        })
            End If

            ' Duplicates are removed ignoring case, keeping the first spelling met, e.g. "Arial"
            ' and "ARIAL" become one entry. The remaining names are sorted by the current culture,
            ' also ignoring case.
            Dim fonts = installedFonts _
        .Distinct(StringComparer.OrdinalIgnoreCase) _
        .OrderBy(Function(name) name, StringComparer.CurrentCultureIgnoreCase) _
        .ToArray()

            ' BeginUpdate and EndUpdate bracket the reload so the combo does not redraw for each
            ' item. The Finally block ends the update even if adding fails.
            _cmbQuickFont.BeginUpdate()
            Try
                _cmbQuickFont.Items.Clear()
                _cmbQuickFont.Items.AddRange(fonts.Cast(Of Object)().ToArray())
            Finally
                _cmbQuickFont.EndUpdate()
            End Try
        End Sub

        Private Sub PopulateAlignmentCombo()
            If _cmbQuickAlign Is Nothing Then Return

            _cmbQuickAlign.Items.Clear()
            ' The items are boxed ContentAlignment values, not strings, so SelectComboItem can
            ' match an element's TextAlign with Object.Equals.
            For Each value In [Enum].GetValues(GetType(ContentAlignment))
                _cmbQuickAlign.Items.Add(value)
            Next
        End Sub
        Private Sub PopulatePresets()
            If _lstPresets Is Nothing Then Return

            _lstPresets.Items.Clear()
            _lstPresets.Items.Add("Readable text - Tahoma 9pt")
            _lstPresets.Items.Add("Compact text - Tahoma 7pt")
            _lstPresets.Items.Add("Barcode with readable text")
            _lstPresets.Items.Add("Barcode without text")
        End Sub

        Private Sub PopulateSamplePresets()
            If _cmbSamplePreset Is Nothing Then Return

            _cmbSamplePreset.Items.Clear()
            _cmbSamplePreset.Items.AddRange(New Object() {
        "Retail normal",
        "Long product name",
        "Arabic product name",
        "EAN / UPC test",
        "QR URL test",
        "Zero price"
    })

            ' The first sample preset is selected from the start, so the combo never opens empty.
            If _cmbSamplePreset.Items.Count > 0 Then
                _cmbSamplePreset.SelectedIndex = 0
            End If
        End Sub

        ''' <summary>
        ''' Fills the quick editors from the canvas selection. With no element selected the title
        ''' reads "Template / Page", with several it reads "Multiple elements selected", and in both
        ''' cases the editors are cleared and disabled.
        ''' </summary>
        Private Sub UpdateQuickControls()
            If _txtQuickName Is Nothing OrElse _canvas Is Nothing Then Return

            ' The flag stays set while values are written into the controls. It is cleared in the
            ' Finally block, which also runs on the early Returns below.
            _updatingQuickControls = True
            Try
                Dim selectedElements = _canvas.SelectedElements
                If selectedElements.Count <> 1 Then
                    lblQuickTitle.Text = If(selectedElements.Count = 0, "Template / Page", "Multiple elements selected")
                    ClearQuickControls()
                    SetQuickControlsEnabled(False)
                    Return
                End If

                Dim element = selectedElements(0)
                ' A single selection that is Nothing gets the generic title and the same cleared,
                ' disabled editors.
                If element Is Nothing Then
                    lblQuickTitle.Text = "Element"
                    ClearQuickControls()
                    SetQuickControlsEnabled(False)
                    Return
                End If

                ' Everything is enabled first, and the type branches below then disable what does
                ' not apply, so those branches must run after this line.
                SetQuickControlsEnabled(True)
                lblQuickTitle.Text = ElementTypeName(element) & " - " & ElementCaption(element)
                _txtQuickName.Text = If(element.Name, "")
                _cmbQuickBindTo.Text = GetElementExpression(element)

                SetNumericValue(_nudQuickX, element.Xmm)
                SetNumericValue(_nudQuickY, element.Ymm)
                SetNumericValue(_nudQuickWidth, element.WidthMm)
                SetNumericValue(_nudQuickHeight, element.HeightMm)

                _chkQuickVisible.Checked = element.Visible
                _chkQuickLocked.Checked = element.Locked

                ' SetTextStyleEditors keeps the font name and size editors enabled for barcodes while
                ' the bold, italic, underline and right-to-left boxes stay disabled. It goes by the
                ' element's type: this Visible flag reads False while the Quick tab is hidden.
                _btnQuickBarcodeSettings.Visible = TypeOf element Is BarcodeElement

                ' For text, every font, style and alignment editor is on. For a barcode, only the
                ' font name and size stay on, and alignment shows MiddleCenter, disabled. E.g. for
                ' a barcode with an empty font name, SetFontEditorValues first disables the font
                ' editors, then SetTextStyleEditors enables them again because the canvas's
                ' selected element is a barcode.
                If TypeOf element Is TextElement Then
                    Dim textElement As TextElement = CType(element, TextElement)
                    SetFontEditorValues(textElement.FontName, textElement.FontSizePt)
                    SelectComboItem(_cmbQuickAlign, textElement.TextAlign)
                    SetTextStyleEditors(True, textElement.Bold, textElement.Italic, textElement.Underline, textElement.RightToLeft)
                    _cmbQuickAlign.Enabled = True
                    lblQuickAlign.Enabled = True
                ElseIf TypeOf element Is BarcodeElement Then
                    Dim barcodeElement As BarcodeElement = CType(element, BarcodeElement)
                    SetFontEditorValues(barcodeElement.FontName, barcodeElement.FontSize)
                    SelectComboItem(_cmbQuickAlign, ContentAlignment.MiddleCenter)
                    SetTextStyleEditors(False, False, False, False, False)
                    _cmbQuickAlign.Enabled = False
                    lblQuickAlign.Enabled = False
                Else
                    SetFontEditorValues("", 8)
                    ' Elements other than text and barcode have no font. The editors show neutral
                    ' values and stay disabled, and SetTextStyleEditors keeps them disabled
                    ' because the element is not a barcode.
                    SelectComboItem(_cmbQuickAlign, ContentAlignment.MiddleLeft)
                    SetFontControlsEnabled(False)
                    SetTextStyleEditors(False, False, False, False, False)
                    _cmbQuickAlign.Enabled = False
                    lblQuickAlign.Enabled = False
                End If

                ' Only text and barcode elements have an expression, matching
                ' GetElementExpression, so the binding editors are disabled for every other
                ' element type.
                Dim canBindText As Boolean = TypeOf element Is TextElement OrElse TypeOf element Is BarcodeElement
                lblQuickBindTo.Enabled = canBindText
                _cmbQuickBindTo.Enabled = canBindText
                _btnQuickBindBrowse.Enabled = canBindText
            Finally
                _updatingQuickControls = False
            End Try
        End Sub

        ''' <summary>
        ''' Resets every editor to a neutral value. SetFontEditorValues("", 8) still selects Arial
        ''' in the font combo but disables the font editors, and the barcode settings button is
        ''' hidden.
        ''' </summary>
        Private Sub ClearQuickControls()
            _txtQuickName.Text = ""
            _cmbQuickBindTo.Text = ""
            SetNumericValue(_nudQuickX, 0D)
            SetNumericValue(_nudQuickY, 0D)
            SetNumericValue(_nudQuickWidth, 0D)
            SetNumericValue(_nudQuickHeight, 0D)
            SetFontEditorValues("", 8)
            SelectComboItem(_cmbQuickAlign, ContentAlignment.MiddleLeft)
            _chkQuickBold.Checked = False
            _chkQuickItalic.Checked = False
            _chkQuickUnderline.Checked = False
            _chkQuickRightToLeft.Checked = False
            _chkQuickVisible.Checked = False
            _chkQuickLocked.Checked = False
            _btnQuickBarcodeSettings.Visible = False
        End Sub

        ''' <summary>
        ''' Null entries are skipped, so one missing control does not stop the loop. Labels are
        ''' switched along with their editors.
        ''' </summary>
        Private Sub SetQuickControlsEnabled(enabled As Boolean)
            For Each ctrl As Control In New Control() {
                _txtQuickName, _cmbQuickBindTo, _btnQuickBindBrowse, _btnQuickBarcodeSettings,
                _nudQuickX, _nudQuickY, _nudQuickWidth, _nudQuickHeight,
                _cmbQuickFont, _nudQuickFontSize, _cmbQuickAlign,
                _chkQuickBold, _chkQuickItalic, _chkQuickUnderline, _chkQuickRightToLeft,
                _chkQuickVisible, _chkQuickLocked
            }
                If ctrl IsNot Nothing Then ctrl.Enabled = enabled
            Next

            For Each lbl As Control In New Control() {lblQuickName, lblQuickBindTo, lblQuickX, lblQuickY, lblQuickWidth, lblQuickHeight, lblQuickFont, lblQuickFontSize, lblQuickAlign}
                If lbl IsNot Nothing Then lbl.Enabled = enabled
            Next
        End Sub

        Private Sub SetFontControlsEnabled(enabled As Boolean)
            lblQuickFont.Enabled = enabled
            _cmbQuickFont.Enabled = enabled
            lblQuickFontSize.Enabled = enabled
            _nudQuickFontSize.Enabled = enabled
        End Sub

        ''' <summary>
        ''' The font name and size editors stay enabled for a barcode selection even when enabled is
        ''' False, while the four style boxes follow enabled alone. The check states are written
        ''' whether or not the boxes are enabled.
        ''' </summary>
        Private Sub SetTextStyleEditors(enabled As Boolean, bold As Boolean, italic As Boolean, underline As Boolean, rightToLeft As Boolean)
            SetFontControlsEnabled(enabled OrElse TypeOf _canvas.SelectedElement Is BarcodeElement)
            _chkQuickBold.Enabled = enabled
            _chkQuickItalic.Enabled = enabled
            _chkQuickUnderline.Enabled = enabled
            _chkQuickRightToLeft.Enabled = enabled
            _chkQuickBold.Checked = bold
            _chkQuickItalic.Checked = italic
            _chkQuickUnderline.Checked = underline
            _chkQuickRightToLeft.Checked = rightToLeft
        End Sub

        ''' <summary>
        ''' The size is raised to at least 1, and SetNumericValue then clamps it to the editor's
        ''' range, e.g. 0 becomes 1. Enablement here depends only on the font name not being blank,
        ''' and a later SetTextStyleEditors call can override it.
        ''' </summary>
        Private Sub SetFontEditorValues(fontName As String, fontSize As Single)
            SelectFontName(fontName)
            SetNumericValue(_nudQuickFontSize, CDec(Math.Max(1.0F, fontSize)))
            Dim hasFont As Boolean = Not String.IsNullOrWhiteSpace(fontName)
            SetFontControlsEnabled(hasFont)
        End Sub

        ''' <summary>
        ''' A blank name shows Arial. A name not yet in the list, e.g. one not installed on this
        ''' machine, is appended at the end outside the sorted order and stays there for later
        ''' selections. The lookup runs first, so the same name is never added twice.
        ''' </summary>
        Private Sub SelectFontName(fontName As String)
            If _cmbQuickFont Is Nothing Then Return

            Dim targetFont As String = If(String.IsNullOrWhiteSpace(fontName), "Arial", fontName.Trim())
            Dim index As Integer = FindComboItemIndex(_cmbQuickFont, targetFont)

            If index < 0 Then
                _cmbQuickFont.Items.Add(targetFont)
                index = _cmbQuickFont.Items.Count - 1
            End If

            _cmbQuickFont.SelectedIndex = index
        End Sub

        ''' <summary>
        ''' Scans the items in order, comparing each item's current-culture text with the value and
        ''' ignoring case. Returns -1 when nothing matches or when the combo is Nothing.
        ''' </summary>
        Private Shared Function FindComboItemIndex(combo As ComboBox, value As String) As Integer
            If combo Is Nothing Then Return -1
            For i As Integer = 0 To combo.Items.Count - 1
                If String.Equals(Convert.ToString(combo.Items(i), Globalization.CultureInfo.CurrentCulture), value, StringComparison.CurrentCultureIgnoreCase) Then
                    Return i
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Matching uses Object.Equals, so an item must have the same type and value, e.g. a boxed
        ''' ContentAlignment. With no match the selection is cleared and the value's text is written
        ''' into the combo instead.
        ''' </summary>
        Private Shared Sub SelectComboItem(combo As ComboBox, value As Object)
            If combo Is Nothing Then Return

            For i As Integer = 0 To combo.Items.Count - 1
                If Object.Equals(combo.Items(i), value) Then
                    combo.SelectedIndex = i
                    Return
                End If
            Next

            combo.SelectedIndex = -1
            combo.Text = If(value Is Nothing, "", Convert.ToString(value, Globalization.CultureInfo.CurrentCulture))
        End Sub

        ''' <summary>
        ''' Clamps the value to the editor's range, then rounds away from zero to the editor's
        ''' DecimalPlaces, e.g. with one decimal place 12.25 becomes 12.3, and with a Maximum of 100
        ''' a value of 250 becomes 100. Clamping first avoids the exception NumericUpDown raises for
        ''' an out-of-range Value.
        ''' </summary>
        Private Shared Sub SetNumericValue(editor As NumericUpDown, value As Decimal)
            If editor Is Nothing Then Return
            Dim v As Decimal = Math.Max(editor.Minimum, Math.Min(editor.Maximum, value))
            editor.Value = Math.Round(v, editor.DecimalPlaces, MidpointRounding.AwayFromZero)
        End Sub

        ''' <summary>
        ''' Text elements return TextExpression and barcode elements return ValueExpression. Any
        ''' other element type returns an empty string.
        ''' </summary>
        Private Shared Function GetElementExpression(element As LabelElement) As String
            If TypeOf element Is TextElement Then
                Return CType(element, TextElement).TextExpression
            ElseIf TypeOf element Is BarcodeElement Then
                Return CType(element, BarcodeElement).ValueExpression
            End If
            Return ""
        End Function

#End Region


    End Class
End Namespace
