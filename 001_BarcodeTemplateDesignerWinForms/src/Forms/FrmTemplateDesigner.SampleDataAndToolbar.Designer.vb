Namespace Forms
Partial Class FrmTemplateDesigner
    Inherits System.Windows.Forms.Form

    Friend WithEvents _txtSampleProduct As System.Windows.Forms.TextBox
    Friend WithEvents _txtSamplePrice As System.Windows.Forms.TextBox
    Friend WithEvents _txtSampleCurrency As System.Windows.Forms.TextBox
    Friend WithEvents samplePresetPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblSamplePreset As System.Windows.Forms.Label
    Friend WithEvents _cmbSamplePreset As System.Windows.Forms.ComboBox
    Friend WithEvents _btnApplySamplePreset As System.Windows.Forms.Button
    ' Toolbar - Undo/Redo/Copy/Paste
    Friend WithEvents _btnUndo As System.Windows.Forms.ToolStripButton
    Friend WithEvents _btnRedo As System.Windows.Forms.ToolStripButton
    Friend WithEvents _btnCopy As System.Windows.Forms.ToolStripButton
    Friend WithEvents _btnPaste As System.Windows.Forms.ToolStripButton
    Friend WithEvents _btnDuplicate As System.Windows.Forms.ToolStripButton
    Friend WithEvents _btnDelete As System.Windows.Forms.ToolStripButton
    ' Toolbar - Z-order
    Friend WithEvents _btnBackward As System.Windows.Forms.ToolStripButton
    Friend WithEvents _btnForward As System.Windows.Forms.ToolStripButton
    ' Toolbar - Lock/Visibility
    Friend WithEvents _btnToggleLock As System.Windows.Forms.ToolStripButton
    Friend WithEvents _btnToggleVisible As System.Windows.Forms.ToolStripButton
    ' Toolbar - Alignment (dropdown menu)
    Friend WithEvents _alignMenu As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnuAlignLeft As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAlignRight As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAlignTop As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAlignBottom As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sepAlignEdge As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuAlignHorizontalCenter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAlignVerticalCenter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sepAlignCenter As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSameWidth As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSameHeight As System.Windows.Forms.ToolStripMenuItem
    ' Toolbar - Distribute (dropdown menu)
    Friend WithEvents _distributeMenu As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnuDistributeHorizontal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDistributeVertical As System.Windows.Forms.ToolStripMenuItem
    ' Toolbar
    Friend WithEvents toolbarMain As System.Windows.Forms.ToolStrip
    Friend WithEvents btnNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnOpen As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSaveAs As System.Windows.Forms.ToolStripButton
    Friend WithEvents _btnRecovery As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepRecovery As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents _btnSqlTemplates As System.Windows.Forms.ToolStripButton
    Friend WithEvents _btnItemLookup As System.Windows.Forms.ToolStripButton
    Friend WithEvents _btnTemplateSettings As System.Windows.Forms.ToolStripButton
    Friend WithEvents _btnCalibration As System.Windows.Forms.ToolStripButton
    Friend WithEvents _btnPrinterDiagnostics As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepFile As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents sepHistory As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnAddText As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnAddBarcode As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnAddImage As System.Windows.Forms.ToolStripButton
End Class
End Namespace
