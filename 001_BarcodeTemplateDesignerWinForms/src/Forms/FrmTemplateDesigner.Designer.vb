Namespace Forms
Partial Class FrmTemplateDesigner
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Dim LabelData1 As BarcodeTemplate.Core.Data.LabelData = New BarcodeTemplate.Core.Data.LabelData()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FrmTemplateDesigner))
        _canvas = New Controls.LabelDesignerCanvas()
        canvasContextMenu = New ContextMenuStrip(components)
        mnuCanvasCopy = New ToolStripMenuItem()
        mnuCanvasPaste = New ToolStripMenuItem()
        mnuCanvasDuplicate = New ToolStripMenuItem()
        mnuCanvasDelete = New ToolStripMenuItem()
        mnuCanvasSepClipboard = New ToolStripSeparator()
        mnuCanvasForward = New ToolStripMenuItem()
        mnuCanvasBackward = New ToolStripMenuItem()
        mnuCanvasSepArrange = New ToolStripSeparator()
        mnuCanvasLock = New ToolStripMenuItem()
        mnuCanvasVisible = New ToolStripMenuItem()
        mnuCanvasSepTools = New ToolStripSeparator()
        mnuCanvasTemplateSettings = New ToolStripMenuItem()
        splitWorkspace = New SplitContainer()
        toolboxPanel = New Panel()
        toolboxButtons = New TableLayoutPanel()
        _btnToolText = New Button()
        _btnToolProductName = New Button()
        _btnToolPrice = New Button()
        _btnToolBarcode = New Button()
        _btnToolQr = New Button()
        _btnToolImage = New Button()
        _btnToolRectangle = New Button()
        _btnToolLine = New Button()
        _btnToolBorder = New Button()
        lblToolboxTitle = New Label()
        _propertyGrid = New PropertyGrid()
        quickScrollPanel = New Panel()
        quickPanel = New TableLayoutPanel()
        lblQuickTitle = New Label()
        lblQuickName = New Label()
        _txtQuickName = New TextBox()
        lblQuickBindTo = New Label()
        quickBindPanel = New TableLayoutPanel()
        _cmbQuickBindTo = New ComboBox()
        _btnQuickBindBrowse = New Button()
        _btnQuickBarcodeSettings = New Button()
        lblQuickX = New Label()
        _nudQuickX = New NumericUpDown()
        lblQuickY = New Label()
        _nudQuickY = New NumericUpDown()
        lblQuickWidth = New Label()
        _nudQuickWidth = New NumericUpDown()
        lblQuickHeight = New Label()
        _nudQuickHeight = New NumericUpDown()
        lblQuickFont = New Label()
        _cmbQuickFont = New ComboBox()
        lblQuickFontSize = New Label()
        _nudQuickFontSize = New NumericUpDown()
        lblQuickAlign = New Label()
        _cmbQuickAlign = New ComboBox()
        _chkQuickBold = New CheckBox()
        _chkQuickItalic = New CheckBox()
        _chkQuickUnderline = New CheckBox()
        _chkQuickRightToLeft = New CheckBox()
        _chkQuickVisible = New CheckBox()
        _chkQuickLocked = New CheckBox()
        lblQuickHelp = New Label()
        validationPanel = New TableLayoutPanel()
        lblValidationHelp = New Label()
        _btnRunValidation = New Button()
        _validationList = New ListBox()
        presetsPanel = New TableLayoutPanel()
        lblPresetsHelp = New Label()
        _lstPresets = New ListBox()
        _btnApplyPreset = New Button()
        _zoomCombo = New ToolStripComboBox()
        _btnGrid = New ToolStripButton()
        _btnSnap = New ToolStripButton()
        _lblStatus = New ToolStripStatusLabel()
        _lblSelection = New ToolStripStatusLabel()
        _layerList = New Controls.SafeListView()
        columnLayerIndex = DirectCast(New ColumnHeader(), ColumnHeader)
        columnLayerName = DirectCast(New ColumnHeader(), ColumnHeader)
        columnLayerType = DirectCast(New ColumnHeader(), ColumnHeader)
        columnLayerX = DirectCast(New ColumnHeader(), ColumnHeader)
        columnLayerY = DirectCast(New ColumnHeader(), ColumnHeader)
        columnLayerW = DirectCast(New ColumnHeader(), ColumnHeader)
        columnLayerH = DirectCast(New ColumnHeader(), ColumnHeader)
        columnLayerLock = DirectCast(New ColumnHeader(), ColumnHeader)
        layerContextMenu = New ContextMenuStrip(components)
        mnuLayerRename = New ToolStripMenuItem()
        mnuLayerUp = New ToolStripMenuItem()
        mnuLayerDown = New ToolStripMenuItem()
        mnuLayerTop = New ToolStripMenuItem()
        mnuLayerBottom = New ToolStripMenuItem()
        mnuLayerSepArrange = New ToolStripSeparator()
        mnuLayerLock = New ToolStripMenuItem()
        mnuLayerVisible = New ToolStripMenuItem()
        mnuLayerDelete = New ToolStripMenuItem()
        layerToolbar = New ToolStrip()
        _btnLayerUp = New ToolStripButton()
        _btnLayerDown = New ToolStripButton()
        _btnLayerTop = New ToolStripButton()
        _btnLayerBottom = New ToolStripButton()
        _btnLayerRename = New ToolStripButton()
        _btnLayerLock = New ToolStripButton()
        _btnLayerVisible = New ToolStripButton()
        _btnLayerDelete = New ToolStripButton()
        _txtSampleBarcode = New TextBox()
        _txtSampleProduct = New TextBox()
        _txtSamplePrice = New TextBox()
        _txtSampleCurrency = New TextBox()
        samplePresetPanel = New TableLayoutPanel()
        lblSamplePreset = New Label()
        _cmbSamplePreset = New ComboBox()
        _btnApplySamplePreset = New Button()
        _btnUndo = New ToolStripButton()
        _btnRedo = New ToolStripButton()
        _btnCopy = New ToolStripButton()
        _btnPaste = New ToolStripButton()
        _btnDuplicate = New ToolStripButton()
        _btnDelete = New ToolStripButton()
        _btnBackward = New ToolStripButton()
        _btnForward = New ToolStripButton()
        _btnToggleLock = New ToolStripButton()
        _btnToggleVisible = New ToolStripButton()
        _alignMenu = New ToolStripDropDownButton()
        mnuAlignLeft = New ToolStripMenuItem()
        mnuAlignRight = New ToolStripMenuItem()
        mnuAlignTop = New ToolStripMenuItem()
        mnuAlignBottom = New ToolStripMenuItem()
        sepAlignEdge = New ToolStripSeparator()
        mnuAlignHorizontalCenter = New ToolStripMenuItem()
        mnuAlignVerticalCenter = New ToolStripMenuItem()
        sepAlignCenter = New ToolStripSeparator()
        mnuSameWidth = New ToolStripMenuItem()
        mnuSameHeight = New ToolStripMenuItem()
        _distributeMenu = New ToolStripDropDownButton()
        mnuDistributeHorizontal = New ToolStripMenuItem()
        mnuDistributeVertical = New ToolStripMenuItem()
        toolbarMain = New ToolStrip()
        btnNew = New ToolStripButton()
        btnOpen = New ToolStripButton()
        btnSave = New ToolStripButton()
        btnSaveAs = New ToolStripButton()
        _btnRecovery = New ToolStripButton()
        sepRecovery = New ToolStripSeparator()
        _btnSqlTemplates = New ToolStripButton()
        _btnItemLookup = New ToolStripButton()
        _btnTemplateSettings = New ToolStripButton()
        sepFile = New ToolStripSeparator()
        sepHistory = New ToolStripSeparator()
        btnAddText = New ToolStripButton()
        btnAddBarcode = New ToolStripButton()
        btnAddImage = New ToolStripButton()
        btnAddRect = New ToolStripButton()
        btnAddLine = New ToolStripButton()
        sepAdd = New ToolStripSeparator()
        sepClipboard = New ToolStripSeparator()
        sepArrange = New ToolStripSeparator()
        lblZoom = New ToolStripLabel()
        sepView = New ToolStripSeparator()
        btnValidate = New ToolStripButton()
        _btnPreflight = New ToolStripButton()
        _btnScannerQa = New ToolStripButton()
        _btnPrinterDiagnostics = New ToolStripButton()
        btnPrintForm = New ToolStripButton()
        _btnBatchPrint = New ToolStripButton()
        _btnCalibration = New ToolStripButton()
        splitMain = New SplitContainer()
        tabsSide = New TabControl()
        tabProperties = New TabPage()
        tabAdvanced = New TabPage()
        tabLayers = New TabPage()
        pnlLayers = New Panel()
        lblLayerHelp = New Label()
        tabSampleData = New TabPage()
        sampleDataPanel = New TableLayoutPanel()
        lblSampleBarcode = New Label()
        lblSampleProduct = New Label()
        lblSamplePrice = New Label()
        lblSampleCurrency = New Label()
        lblSampleNote = New Label()
        tabValidation = New TabPage()
        tabPresets = New TabPage()
        statusMain = New StatusStrip()
        canvasContextMenu.SuspendLayout()
        CType(splitWorkspace, ComponentModel.ISupportInitialize).BeginInit()
        splitWorkspace.Panel1.SuspendLayout()
        splitWorkspace.Panel2.SuspendLayout()
        splitWorkspace.SuspendLayout()
        toolboxPanel.SuspendLayout()
        toolboxButtons.SuspendLayout()
        quickScrollPanel.SuspendLayout()
        quickPanel.SuspendLayout()
        quickBindPanel.SuspendLayout()
        CType(_nudQuickX, ComponentModel.ISupportInitialize).BeginInit()
        CType(_nudQuickY, ComponentModel.ISupportInitialize).BeginInit()
        CType(_nudQuickWidth, ComponentModel.ISupportInitialize).BeginInit()
        CType(_nudQuickHeight, ComponentModel.ISupportInitialize).BeginInit()
        CType(_nudQuickFontSize, ComponentModel.ISupportInitialize).BeginInit()
        validationPanel.SuspendLayout()
        presetsPanel.SuspendLayout()
        layerContextMenu.SuspendLayout()
        layerToolbar.SuspendLayout()
        samplePresetPanel.SuspendLayout()
        toolbarMain.SuspendLayout()
        CType(splitMain, ComponentModel.ISupportInitialize).BeginInit()
        splitMain.Panel1.SuspendLayout()
        splitMain.Panel2.SuspendLayout()
        splitMain.SuspendLayout()
        tabsSide.SuspendLayout()
        tabProperties.SuspendLayout()
        tabAdvanced.SuspendLayout()
        tabLayers.SuspendLayout()
        pnlLayers.SuspendLayout()
        tabSampleData.SuspendLayout()
        sampleDataPanel.SuspendLayout()
        tabValidation.SuspendLayout()
        tabPresets.SuspendLayout()
        statusMain.SuspendLayout()
        SuspendLayout()
        ' 
        ' _canvas
        ' 
        _canvas.AutoScroll = True
        _canvas.BackColor = Color.FromArgb(CByte(240), CByte(240), CByte(240))
        _canvas.ContextMenuStrip = canvasContextMenu
        _canvas.Dock = DockStyle.Fill
        _canvas.GridSizeMm = CDec(1D)
        _canvas.GridVisible = True
        _canvas.Location = New Point(0, 0)
        _canvas.Name = "_canvas"
        LabelData1.Barcode = "123456789012"
        LabelData1.BatchNo = ""
        LabelData1.CompanyName = ""
        LabelData1.Currency = "BD"
        LabelData1.ExpDate = Nothing
        LabelData1.Extra = CType(resources.GetObject("LabelData1.Extra"), Dictionary(Of String, Object))
        LabelData1.ItemCode = "ITEM001"
        LabelData1.Price = 1.5D
        LabelData1.ProDate = Nothing
        LabelData1.ProductName = "Sample Product"
        LabelData1.ProductNameAr = ""
        LabelData1.Quantity = 1D
        LabelData1.Weight = 0D
        _canvas.SampleData = LabelData1
        _canvas.SelectedElement = Nothing
        _canvas.ShowElementNames = True
        _canvas.Size = New Size(801, 750)
        _canvas.SnapToGrid = True
        _canvas.TabIndex = 0
        _canvas.Template = Nothing
        _canvas.Zoom = 2F
        ' 
        ' canvasContextMenu
        ' 
        canvasContextMenu.Items.AddRange(New ToolStripItem() {mnuCanvasCopy, mnuCanvasPaste, mnuCanvasDuplicate, mnuCanvasDelete, mnuCanvasSepClipboard, mnuCanvasForward, mnuCanvasBackward, mnuCanvasSepArrange, mnuCanvasLock, mnuCanvasVisible, mnuCanvasSepTools, mnuCanvasTemplateSettings})
        canvasContextMenu.Name = "canvasContextMenu"
        canvasContextMenu.Size = New Size(169, 220)
        ' 
        ' mnuCanvasCopy
        ' 
        mnuCanvasCopy.Name = "mnuCanvasCopy"
        mnuCanvasCopy.Size = New Size(168, 22)
        mnuCanvasCopy.Text = "Copy"
        ' 
        ' mnuCanvasPaste
        ' 
        mnuCanvasPaste.Name = "mnuCanvasPaste"
        mnuCanvasPaste.Size = New Size(168, 22)
        mnuCanvasPaste.Text = "Paste"
        ' 
        ' mnuCanvasDuplicate
        ' 
        mnuCanvasDuplicate.Name = "mnuCanvasDuplicate"
        mnuCanvasDuplicate.Size = New Size(168, 22)
        mnuCanvasDuplicate.Text = "Duplicate"
        ' 
        ' mnuCanvasDelete
        ' 
        mnuCanvasDelete.Name = "mnuCanvasDelete"
        mnuCanvasDelete.Size = New Size(168, 22)
        mnuCanvasDelete.Text = "Delete"
        ' 
        ' mnuCanvasSepClipboard
        ' 
        mnuCanvasSepClipboard.Name = "mnuCanvasSepClipboard"
        mnuCanvasSepClipboard.Size = New Size(165, 6)
        ' 
        ' mnuCanvasForward
        ' 
        mnuCanvasForward.Name = "mnuCanvasForward"
        mnuCanvasForward.Size = New Size(168, 22)
        mnuCanvasForward.Text = "Bring Forward"
        ' 
        ' mnuCanvasBackward
        ' 
        mnuCanvasBackward.Name = "mnuCanvasBackward"
        mnuCanvasBackward.Size = New Size(168, 22)
        mnuCanvasBackward.Text = "Send Backward"
        ' 
        ' mnuCanvasSepArrange
        ' 
        mnuCanvasSepArrange.Name = "mnuCanvasSepArrange"
        mnuCanvasSepArrange.Size = New Size(165, 6)
        ' 
        ' mnuCanvasLock
        ' 
        mnuCanvasLock.Name = "mnuCanvasLock"
        mnuCanvasLock.Size = New Size(168, 22)
        mnuCanvasLock.Text = "Lock / Unlock"
        ' 
        ' mnuCanvasVisible
        ' 
        mnuCanvasVisible.Name = "mnuCanvasVisible"
        mnuCanvasVisible.Size = New Size(168, 22)
        mnuCanvasVisible.Text = "Show / Hide"
        ' 
        ' mnuCanvasSepTools
        ' 
        mnuCanvasSepTools.Name = "mnuCanvasSepTools"
        mnuCanvasSepTools.Size = New Size(165, 6)
        ' 
        ' mnuCanvasTemplateSettings
        ' 
        mnuCanvasTemplateSettings.Name = "mnuCanvasTemplateSettings"
        mnuCanvasTemplateSettings.Size = New Size(168, 22)
        mnuCanvasTemplateSettings.Text = "Template Settings"
        ' 
        ' splitWorkspace
        ' 
        splitWorkspace.Dock = DockStyle.Fill
        splitWorkspace.FixedPanel = FixedPanel.Panel1
        splitWorkspace.Location = New Point(0, 0)
        splitWorkspace.Name = "splitWorkspace"
        ' 
        ' splitWorkspace.Panel1
        ' 
        splitWorkspace.Panel1.Controls.Add(toolboxPanel)
        splitWorkspace.Panel1MinSize = 130
        ' 
        ' splitWorkspace.Panel2
        ' 
        splitWorkspace.Panel2.Controls.Add(_canvas)
        splitWorkspace.Panel2MinSize = 300
        splitWorkspace.Size = New Size(960, 750)
        splitWorkspace.SplitterDistance = 155
        splitWorkspace.TabIndex = 0
        ' 
        ' toolboxPanel
        ' 
        toolboxPanel.BackColor = SystemColors.ControlLightLight
        toolboxPanel.Controls.Add(toolboxButtons)
        toolboxPanel.Controls.Add(lblToolboxTitle)
        toolboxPanel.Dock = DockStyle.Fill
        toolboxPanel.Location = New Point(0, 0)
        toolboxPanel.Name = "toolboxPanel"
        toolboxPanel.Padding = New Padding(8)
        toolboxPanel.Size = New Size(155, 750)
        toolboxPanel.TabIndex = 0
        ' 
        ' toolboxButtons
        ' 
        toolboxButtons.ColumnCount = 1
        toolboxButtons.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        toolboxButtons.Controls.Add(_btnToolText, 0, 0)
        toolboxButtons.Controls.Add(_btnToolProductName, 0, 1)
        toolboxButtons.Controls.Add(_btnToolPrice, 0, 2)
        toolboxButtons.Controls.Add(_btnToolBarcode, 0, 3)
        toolboxButtons.Controls.Add(_btnToolQr, 0, 4)
        toolboxButtons.Controls.Add(_btnToolImage, 0, 5)
        toolboxButtons.Controls.Add(_btnToolRectangle, 0, 6)
        toolboxButtons.Controls.Add(_btnToolLine, 0, 7)
        toolboxButtons.Controls.Add(_btnToolBorder, 0, 8)
        toolboxButtons.Dock = DockStyle.Top
        toolboxButtons.Location = New Point(8, 36)
        toolboxButtons.Name = "toolboxButtons"
        toolboxButtons.RowCount = 9
        toolboxButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        toolboxButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        toolboxButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        toolboxButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        toolboxButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        toolboxButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        toolboxButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        toolboxButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        toolboxButtons.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        toolboxButtons.Size = New Size(139, 306)
        toolboxButtons.TabIndex = 1
        ' 
        ' _btnToolText
        ' 
        _btnToolText.Dock = DockStyle.Fill
        _btnToolText.Location = New Point(3, 3)
        _btnToolText.Name = "_btnToolText"
        _btnToolText.Size = New Size(133, 28)
        _btnToolText.TabIndex = 0
        _btnToolText.Text = "Text"
        _btnToolText.UseVisualStyleBackColor = True
        ' 
        ' _btnToolProductName
        ' 
        _btnToolProductName.Dock = DockStyle.Fill
        _btnToolProductName.Location = New Point(3, 37)
        _btnToolProductName.Name = "_btnToolProductName"
        _btnToolProductName.Size = New Size(133, 28)
        _btnToolProductName.TabIndex = 1
        _btnToolProductName.Text = "Product Name"
        _btnToolProductName.UseVisualStyleBackColor = True
        ' 
        ' _btnToolPrice
        ' 
        _btnToolPrice.Dock = DockStyle.Fill
        _btnToolPrice.Location = New Point(3, 71)
        _btnToolPrice.Name = "_btnToolPrice"
        _btnToolPrice.Size = New Size(133, 28)
        _btnToolPrice.TabIndex = 2
        _btnToolPrice.Text = "Price"
        _btnToolPrice.UseVisualStyleBackColor = True
        ' 
        ' _btnToolBarcode
        ' 
        _btnToolBarcode.Dock = DockStyle.Fill
        _btnToolBarcode.Location = New Point(3, 105)
        _btnToolBarcode.Name = "_btnToolBarcode"
        _btnToolBarcode.Size = New Size(133, 28)
        _btnToolBarcode.TabIndex = 3
        _btnToolBarcode.Text = "Barcode"
        _btnToolBarcode.UseVisualStyleBackColor = True
        ' 
        ' _btnToolQr
        ' 
        _btnToolQr.Dock = DockStyle.Fill
        _btnToolQr.Location = New Point(3, 139)
        _btnToolQr.Name = "_btnToolQr"
        _btnToolQr.Size = New Size(133, 28)
        _btnToolQr.TabIndex = 4
        _btnToolQr.Text = "QR Code"
        _btnToolQr.UseVisualStyleBackColor = True
        ' 
        ' _btnToolImage
        ' 
        _btnToolImage.Dock = DockStyle.Fill
        _btnToolImage.Location = New Point(3, 173)
        _btnToolImage.Name = "_btnToolImage"
        _btnToolImage.Size = New Size(133, 28)
        _btnToolImage.TabIndex = 5
        _btnToolImage.Text = "Image"
        _btnToolImage.UseVisualStyleBackColor = True
        ' 
        ' _btnToolRectangle
        ' 
        _btnToolRectangle.Dock = DockStyle.Fill
        _btnToolRectangle.Location = New Point(3, 207)
        _btnToolRectangle.Name = "_btnToolRectangle"
        _btnToolRectangle.Size = New Size(133, 28)
        _btnToolRectangle.TabIndex = 6
        _btnToolRectangle.Text = "Rectangle"
        _btnToolRectangle.UseVisualStyleBackColor = True
        ' 
        ' _btnToolLine
        ' 
        _btnToolLine.Dock = DockStyle.Fill
        _btnToolLine.Location = New Point(3, 241)
        _btnToolLine.Name = "_btnToolLine"
        _btnToolLine.Size = New Size(133, 28)
        _btnToolLine.TabIndex = 7
        _btnToolLine.Text = "Line"
        _btnToolLine.UseVisualStyleBackColor = True
        ' 
        ' _btnToolBorder
        ' 
        _btnToolBorder.Dock = DockStyle.Fill
        _btnToolBorder.Location = New Point(3, 275)
        _btnToolBorder.Name = "_btnToolBorder"
        _btnToolBorder.Size = New Size(133, 28)
        _btnToolBorder.TabIndex = 8
        _btnToolBorder.Text = "Border"
        _btnToolBorder.UseVisualStyleBackColor = True
        ' 
        ' lblToolboxTitle
        ' 
        lblToolboxTitle.Dock = DockStyle.Top
        lblToolboxTitle.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        lblToolboxTitle.Location = New Point(8, 8)
        lblToolboxTitle.Name = "lblToolboxTitle"
        lblToolboxTitle.Size = New Size(139, 28)
        lblToolboxTitle.TabIndex = 0
        lblToolboxTitle.Text = "Toolbox"
        lblToolboxTitle.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' _propertyGrid
        ' 
        _propertyGrid.Dock = DockStyle.Fill
        _propertyGrid.Location = New Point(3, 3)
        _propertyGrid.Name = "_propertyGrid"
        _propertyGrid.Size = New Size(382, 718)
        _propertyGrid.TabIndex = 0
        ' 
        ' quickScrollPanel
        ' 
        quickScrollPanel.AutoScroll = True
        quickScrollPanel.Controls.Add(quickPanel)
        quickScrollPanel.Dock = DockStyle.Fill
        quickScrollPanel.Location = New Point(3, 3)
        quickScrollPanel.Name = "quickScrollPanel"
        quickScrollPanel.Size = New Size(382, 718)
        quickScrollPanel.TabIndex = 0
        ' 
        ' quickPanel
        ' 
        quickPanel.AutoSize = True
        quickPanel.AutoSizeMode = AutoSizeMode.GrowAndShrink
        quickPanel.ColumnCount = 2
        quickPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 92F))
        quickPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        quickPanel.Controls.Add(lblQuickTitle, 0, 0)
        quickPanel.Controls.Add(lblQuickName, 0, 1)
        quickPanel.Controls.Add(_txtQuickName, 1, 1)
        quickPanel.Controls.Add(lblQuickBindTo, 0, 2)
        quickPanel.Controls.Add(quickBindPanel, 1, 2)
        quickPanel.Controls.Add(_btnQuickBarcodeSettings, 1, 3)
        quickPanel.Controls.Add(lblQuickX, 0, 4)
        quickPanel.Controls.Add(_nudQuickX, 1, 4)
        quickPanel.Controls.Add(lblQuickY, 0, 5)
        quickPanel.Controls.Add(_nudQuickY, 1, 5)
        quickPanel.Controls.Add(lblQuickWidth, 0, 6)
        quickPanel.Controls.Add(_nudQuickWidth, 1, 6)
        quickPanel.Controls.Add(lblQuickHeight, 0, 7)
        quickPanel.Controls.Add(_nudQuickHeight, 1, 7)
        quickPanel.Controls.Add(lblQuickFont, 0, 8)
        quickPanel.Controls.Add(_cmbQuickFont, 1, 8)
        quickPanel.Controls.Add(lblQuickFontSize, 0, 9)
        quickPanel.Controls.Add(_nudQuickFontSize, 1, 9)
        quickPanel.Controls.Add(lblQuickAlign, 0, 10)
        quickPanel.Controls.Add(_cmbQuickAlign, 1, 10)
        quickPanel.Controls.Add(_chkQuickBold, 1, 11)
        quickPanel.Controls.Add(_chkQuickItalic, 1, 12)
        quickPanel.Controls.Add(_chkQuickUnderline, 1, 13)
        quickPanel.Controls.Add(_chkQuickRightToLeft, 1, 14)
        quickPanel.Controls.Add(_chkQuickVisible, 1, 15)
        quickPanel.Controls.Add(_chkQuickLocked, 1, 16)
        quickPanel.Controls.Add(lblQuickHelp, 0, 17)
        quickPanel.Dock = DockStyle.Top
        quickPanel.Location = New Point(0, 0)
        quickPanel.Name = "quickPanel"
        quickPanel.Padding = New Padding(12, 14, 12, 12)
        quickPanel.RowCount = 18
        quickPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 31F))
        quickPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        quickPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        quickPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        quickPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        quickPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        quickPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        quickPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        quickPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        quickPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        quickPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        quickPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        quickPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        quickPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        quickPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        quickPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        quickPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        quickPanel.RowStyles.Add(New RowStyle())
        quickPanel.Size = New Size(382, 566)
        quickPanel.TabIndex = 0
        ' 
        ' lblQuickTitle
        ' 
        lblQuickTitle.AutoSize = True
        quickPanel.SetColumnSpan(lblQuickTitle, 2)
        lblQuickTitle.Dock = DockStyle.Fill
        lblQuickTitle.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        lblQuickTitle.Location = New Point(15, 14)
        lblQuickTitle.Name = "lblQuickTitle"
        lblQuickTitle.Size = New Size(352, 31)
        lblQuickTitle.TabIndex = 0
        lblQuickTitle.Text = "Element"
        lblQuickTitle.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' lblQuickName
        ' 
        lblQuickName.Dock = DockStyle.Fill
        lblQuickName.Location = New Point(15, 45)
        lblQuickName.Name = "lblQuickName"
        lblQuickName.Size = New Size(86, 30)
        lblQuickName.TabIndex = 1
        lblQuickName.Text = "Name"
        lblQuickName.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' _txtQuickName
        ' 
        _txtQuickName.Dock = DockStyle.Fill
        _txtQuickName.Location = New Point(107, 48)
        _txtQuickName.Name = "_txtQuickName"
        _txtQuickName.Size = New Size(260, 20)
        _txtQuickName.TabIndex = 2
        ' 
        ' lblQuickBindTo
        ' 
        lblQuickBindTo.Dock = DockStyle.Fill
        lblQuickBindTo.Location = New Point(15, 75)
        lblQuickBindTo.Name = "lblQuickBindTo"
        lblQuickBindTo.Size = New Size(86, 30)
        lblQuickBindTo.TabIndex = 3
        lblQuickBindTo.Text = "Bind To"
        lblQuickBindTo.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' quickBindPanel
        ' 
        quickBindPanel.ColumnCount = 2
        quickBindPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        quickBindPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 38F))
        quickBindPanel.Controls.Add(_cmbQuickBindTo, 0, 0)
        quickBindPanel.Controls.Add(_btnQuickBindBrowse, 1, 0)
        quickBindPanel.Dock = DockStyle.Fill
        quickBindPanel.Location = New Point(104, 75)
        quickBindPanel.Margin = New Padding(0)
        quickBindPanel.Name = "quickBindPanel"
        quickBindPanel.RowCount = 1
        quickBindPanel.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        quickBindPanel.Size = New Size(266, 30)
        quickBindPanel.TabIndex = 4
        ' 
        ' _cmbQuickBindTo
        ' 
        _cmbQuickBindTo.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        _cmbQuickBindTo.AutoCompleteSource = AutoCompleteSource.ListItems
        _cmbQuickBindTo.Dock = DockStyle.Fill
        _cmbQuickBindTo.FormattingEnabled = True
        _cmbQuickBindTo.Location = New Point(3, 3)
        _cmbQuickBindTo.Name = "_cmbQuickBindTo"
        _cmbQuickBindTo.Size = New Size(222, 21)
        _cmbQuickBindTo.TabIndex = 0
        ' 
        ' _btnQuickBindBrowse
        ' 
        _btnQuickBindBrowse.Dock = DockStyle.Fill
        _btnQuickBindBrowse.Location = New Point(231, 3)
        _btnQuickBindBrowse.Name = "_btnQuickBindBrowse"
        _btnQuickBindBrowse.Size = New Size(32, 24)
        _btnQuickBindBrowse.TabIndex = 1
        _btnQuickBindBrowse.Text = "..."
        _btnQuickBindBrowse.UseVisualStyleBackColor = True
        ' 
        ' _btnQuickBarcodeSettings
        ' 
        _btnQuickBarcodeSettings.Dock = DockStyle.Fill
        _btnQuickBarcodeSettings.Location = New Point(107, 108)
        _btnQuickBarcodeSettings.Name = "_btnQuickBarcodeSettings"
        _btnQuickBarcodeSettings.Size = New Size(260, 28)
        _btnQuickBarcodeSettings.TabIndex = 5
        _btnQuickBarcodeSettings.Text = "Barcode Settings..."
        _btnQuickBarcodeSettings.UseVisualStyleBackColor = True
        ' 
        ' lblQuickX
        ' 
        lblQuickX.Dock = DockStyle.Fill
        lblQuickX.Location = New Point(15, 139)
        lblQuickX.Name = "lblQuickX"
        lblQuickX.Size = New Size(86, 30)
        lblQuickX.TabIndex = 6
        lblQuickX.Text = "X mm"
        lblQuickX.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' _nudQuickX
        ' 
        _nudQuickX.DecimalPlaces = 2
        _nudQuickX.Dock = DockStyle.Fill
        _nudQuickX.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        _nudQuickX.Location = New Point(107, 142)
        _nudQuickX.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        _nudQuickX.Name = "_nudQuickX"
        _nudQuickX.Size = New Size(260, 20)
        _nudQuickX.TabIndex = 7
        ' 
        ' lblQuickY
        ' 
        lblQuickY.Dock = DockStyle.Fill
        lblQuickY.Location = New Point(15, 169)
        lblQuickY.Name = "lblQuickY"
        lblQuickY.Size = New Size(86, 30)
        lblQuickY.TabIndex = 8
        lblQuickY.Text = "Y mm"
        lblQuickY.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' _nudQuickY
        ' 
        _nudQuickY.DecimalPlaces = 2
        _nudQuickY.Dock = DockStyle.Fill
        _nudQuickY.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        _nudQuickY.Location = New Point(107, 172)
        _nudQuickY.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        _nudQuickY.Name = "_nudQuickY"
        _nudQuickY.Size = New Size(260, 20)
        _nudQuickY.TabIndex = 9
        ' 
        ' lblQuickWidth
        ' 
        lblQuickWidth.Dock = DockStyle.Fill
        lblQuickWidth.Location = New Point(15, 199)
        lblQuickWidth.Name = "lblQuickWidth"
        lblQuickWidth.Size = New Size(86, 30)
        lblQuickWidth.TabIndex = 10
        lblQuickWidth.Text = "Width mm"
        lblQuickWidth.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' _nudQuickWidth
        ' 
        _nudQuickWidth.DecimalPlaces = 2
        _nudQuickWidth.Dock = DockStyle.Fill
        _nudQuickWidth.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        _nudQuickWidth.Location = New Point(107, 202)
        _nudQuickWidth.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        _nudQuickWidth.Name = "_nudQuickWidth"
        _nudQuickWidth.Size = New Size(260, 20)
        _nudQuickWidth.TabIndex = 11
        ' 
        ' lblQuickHeight
        ' 
        lblQuickHeight.Dock = DockStyle.Fill
        lblQuickHeight.Location = New Point(15, 229)
        lblQuickHeight.Name = "lblQuickHeight"
        lblQuickHeight.Size = New Size(86, 30)
        lblQuickHeight.TabIndex = 12
        lblQuickHeight.Text = "Height mm"
        lblQuickHeight.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' _nudQuickHeight
        ' 
        _nudQuickHeight.DecimalPlaces = 2
        _nudQuickHeight.Dock = DockStyle.Fill
        _nudQuickHeight.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        _nudQuickHeight.Location = New Point(107, 232)
        _nudQuickHeight.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        _nudQuickHeight.Name = "_nudQuickHeight"
        _nudQuickHeight.Size = New Size(260, 20)
        _nudQuickHeight.TabIndex = 13
        ' 
        ' lblQuickFont
        ' 
        lblQuickFont.Dock = DockStyle.Fill
        lblQuickFont.Location = New Point(15, 259)
        lblQuickFont.Name = "lblQuickFont"
        lblQuickFont.Size = New Size(86, 30)
        lblQuickFont.TabIndex = 14
        lblQuickFont.Text = "Font"
        lblQuickFont.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' _cmbQuickFont
        ' 
        _cmbQuickFont.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        _cmbQuickFont.AutoCompleteSource = AutoCompleteSource.ListItems
        _cmbQuickFont.Dock = DockStyle.Fill
        _cmbQuickFont.DropDownStyle = ComboBoxStyle.DropDownList
        _cmbQuickFont.FormattingEnabled = True
        _cmbQuickFont.Location = New Point(107, 262)
        _cmbQuickFont.Name = "_cmbQuickFont"
        _cmbQuickFont.Size = New Size(260, 21)
        _cmbQuickFont.TabIndex = 15
        ' 
        ' lblQuickFontSize
        ' 
        lblQuickFontSize.Dock = DockStyle.Fill
        lblQuickFontSize.Location = New Point(15, 289)
        lblQuickFontSize.Name = "lblQuickFontSize"
        lblQuickFontSize.Size = New Size(86, 30)
        lblQuickFontSize.TabIndex = 16
        lblQuickFontSize.Text = "Font Size"
        lblQuickFontSize.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' _nudQuickFontSize
        ' 
        _nudQuickFontSize.DecimalPlaces = 1
        _nudQuickFontSize.Dock = DockStyle.Fill
        _nudQuickFontSize.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        _nudQuickFontSize.Location = New Point(107, 292)
        _nudQuickFontSize.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
        _nudQuickFontSize.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        _nudQuickFontSize.Name = "_nudQuickFontSize"
        _nudQuickFontSize.Size = New Size(260, 20)
        _nudQuickFontSize.TabIndex = 17
        _nudQuickFontSize.Value = New Decimal(New Integer() {8, 0, 0, 0})
        ' 
        ' lblQuickAlign
        ' 
        lblQuickAlign.Dock = DockStyle.Fill
        lblQuickAlign.Location = New Point(15, 319)
        lblQuickAlign.Name = "lblQuickAlign"
        lblQuickAlign.Size = New Size(86, 30)
        lblQuickAlign.TabIndex = 18
        lblQuickAlign.Text = "Align"
        lblQuickAlign.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' _cmbQuickAlign
        ' 
        _cmbQuickAlign.Dock = DockStyle.Fill
        _cmbQuickAlign.DropDownStyle = ComboBoxStyle.DropDownList
        _cmbQuickAlign.FormattingEnabled = True
        _cmbQuickAlign.Location = New Point(107, 322)
        _cmbQuickAlign.Name = "_cmbQuickAlign"
        _cmbQuickAlign.Size = New Size(260, 21)
        _cmbQuickAlign.TabIndex = 19
        ' 
        ' _chkQuickBold
        ' 
        _chkQuickBold.AutoSize = True
        _chkQuickBold.Dock = DockStyle.Fill
        _chkQuickBold.Location = New Point(107, 352)
        _chkQuickBold.Name = "_chkQuickBold"
        _chkQuickBold.Size = New Size(260, 24)
        _chkQuickBold.TabIndex = 20
        _chkQuickBold.Text = "Bold"
        _chkQuickBold.UseVisualStyleBackColor = True
        ' 
        ' _chkQuickItalic
        ' 
        _chkQuickItalic.AutoSize = True
        _chkQuickItalic.Dock = DockStyle.Fill
        _chkQuickItalic.Location = New Point(107, 382)
        _chkQuickItalic.Name = "_chkQuickItalic"
        _chkQuickItalic.Size = New Size(260, 24)
        _chkQuickItalic.TabIndex = 21
        _chkQuickItalic.Text = "Italic"
        _chkQuickItalic.UseVisualStyleBackColor = True
        ' 
        ' _chkQuickUnderline
        ' 
        _chkQuickUnderline.AutoSize = True
        _chkQuickUnderline.Dock = DockStyle.Fill
        _chkQuickUnderline.Location = New Point(107, 412)
        _chkQuickUnderline.Name = "_chkQuickUnderline"
        _chkQuickUnderline.Size = New Size(260, 24)
        _chkQuickUnderline.TabIndex = 22
        _chkQuickUnderline.Text = "Underline"
        _chkQuickUnderline.UseVisualStyleBackColor = True
        ' 
        ' _chkQuickRightToLeft
        ' 
        _chkQuickRightToLeft.AutoSize = True
        _chkQuickRightToLeft.Dock = DockStyle.Fill
        _chkQuickRightToLeft.Location = New Point(107, 442)
        _chkQuickRightToLeft.Name = "_chkQuickRightToLeft"
        _chkQuickRightToLeft.Size = New Size(260, 24)
        _chkQuickRightToLeft.TabIndex = 23
        _chkQuickRightToLeft.Text = "Right to left text"
        _chkQuickRightToLeft.UseVisualStyleBackColor = True
        ' 
        ' _chkQuickVisible
        ' 
        _chkQuickVisible.AutoSize = True
        _chkQuickVisible.Dock = DockStyle.Fill
        _chkQuickVisible.Location = New Point(107, 472)
        _chkQuickVisible.Name = "_chkQuickVisible"
        _chkQuickVisible.Size = New Size(260, 24)
        _chkQuickVisible.TabIndex = 24
        _chkQuickVisible.Text = "Visible"
        _chkQuickVisible.UseVisualStyleBackColor = True
        ' 
        ' _chkQuickLocked
        ' 
        _chkQuickLocked.AutoSize = True
        _chkQuickLocked.Dock = DockStyle.Fill
        _chkQuickLocked.Location = New Point(107, 502)
        _chkQuickLocked.Name = "_chkQuickLocked"
        _chkQuickLocked.Size = New Size(260, 24)
        _chkQuickLocked.TabIndex = 25
        _chkQuickLocked.Text = "Locked"
        _chkQuickLocked.UseVisualStyleBackColor = True
        ' 
        ' lblQuickHelp
        ' 
        lblQuickHelp.AutoSize = True
        quickPanel.SetColumnSpan(lblQuickHelp, 2)
        lblQuickHelp.Dock = DockStyle.Fill
        lblQuickHelp.ForeColor = SystemColors.GrayText
        lblQuickHelp.Location = New Point(15, 529)
        lblQuickHelp.Name = "lblQuickHelp"
        lblQuickHelp.Padding = New Padding(0, 12, 0, 0)
        lblQuickHelp.Size = New Size(352, 25)
        lblQuickHelp.TabIndex = 26
        lblQuickHelp.Text = "Advanced properties are still available in the Advanced tab."
        ' 
        ' validationPanel
        ' 
        validationPanel.ColumnCount = 1
        validationPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        validationPanel.Controls.Add(lblValidationHelp, 0, 0)
        validationPanel.Controls.Add(_btnRunValidation, 0, 1)
        validationPanel.Controls.Add(_validationList, 0, 2)
        validationPanel.Dock = DockStyle.Fill
        validationPanel.Location = New Point(3, 3)
        validationPanel.Name = "validationPanel"
        validationPanel.Padding = New Padding(12)
        validationPanel.RowCount = 3
        validationPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 54F))
        validationPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        validationPanel.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        validationPanel.Size = New Size(382, 718)
        validationPanel.TabIndex = 0
        ' 
        ' lblValidationHelp
        ' 
        lblValidationHelp.Dock = DockStyle.Fill
        lblValidationHelp.ForeColor = SystemColors.GrayText
        lblValidationHelp.Location = New Point(15, 12)
        lblValidationHelp.Name = "lblValidationHelp"
        lblValidationHelp.Size = New Size(352, 54)
        lblValidationHelp.TabIndex = 0
        lblValidationHelp.Text = "Run validation to check page size, empty expressions, out-of-range values, and barcode data issues."
        lblValidationHelp.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' _btnRunValidation
        ' 
        _btnRunValidation.Dock = DockStyle.Fill
        _btnRunValidation.Location = New Point(15, 69)
        _btnRunValidation.Name = "_btnRunValidation"
        _btnRunValidation.Size = New Size(352, 28)
        _btnRunValidation.TabIndex = 1
        _btnRunValidation.Text = "Run Validation"
        _btnRunValidation.UseVisualStyleBackColor = True
        ' 
        ' _validationList
        ' 
        _validationList.Dock = DockStyle.Fill
        _validationList.FormattingEnabled = True
        _validationList.IntegralHeight = False
        _validationList.Location = New Point(15, 103)
        _validationList.Name = "_validationList"
        _validationList.Size = New Size(352, 600)
        _validationList.TabIndex = 2
        ' 
        ' presetsPanel
        ' 
        presetsPanel.ColumnCount = 1
        presetsPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        presetsPanel.Controls.Add(lblPresetsHelp, 0, 0)
        presetsPanel.Controls.Add(_lstPresets, 0, 1)
        presetsPanel.Controls.Add(_btnApplyPreset, 0, 2)
        presetsPanel.Dock = DockStyle.Fill
        presetsPanel.Location = New Point(3, 3)
        presetsPanel.Name = "presetsPanel"
        presetsPanel.Padding = New Padding(12)
        presetsPanel.RowCount = 3
        presetsPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 48F))
        presetsPanel.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        presetsPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
        presetsPanel.Size = New Size(382, 718)
        presetsPanel.TabIndex = 0
        ' 
        ' lblPresetsHelp
        ' 
        lblPresetsHelp.Dock = DockStyle.Fill
        lblPresetsHelp.ForeColor = SystemColors.GrayText
        lblPresetsHelp.Location = New Point(15, 12)
        lblPresetsHelp.Name = "lblPresetsHelp"
        lblPresetsHelp.Size = New Size(352, 48)
        lblPresetsHelp.TabIndex = 0
        lblPresetsHelp.Text = "Select a preset to quickly adjust common barcode/text element settings."
        lblPresetsHelp.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' _lstPresets
        ' 
        _lstPresets.Dock = DockStyle.Fill
        _lstPresets.FormattingEnabled = True
        _lstPresets.IntegralHeight = False
        _lstPresets.Location = New Point(15, 63)
        _lstPresets.Name = "_lstPresets"
        _lstPresets.Size = New Size(352, 604)
        _lstPresets.TabIndex = 1
        ' 
        ' _btnApplyPreset
        ' 
        _btnApplyPreset.Dock = DockStyle.Fill
        _btnApplyPreset.Location = New Point(15, 673)
        _btnApplyPreset.Name = "_btnApplyPreset"
        _btnApplyPreset.Size = New Size(352, 30)
        _btnApplyPreset.TabIndex = 2
        _btnApplyPreset.Text = "Apply Preset"
        _btnApplyPreset.UseVisualStyleBackColor = True
        ' 
        ' _zoomCombo
        ' 
        _zoomCombo.AutoSize = False
        _zoomCombo.DropDownStyle = ComboBoxStyle.DropDownList
        _zoomCombo.Items.AddRange(New Object() {"25%", "50%", "75%", "100%", "150%", "200%", "300%", "400%", "800%"})
        _zoomCombo.Name = "_zoomCombo"
        _zoomCombo.Size = New Size(75, 23)
        ' 
        ' _btnGrid
        ' 
        _btnGrid.Checked = True
        _btnGrid.CheckOnClick = True
        _btnGrid.CheckState = CheckState.Checked
        _btnGrid.Name = "_btnGrid"
        _btnGrid.Size = New Size(33, 19)
        _btnGrid.Text = "Grid"
        ' 
        ' _btnSnap
        ' 
        _btnSnap.Checked = True
        _btnSnap.CheckOnClick = True
        _btnSnap.CheckState = CheckState.Checked
        _btnSnap.Name = "_btnSnap"
        _btnSnap.Size = New Size(37, 19)
        _btnSnap.Text = "Snap"
        ' 
        ' _lblStatus
        ' 
        _lblStatus.Name = "_lblStatus"
        _lblStatus.Size = New Size(1341, 17)
        _lblStatus.Spring = True
        _lblStatus.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' _lblSelection
        ' 
        _lblSelection.BorderSides = ToolStripStatusLabelBorderSides.Left
        _lblSelection.Name = "_lblSelection"
        _lblSelection.Size = New Size(4, 17)
        _lblSelection.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' _layerList
        ' 
        _layerList.CheckBoxes = True
        _layerList.Columns.AddRange(New ColumnHeader() {columnLayerIndex, columnLayerName, columnLayerType, columnLayerX, columnLayerY, columnLayerW, columnLayerH, columnLayerLock})
        _layerList.ContextMenuStrip = layerContextMenu
        _layerList.Dock = DockStyle.Fill
        _layerList.FullRowSelect = True
        _layerList.HideSelection = False
        _layerList.Location = New Point(0, 25)
        _layerList.Name = "_layerList"
        _layerList.Size = New Size(382, 651)
        _layerList.TabIndex = 0
        _layerList.UseCompatibleStateImageBehavior = False
        _layerList.View = View.Details
        ' 
        ' columnLayerIndex
        ' 
        columnLayerIndex.Text = "#"
        columnLayerIndex.TextAlign = HorizontalAlignment.Right
        columnLayerIndex.Width = 38
        ' 
        ' columnLayerName
        ' 
        columnLayerName.Text = "Name"
        columnLayerName.Width = 130
        ' 
        ' columnLayerType
        ' 
        columnLayerType.Text = "Type"
        columnLayerType.Width = 78
        ' 
        ' columnLayerX
        ' 
        columnLayerX.Text = "X"
        columnLayerX.TextAlign = HorizontalAlignment.Right
        columnLayerX.Width = 48
        ' 
        ' columnLayerY
        ' 
        columnLayerY.Text = "Y"
        columnLayerY.TextAlign = HorizontalAlignment.Right
        columnLayerY.Width = 48
        ' 
        ' columnLayerW
        ' 
        columnLayerW.Text = "W"
        columnLayerW.TextAlign = HorizontalAlignment.Right
        columnLayerW.Width = 48
        ' 
        ' columnLayerH
        ' 
        columnLayerH.Text = "H"
        columnLayerH.TextAlign = HorizontalAlignment.Right
        columnLayerH.Width = 48
        ' 
        ' columnLayerLock
        ' 
        columnLayerLock.Text = "Lock"
        columnLayerLock.Width = 48
        ' 
        ' layerContextMenu
        ' 
        layerContextMenu.Items.AddRange(New ToolStripItem() {mnuLayerRename, mnuLayerUp, mnuLayerDown, mnuLayerTop, mnuLayerBottom, mnuLayerSepArrange, mnuLayerLock, mnuLayerVisible, mnuLayerDelete})
        layerContextMenu.Name = "layerContextMenu"
        layerContextMenu.Size = New Size(150, 186)
        ' 
        ' mnuLayerRename
        ' 
        mnuLayerRename.Name = "mnuLayerRename"
        mnuLayerRename.Size = New Size(149, 22)
        mnuLayerRename.Text = "Rename"
        ' 
        ' mnuLayerUp
        ' 
        mnuLayerUp.Name = "mnuLayerUp"
        mnuLayerUp.Size = New Size(149, 22)
        mnuLayerUp.Text = "Move Up"
        ' 
        ' mnuLayerDown
        ' 
        mnuLayerDown.Name = "mnuLayerDown"
        mnuLayerDown.Size = New Size(149, 22)
        mnuLayerDown.Text = "Move Down"
        ' 
        ' mnuLayerTop
        ' 
        mnuLayerTop.Name = "mnuLayerTop"
        mnuLayerTop.Size = New Size(149, 22)
        mnuLayerTop.Text = "Bring To Front"
        ' 
        ' mnuLayerBottom
        ' 
        mnuLayerBottom.Name = "mnuLayerBottom"
        mnuLayerBottom.Size = New Size(149, 22)
        mnuLayerBottom.Text = "Send To Back"
        ' 
        ' mnuLayerSepArrange
        ' 
        mnuLayerSepArrange.Name = "mnuLayerSepArrange"
        mnuLayerSepArrange.Size = New Size(146, 6)
        ' 
        ' mnuLayerLock
        ' 
        mnuLayerLock.Name = "mnuLayerLock"
        mnuLayerLock.Size = New Size(149, 22)
        mnuLayerLock.Text = "Lock / Unlock"
        ' 
        ' mnuLayerVisible
        ' 
        mnuLayerVisible.Name = "mnuLayerVisible"
        mnuLayerVisible.Size = New Size(149, 22)
        mnuLayerVisible.Text = "Show / Hide"
        ' 
        ' mnuLayerDelete
        ' 
        mnuLayerDelete.Name = "mnuLayerDelete"
        mnuLayerDelete.Size = New Size(149, 22)
        mnuLayerDelete.Text = "Delete"
        ' 
        ' layerToolbar
        ' 
        layerToolbar.GripStyle = ToolStripGripStyle.Hidden
        layerToolbar.Items.AddRange(New ToolStripItem() {_btnLayerUp, _btnLayerDown, _btnLayerTop, _btnLayerBottom, _btnLayerRename, _btnLayerLock, _btnLayerVisible, _btnLayerDelete})
        layerToolbar.Location = New Point(0, 0)
        layerToolbar.Name = "layerToolbar"
        layerToolbar.Size = New Size(382, 25)
        layerToolbar.TabIndex = 0
        ' 
        ' _btnLayerUp
        ' 
        _btnLayerUp.Name = "_btnLayerUp"
        _btnLayerUp.Size = New Size(26, 22)
        _btnLayerUp.Text = "Up"
        _btnLayerUp.ToolTipText = "Bring selected layer one step forward"
        ' 
        ' _btnLayerDown
        ' 
        _btnLayerDown.Name = "_btnLayerDown"
        _btnLayerDown.Size = New Size(42, 22)
        _btnLayerDown.Text = "Down"
        _btnLayerDown.ToolTipText = "Send selected layer one step backward"
        ' 
        ' _btnLayerTop
        ' 
        _btnLayerTop.Name = "_btnLayerTop"
        _btnLayerTop.Size = New Size(31, 22)
        _btnLayerTop.Text = "Top"
        _btnLayerTop.ToolTipText = "Bring selected layer to front"
        ' 
        ' _btnLayerBottom
        ' 
        _btnLayerBottom.Name = "_btnLayerBottom"
        _btnLayerBottom.Size = New Size(51, 22)
        _btnLayerBottom.Text = "Bottom"
        _btnLayerBottom.ToolTipText = "Send selected layer to back"
        ' 
        ' _btnLayerRename
        ' 
        _btnLayerRename.Name = "_btnLayerRename"
        _btnLayerRename.Size = New Size(54, 22)
        _btnLayerRename.Text = "Rename"
        ' 
        ' _btnLayerLock
        ' 
        _btnLayerLock.Name = "_btnLayerLock"
        _btnLayerLock.Size = New Size(36, 22)
        _btnLayerLock.Text = "Lock"
        ' 
        ' _btnLayerVisible
        ' 
        _btnLayerVisible.Name = "_btnLayerVisible"
        _btnLayerVisible.Size = New Size(45, 22)
        _btnLayerVisible.Text = "Visible"
        ' 
        ' _btnLayerDelete
        ' 
        _btnLayerDelete.Name = "_btnLayerDelete"
        _btnLayerDelete.Size = New Size(44, 22)
        _btnLayerDelete.Text = "Delete"
        ' 
        ' _txtSampleBarcode
        ' 
        _txtSampleBarcode.Dock = DockStyle.Fill
        _txtSampleBarcode.Location = New Point(105, 15)
        _txtSampleBarcode.Name = "_txtSampleBarcode"
        _txtSampleBarcode.Size = New Size(262, 20)
        _txtSampleBarcode.TabIndex = 1
        _txtSampleBarcode.Text = "123456789012"
        ' 
        ' _txtSampleProduct
        ' 
        _txtSampleProduct.Dock = DockStyle.Fill
        _txtSampleProduct.Location = New Point(105, 45)
        _txtSampleProduct.Name = "_txtSampleProduct"
        _txtSampleProduct.Size = New Size(262, 20)
        _txtSampleProduct.TabIndex = 3
        _txtSampleProduct.Text = "Sample Product"
        ' 
        ' _txtSamplePrice
        ' 
        _txtSamplePrice.Dock = DockStyle.Fill
        _txtSamplePrice.Location = New Point(105, 75)
        _txtSamplePrice.Name = "_txtSamplePrice"
        _txtSamplePrice.Size = New Size(262, 20)
        _txtSamplePrice.TabIndex = 5
        _txtSamplePrice.Text = "1.500"
        ' 
        ' _txtSampleCurrency
        ' 
        _txtSampleCurrency.Dock = DockStyle.Fill
        _txtSampleCurrency.Location = New Point(105, 105)
        _txtSampleCurrency.Name = "_txtSampleCurrency"
        _txtSampleCurrency.Size = New Size(262, 20)
        _txtSampleCurrency.TabIndex = 7
        _txtSampleCurrency.Text = "BD"
        ' 
        ' samplePresetPanel
        ' 
        samplePresetPanel.ColumnCount = 3
        samplePresetPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 90F))
        samplePresetPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        samplePresetPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 78F))
        samplePresetPanel.Controls.Add(lblSamplePreset, 0, 0)
        samplePresetPanel.Controls.Add(_cmbSamplePreset, 1, 0)
        samplePresetPanel.Controls.Add(_btnApplySamplePreset, 2, 0)
        samplePresetPanel.Dock = DockStyle.Top
        samplePresetPanel.Location = New Point(3, 3)
        samplePresetPanel.Name = "samplePresetPanel"
        samplePresetPanel.Padding = New Padding(12, 12, 12, 0)
        samplePresetPanel.RowCount = 1
        samplePresetPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        samplePresetPanel.Size = New Size(382, 46)
        samplePresetPanel.TabIndex = 0
        ' 
        ' lblSamplePreset
        ' 
        lblSamplePreset.Dock = DockStyle.Fill
        lblSamplePreset.Location = New Point(15, 12)
        lblSamplePreset.Name = "lblSamplePreset"
        lblSamplePreset.Size = New Size(84, 34)
        lblSamplePreset.TabIndex = 0
        lblSamplePreset.Text = "Preset"
        lblSamplePreset.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' _cmbSamplePreset
        ' 
        _cmbSamplePreset.Dock = DockStyle.Fill
        _cmbSamplePreset.DropDownStyle = ComboBoxStyle.DropDownList
        _cmbSamplePreset.FormattingEnabled = True
        _cmbSamplePreset.Location = New Point(105, 15)
        _cmbSamplePreset.Name = "_cmbSamplePreset"
        _cmbSamplePreset.Size = New Size(184, 21)
        _cmbSamplePreset.TabIndex = 1
        ' 
        ' _btnApplySamplePreset
        ' 
        _btnApplySamplePreset.Dock = DockStyle.Fill
        _btnApplySamplePreset.Location = New Point(295, 15)
        _btnApplySamplePreset.Name = "_btnApplySamplePreset"
        _btnApplySamplePreset.Size = New Size(72, 28)
        _btnApplySamplePreset.TabIndex = 2
        _btnApplySamplePreset.Text = "Apply"
        _btnApplySamplePreset.UseVisualStyleBackColor = True
        ' 
        ' _btnUndo
        ' 
        _btnUndo.Name = "_btnUndo"
        _btnUndo.Size = New Size(40, 24)
        _btnUndo.Text = "Undo"
        _btnUndo.ToolTipText = "Undo (Ctrl+Z)"
        ' 
        ' _btnRedo
        ' 
        _btnRedo.Name = "_btnRedo"
        _btnRedo.Size = New Size(38, 24)
        _btnRedo.Text = "Redo"
        _btnRedo.ToolTipText = "Redo (Ctrl+Y / Ctrl+Shift+Z)"
        ' 
        ' _btnCopy
        ' 
        _btnCopy.Name = "_btnCopy"
        _btnCopy.Size = New Size(39, 24)
        _btnCopy.Text = "Copy"
        _btnCopy.ToolTipText = "Copy selected elements (Ctrl+C)"
        ' 
        ' _btnPaste
        ' 
        _btnPaste.Name = "_btnPaste"
        _btnPaste.Size = New Size(39, 24)
        _btnPaste.Text = "Paste"
        _btnPaste.ToolTipText = "Paste copied elements (Ctrl+V)"
        ' 
        ' _btnDuplicate
        ' 
        _btnDuplicate.Name = "_btnDuplicate"
        _btnDuplicate.Size = New Size(61, 24)
        _btnDuplicate.Text = "Duplicate"
        _btnDuplicate.ToolTipText = "Duplicate selected elements (Ctrl+D)"
        ' 
        ' _btnDelete
        ' 
        _btnDelete.Name = "_btnDelete"
        _btnDelete.Size = New Size(44, 24)
        _btnDelete.Text = "Delete"
        _btnDelete.ToolTipText = "Delete selected elements (Delete)"
        ' 
        ' _btnBackward
        ' 
        _btnBackward.Name = "_btnBackward"
        _btnBackward.Size = New Size(62, 24)
        _btnBackward.Text = "Backward"
        _btnBackward.ToolTipText = "Send selected elements one layer backward"
        ' 
        ' _btnForward
        ' 
        _btnForward.Name = "_btnForward"
        _btnForward.Size = New Size(54, 24)
        _btnForward.Text = "Forward"
        _btnForward.ToolTipText = "Bring selected elements one layer forward"
        ' 
        ' _btnToggleLock
        ' 
        _btnToggleLock.Name = "_btnToggleLock"
        _btnToggleLock.Size = New Size(36, 24)
        _btnToggleLock.Text = "Lock"
        _btnToggleLock.ToolTipText = "Lock or unlock selected elements"
        ' 
        ' _btnToggleVisible
        ' 
        _btnToggleVisible.Name = "_btnToggleVisible"
        _btnToggleVisible.Size = New Size(45, 19)
        _btnToggleVisible.Text = "Visible"
        _btnToggleVisible.ToolTipText = "Show or hide selected elements"
        ' 
        ' _alignMenu
        ' 
        _alignMenu.DropDownItems.AddRange(New ToolStripItem() {mnuAlignLeft, mnuAlignRight, mnuAlignTop, mnuAlignBottom, sepAlignEdge, mnuAlignHorizontalCenter, mnuAlignVerticalCenter, sepAlignCenter, mnuSameWidth, mnuSameHeight})
        _alignMenu.Name = "_alignMenu"
        _alignMenu.Size = New Size(48, 24)
        _alignMenu.Text = "Align"
        ' 
        ' mnuAlignLeft
        ' 
        mnuAlignLeft.Name = "mnuAlignLeft"
        mnuAlignLeft.Size = New Size(165, 22)
        mnuAlignLeft.Text = "Left"
        ' 
        ' mnuAlignRight
        ' 
        mnuAlignRight.Name = "mnuAlignRight"
        mnuAlignRight.Size = New Size(165, 22)
        mnuAlignRight.Text = "Right"
        ' 
        ' mnuAlignTop
        ' 
        mnuAlignTop.Name = "mnuAlignTop"
        mnuAlignTop.Size = New Size(165, 22)
        mnuAlignTop.Text = "Top"
        ' 
        ' mnuAlignBottom
        ' 
        mnuAlignBottom.Name = "mnuAlignBottom"
        mnuAlignBottom.Size = New Size(165, 22)
        mnuAlignBottom.Text = "Bottom"
        ' 
        ' sepAlignEdge
        ' 
        sepAlignEdge.Name = "sepAlignEdge"
        sepAlignEdge.Size = New Size(162, 6)
        ' 
        ' mnuAlignHorizontalCenter
        ' 
        mnuAlignHorizontalCenter.Name = "mnuAlignHorizontalCenter"
        mnuAlignHorizontalCenter.Size = New Size(165, 22)
        mnuAlignHorizontalCenter.Text = "Horizontal center"
        ' 
        ' mnuAlignVerticalCenter
        ' 
        mnuAlignVerticalCenter.Name = "mnuAlignVerticalCenter"
        mnuAlignVerticalCenter.Size = New Size(165, 22)
        mnuAlignVerticalCenter.Text = "Vertical center"
        ' 
        ' sepAlignCenter
        ' 
        sepAlignCenter.Name = "sepAlignCenter"
        sepAlignCenter.Size = New Size(162, 6)
        ' 
        ' mnuSameWidth
        ' 
        mnuSameWidth.Name = "mnuSameWidth"
        mnuSameWidth.Size = New Size(165, 22)
        mnuSameWidth.Text = "Same width"
        ' 
        ' mnuSameHeight
        ' 
        mnuSameHeight.Name = "mnuSameHeight"
        mnuSameHeight.Size = New Size(165, 22)
        mnuSameHeight.Text = "Same height"
        ' 
        ' _distributeMenu
        ' 
        _distributeMenu.DropDownItems.AddRange(New ToolStripItem() {mnuDistributeHorizontal, mnuDistributeVertical})
        _distributeMenu.Name = "_distributeMenu"
        _distributeMenu.Size = New Size(71, 24)
        _distributeMenu.Text = "Distribute"
        ' 
        ' mnuDistributeHorizontal
        ' 
        mnuDistributeHorizontal.Name = "mnuDistributeHorizontal"
        mnuDistributeHorizontal.Size = New Size(173, 22)
        mnuDistributeHorizontal.Text = "Horizontal spacing"
        ' 
        ' mnuDistributeVertical
        ' 
        mnuDistributeVertical.Name = "mnuDistributeVertical"
        mnuDistributeVertical.Size = New Size(173, 22)
        mnuDistributeVertical.Text = "Vertical spacing"
        ' 
        ' toolbarMain
        ' 
        toolbarMain.GripStyle = ToolStripGripStyle.Hidden
        toolbarMain.Items.AddRange(New ToolStripItem() {btnNew, btnOpen, btnSave, btnSaveAs, _btnRecovery, sepRecovery, _btnSqlTemplates, _btnItemLookup, _btnTemplateSettings, sepFile, _btnUndo, _btnRedo, sepHistory, btnAddText, btnAddBarcode, btnAddImage, btnAddRect, btnAddLine, sepAdd, _btnCopy, _btnPaste, _btnDuplicate, _btnDelete, sepClipboard, _btnBackward, _btnForward, _alignMenu, _distributeMenu, _btnToggleLock, _btnToggleVisible, sepArrange, lblZoom, _zoomCombo, _btnGrid, _btnSnap, sepView, btnValidate, _btnPreflight, _btnScannerQa, _btnPrinterDiagnostics, btnPrintForm, _btnBatchPrint, _btnCalibration})
        toolbarMain.Location = New Point(0, 0)
        toolbarMain.Name = "toolbarMain"
        toolbarMain.Padding = New Padding(4, 2, 4, 2)
        toolbarMain.Size = New Size(1360, 31)
        toolbarMain.TabIndex = 0
        ' 
        ' btnNew
        ' 
        btnNew.Name = "btnNew"
        btnNew.Size = New Size(35, 24)
        btnNew.Text = "New"
        btnNew.ToolTipText = "Create a new template (Ctrl+N)"
        ' 
        ' btnOpen
        ' 
        btnOpen.Name = "btnOpen"
        btnOpen.Size = New Size(67, 24)
        btnOpen.Text = "Open XML"
        btnOpen.ToolTipText = "Open template XML (Ctrl+O)"
        ' 
        ' btnSave
        ' 
        btnSave.Name = "btnSave"
        btnSave.Size = New Size(62, 24)
        btnSave.Text = "Save XML"
        btnSave.ToolTipText = "Save template XML (Ctrl+S)"
        ' 
        ' btnSaveAs
        ' 
        btnSaveAs.Name = "btnSaveAs"
        btnSaveAs.Size = New Size(51, 24)
        btnSaveAs.Text = "Save As"
        btnSaveAs.ToolTipText = "Save template XML as a new file (Ctrl+Shift+S)"
        ' 
        ' _btnRecovery
        ' 
        _btnRecovery.DisplayStyle = ToolStripItemDisplayStyle.Text
        _btnRecovery.Name = "_btnRecovery"
        _btnRecovery.Size = New Size(59, 24)
        _btnRecovery.Text = "Recovery"
        _btnRecovery.ToolTipText = "Open auto-recovery and backup snapshots (Ctrl+Shift+R)"
        ' 
        ' sepRecovery
        ' 
        sepRecovery.Name = "sepRecovery"
        sepRecovery.Size = New Size(6, 27)
        ' 
        ' _btnSqlTemplates
        ' 
        _btnSqlTemplates.Name = "_btnSqlTemplates"
        _btnSqlTemplates.Size = New Size(89, 24)
        _btnSqlTemplates.Text = "SQL Templates"
        _btnSqlTemplates.ToolTipText = "Open SQL template browser"
        ' 
        ' _btnItemLookup
        ' 
        _btnItemLookup.Name = "_btnItemLookup"
        _btnItemLookup.Size = New Size(78, 24)
        _btnItemLookup.Text = "Item Lookup"
        _btnItemLookup.ToolTipText = "Search ERP item data and apply it as live sample data"
        ' 
        ' _btnTemplateSettings
        ' 
        _btnTemplateSettings.Name = "_btnTemplateSettings"
        _btnTemplateSettings.Size = New Size(105, 24)
        _btnTemplateSettings.Text = "Template Settings"
        _btnTemplateSettings.ToolTipText = "Edit template/page settings"
        ' 
        ' sepFile
        ' 
        sepFile.Name = "sepFile"
        sepFile.Size = New Size(6, 27)
        ' 
        ' sepHistory
        ' 
        sepHistory.Name = "sepHistory"
        sepHistory.Size = New Size(6, 27)
        ' 
        ' btnAddText
        ' 
        btnAddText.Name = "btnAddText"
        btnAddText.Size = New Size(32, 24)
        btnAddText.Text = "Text"
        ' 
        ' btnAddBarcode
        ' 
        btnAddBarcode.Name = "btnAddBarcode"
        btnAddBarcode.Size = New Size(54, 24)
        btnAddBarcode.Text = "Barcode"
        ' 
        ' btnAddImage
        ' 
        btnAddImage.Name = "btnAddImage"
        btnAddImage.Size = New Size(44, 24)
        btnAddImage.Text = "Image"
        ' 
        ' btnAddRect
        ' 
        btnAddRect.Name = "btnAddRect"
        btnAddRect.Size = New Size(63, 24)
        btnAddRect.Text = "Rectangle"
        ' 
        ' btnAddLine
        ' 
        btnAddLine.Name = "btnAddLine"
        btnAddLine.Size = New Size(33, 24)
        btnAddLine.Text = "Line"
        ' 
        ' sepAdd
        ' 
        sepAdd.Name = "sepAdd"
        sepAdd.Size = New Size(6, 27)
        ' 
        ' sepClipboard
        ' 
        sepClipboard.Name = "sepClipboard"
        sepClipboard.Size = New Size(6, 27)
        ' 
        ' sepArrange
        ' 
        sepArrange.Name = "sepArrange"
        sepArrange.Size = New Size(6, 27)
        ' 
        ' lblZoom
        ' 
        lblZoom.Name = "lblZoom"
        lblZoom.Size = New Size(39, 15)
        lblZoom.Text = "Zoom"
        ' 
        ' sepView
        ' 
        sepView.Name = "sepView"
        sepView.Size = New Size(6, 27)
        ' 
        ' btnValidate
        ' 
        btnValidate.Name = "btnValidate"
        btnValidate.Size = New Size(52, 19)
        btnValidate.Text = "Validate"
        btnValidate.ToolTipText = "Run quick validation for the current sample row"
        ' 
        ' _btnPreflight
        ' 
        _btnPreflight.Name = "_btnPreflight"
        _btnPreflight.Size = New Size(76, 19)
        _btnPreflight.Text = "Preflight QA"
        _btnPreflight.ToolTipText = "Run production preflight checks across scanner, Arabic, long-name, and pricing samples"
        ' 
        ' _btnScannerQa
        ' 
        _btnScannerQa.Name = "_btnScannerQa"
        _btnScannerQa.Size = New Size(73, 19)
        _btnScannerQa.Text = "Scanner QA"
        _btnScannerQa.ToolTipText = "Print scanner test labels, record scanned values, and export physical QA results"
        ' 
        ' _btnPrinterDiagnostics
        ' 
        _btnPrinterDiagnostics.Name = "_btnPrinterDiagnostics"
        _btnPrinterDiagnostics.Size = New Size(110, 19)
        _btnPrinterDiagnostics.Text = "Printer Diagnostics"
        _btnPrinterDiagnostics.ToolTipText = "Inspect selected printer metrics and send a diagnostic test print"
        ' 
        ' btnPrintForm
        ' 
        btnPrintForm.Name = "btnPrintForm"
        btnPrintForm.Size = New Size(67, 19)
        btnPrintForm.Text = "Print Label"
        ' 
        ' _btnBatchPrint
        ' 
        _btnBatchPrint.Name = "_btnBatchPrint"
        _btnBatchPrint.Size = New Size(69, 19)
        _btnBatchPrint.Text = "Batch Print"
        ' 
        ' _btnCalibration
        ' 
        _btnCalibration.Name = "_btnCalibration"
        _btnCalibration.Size = New Size(69, 19)
        _btnCalibration.Text = "Calibration"
        _btnCalibration.ToolTipText = "Open printer calibration profile"
        ' 
        ' splitMain
        ' 
        splitMain.Dock = DockStyle.Fill
        splitMain.FixedPanel = FixedPanel.Panel2
        splitMain.Location = New Point(0, 31)
        splitMain.Name = "splitMain"
        ' 
        ' splitMain.Panel1
        ' 
        splitMain.Panel1.Controls.Add(splitWorkspace)
        ' 
        ' splitMain.Panel2
        ' 
        splitMain.Panel2.Controls.Add(tabsSide)
        splitMain.Size = New Size(1360, 750)
        splitMain.SplitterDistance = 960
        splitMain.TabIndex = 1
        ' 
        ' tabsSide
        ' 
        tabsSide.Controls.Add(tabProperties)
        tabsSide.Controls.Add(tabAdvanced)
        tabsSide.Controls.Add(tabLayers)
        tabsSide.Controls.Add(tabSampleData)
        tabsSide.Controls.Add(tabValidation)
        tabsSide.Controls.Add(tabPresets)
        tabsSide.Dock = DockStyle.Fill
        tabsSide.Location = New Point(0, 0)
        tabsSide.Name = "tabsSide"
        tabsSide.SelectedIndex = 0
        tabsSide.Size = New Size(396, 750)
        tabsSide.TabIndex = 0
        ' 
        ' tabProperties
        ' 
        tabProperties.Controls.Add(quickScrollPanel)
        tabProperties.Location = New Point(4, 22)
        tabProperties.Name = "tabProperties"
        tabProperties.Padding = New Padding(3)
        tabProperties.Size = New Size(388, 724)
        tabProperties.TabIndex = 0
        tabProperties.Text = "Quick"
        tabProperties.UseVisualStyleBackColor = True
        ' 
        ' tabAdvanced
        ' 
        tabAdvanced.Controls.Add(_propertyGrid)
        tabAdvanced.Location = New Point(4, 22)
        tabAdvanced.Name = "tabAdvanced"
        tabAdvanced.Padding = New Padding(3)
        tabAdvanced.Size = New Size(388, 724)
        tabAdvanced.TabIndex = 1
        tabAdvanced.Text = "Advanced"
        tabAdvanced.UseVisualStyleBackColor = True
        ' 
        ' tabLayers
        ' 
        tabLayers.Controls.Add(pnlLayers)
        tabLayers.Location = New Point(4, 22)
        tabLayers.Name = "tabLayers"
        tabLayers.Padding = New Padding(3)
        tabLayers.Size = New Size(388, 724)
        tabLayers.TabIndex = 2
        tabLayers.Text = "Layers"
        tabLayers.UseVisualStyleBackColor = True
        ' 
        ' pnlLayers
        ' 
        pnlLayers.Controls.Add(_layerList)
        pnlLayers.Controls.Add(layerToolbar)
        pnlLayers.Controls.Add(lblLayerHelp)
        pnlLayers.Dock = DockStyle.Fill
        pnlLayers.Location = New Point(3, 3)
        pnlLayers.Name = "pnlLayers"
        pnlLayers.Size = New Size(382, 718)
        pnlLayers.TabIndex = 0
        ' 
        ' lblLayerHelp
        ' 
        lblLayerHelp.Dock = DockStyle.Bottom
        lblLayerHelp.Location = New Point(0, 676)
        lblLayerHelp.Name = "lblLayerHelp"
        lblLayerHelp.Padding = New Padding(6, 0, 6, 0)
        lblLayerHelp.Size = New Size(382, 42)
        lblLayerHelp.TabIndex = 1
        lblLayerHelp.Text = "Checked = visible. Select multiple rows to move, align, lock, copy, or delete together."
        lblLayerHelp.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' tabSampleData
        ' 
        tabSampleData.Controls.Add(sampleDataPanel)
        tabSampleData.Controls.Add(samplePresetPanel)
        tabSampleData.Location = New Point(4, 22)
        tabSampleData.Name = "tabSampleData"
        tabSampleData.Padding = New Padding(3)
        tabSampleData.Size = New Size(388, 724)
        tabSampleData.TabIndex = 3
        tabSampleData.Text = "Sample Data"
        tabSampleData.UseVisualStyleBackColor = True
        ' 
        ' sampleDataPanel
        ' 
        sampleDataPanel.AutoSize = True
        sampleDataPanel.ColumnCount = 2
        sampleDataPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 90F))
        sampleDataPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        sampleDataPanel.Controls.Add(lblSampleBarcode, 0, 0)
        sampleDataPanel.Controls.Add(_txtSampleBarcode, 1, 0)
        sampleDataPanel.Controls.Add(lblSampleProduct, 0, 1)
        sampleDataPanel.Controls.Add(_txtSampleProduct, 1, 1)
        sampleDataPanel.Controls.Add(lblSamplePrice, 0, 2)
        sampleDataPanel.Controls.Add(_txtSamplePrice, 1, 2)
        sampleDataPanel.Controls.Add(lblSampleCurrency, 0, 3)
        sampleDataPanel.Controls.Add(_txtSampleCurrency, 1, 3)
        sampleDataPanel.Controls.Add(lblSampleNote, 0, 4)
        sampleDataPanel.Dock = DockStyle.Top
        sampleDataPanel.Location = New Point(3, 49)
        sampleDataPanel.Name = "sampleDataPanel"
        sampleDataPanel.Padding = New Padding(12)
        sampleDataPanel.RowCount = 5
        sampleDataPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        sampleDataPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        sampleDataPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        sampleDataPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 30F))
        sampleDataPanel.RowStyles.Add(New RowStyle())
        sampleDataPanel.Size = New Size(382, 180)
        sampleDataPanel.TabIndex = 0
        ' 
        ' lblSampleBarcode
        ' 
        lblSampleBarcode.Dock = DockStyle.Fill
        lblSampleBarcode.Location = New Point(15, 12)
        lblSampleBarcode.Name = "lblSampleBarcode"
        lblSampleBarcode.Size = New Size(84, 30)
        lblSampleBarcode.TabIndex = 0
        lblSampleBarcode.Text = "Barcode"
        lblSampleBarcode.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' lblSampleProduct
        ' 
        lblSampleProduct.Dock = DockStyle.Fill
        lblSampleProduct.Location = New Point(15, 42)
        lblSampleProduct.Name = "lblSampleProduct"
        lblSampleProduct.Size = New Size(84, 30)
        lblSampleProduct.TabIndex = 2
        lblSampleProduct.Text = "Product"
        lblSampleProduct.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' lblSamplePrice
        ' 
        lblSamplePrice.Dock = DockStyle.Fill
        lblSamplePrice.Location = New Point(15, 72)
        lblSamplePrice.Name = "lblSamplePrice"
        lblSamplePrice.Size = New Size(84, 30)
        lblSamplePrice.TabIndex = 4
        lblSamplePrice.Text = "Price"
        lblSamplePrice.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' lblSampleCurrency
        ' 
        lblSampleCurrency.Dock = DockStyle.Fill
        lblSampleCurrency.Location = New Point(15, 102)
        lblSampleCurrency.Name = "lblSampleCurrency"
        lblSampleCurrency.Size = New Size(84, 30)
        lblSampleCurrency.TabIndex = 6
        lblSampleCurrency.Text = "Currency"
        lblSampleCurrency.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' lblSampleNote
        ' 
        lblSampleNote.AutoSize = True
        sampleDataPanel.SetColumnSpan(lblSampleNote, 2)
        lblSampleNote.Dock = DockStyle.Fill
        lblSampleNote.Location = New Point(15, 132)
        lblSampleNote.Name = "lblSampleNote"
        lblSampleNote.Padding = New Padding(0, 10, 0, 0)
        lblSampleNote.Size = New Size(352, 36)
        lblSampleNote.TabIndex = 8
        lblSampleNote.Text = "These values are preview data only. They do not get saved inside the template XML."
        ' 
        ' tabValidation
        ' 
        tabValidation.Controls.Add(validationPanel)
        tabValidation.Location = New Point(4, 22)
        tabValidation.Name = "tabValidation"
        tabValidation.Padding = New Padding(3)
        tabValidation.Size = New Size(388, 724)
        tabValidation.TabIndex = 4
        tabValidation.Text = "Validation"
        tabValidation.UseVisualStyleBackColor = True
        ' 
        ' tabPresets
        ' 
        tabPresets.Controls.Add(presetsPanel)
        tabPresets.Location = New Point(4, 22)
        tabPresets.Name = "tabPresets"
        tabPresets.Padding = New Padding(3)
        tabPresets.Size = New Size(388, 724)
        tabPresets.TabIndex = 5
        tabPresets.Text = "Presets"
        tabPresets.UseVisualStyleBackColor = True
        ' 
        ' statusMain
        ' 
        statusMain.Items.AddRange(New ToolStripItem() {_lblStatus, _lblSelection})
        statusMain.Location = New Point(0, 781)
        statusMain.Name = "statusMain"
        statusMain.Size = New Size(1360, 22)
        statusMain.TabIndex = 2
        ' 
        ' FrmTemplateDesigner
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1360, 803)
        Controls.Add(splitMain)
        Controls.Add(statusMain)
        Controls.Add(toolbarMain)
        KeyPreview = True
        MinimumSize = New Size(1080, 640)
        Name = "FrmTemplateDesigner"
        StartPosition = FormStartPosition.CenterScreen
        Text = "Barcode Template Designer"
        canvasContextMenu.ResumeLayout(False)
        splitWorkspace.Panel1.ResumeLayout(False)
        splitWorkspace.Panel2.ResumeLayout(False)
        CType(splitWorkspace, ComponentModel.ISupportInitialize).EndInit()
        splitWorkspace.ResumeLayout(False)
        toolboxPanel.ResumeLayout(False)
        toolboxButtons.ResumeLayout(False)
        quickScrollPanel.ResumeLayout(False)
        quickScrollPanel.PerformLayout()
        quickPanel.ResumeLayout(False)
        quickPanel.PerformLayout()
        quickBindPanel.ResumeLayout(False)
        CType(_nudQuickX, ComponentModel.ISupportInitialize).EndInit()
        CType(_nudQuickY, ComponentModel.ISupportInitialize).EndInit()
        CType(_nudQuickWidth, ComponentModel.ISupportInitialize).EndInit()
        CType(_nudQuickHeight, ComponentModel.ISupportInitialize).EndInit()
        CType(_nudQuickFontSize, ComponentModel.ISupportInitialize).EndInit()
        validationPanel.ResumeLayout(False)
        presetsPanel.ResumeLayout(False)
        layerContextMenu.ResumeLayout(False)
        layerToolbar.ResumeLayout(False)
        layerToolbar.PerformLayout()
        samplePresetPanel.ResumeLayout(False)
        toolbarMain.ResumeLayout(False)
        toolbarMain.PerformLayout()
        splitMain.Panel1.ResumeLayout(False)
        splitMain.Panel2.ResumeLayout(False)
        CType(splitMain, ComponentModel.ISupportInitialize).EndInit()
        splitMain.ResumeLayout(False)
        tabsSide.ResumeLayout(False)
        tabProperties.ResumeLayout(False)
        tabAdvanced.ResumeLayout(False)
        tabLayers.ResumeLayout(False)
        pnlLayers.ResumeLayout(False)
        pnlLayers.PerformLayout()
        tabSampleData.ResumeLayout(False)
        tabSampleData.PerformLayout()
        sampleDataPanel.ResumeLayout(False)
        sampleDataPanel.PerformLayout()
        tabValidation.ResumeLayout(False)
        tabPresets.ResumeLayout(False)
        statusMain.ResumeLayout(False)
        statusMain.PerformLayout()
        ResumeLayout(False)
        PerformLayout()
    End Sub
End Class
End Namespace
