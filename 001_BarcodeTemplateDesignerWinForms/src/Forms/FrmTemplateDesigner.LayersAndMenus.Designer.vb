Namespace Forms
Partial Class FrmTemplateDesigner
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblValidationHelp As System.Windows.Forms.Label
    Friend WithEvents presetsPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblPresetsHelp As System.Windows.Forms.Label
    Friend WithEvents _lstPresets As System.Windows.Forms.ListBox
    Friend WithEvents _btnApplyPreset As System.Windows.Forms.Button
    Friend WithEvents _zoomCombo As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents _btnGrid As System.Windows.Forms.ToolStripButton
    Friend WithEvents _btnSnap As System.Windows.Forms.ToolStripButton
    Friend WithEvents _lblStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents _lblSelection As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents columnLayerIndex As System.Windows.Forms.ColumnHeader
    Friend WithEvents columnLayerName As System.Windows.Forms.ColumnHeader
    Friend WithEvents columnLayerType As System.Windows.Forms.ColumnHeader
    Friend WithEvents columnLayerX As System.Windows.Forms.ColumnHeader
    Friend WithEvents columnLayerY As System.Windows.Forms.ColumnHeader
    Friend WithEvents columnLayerW As System.Windows.Forms.ColumnHeader
    Friend WithEvents columnLayerH As System.Windows.Forms.ColumnHeader
    Friend WithEvents columnLayerLock As System.Windows.Forms.ColumnHeader
    Friend WithEvents layerToolbar As System.Windows.Forms.ToolStrip
    Friend WithEvents _btnLayerUp As System.Windows.Forms.ToolStripButton
    Friend WithEvents _btnLayerDown As System.Windows.Forms.ToolStripButton
    Friend WithEvents _btnLayerTop As System.Windows.Forms.ToolStripButton
    Friend WithEvents _btnLayerBottom As System.Windows.Forms.ToolStripButton
    Friend WithEvents _btnLayerRename As System.Windows.Forms.ToolStripButton
    Friend WithEvents _btnLayerLock As System.Windows.Forms.ToolStripButton
    Friend WithEvents _btnLayerVisible As System.Windows.Forms.ToolStripButton
    Friend WithEvents _btnLayerDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents layerContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuLayerRename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLayerUp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLayerDown As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLayerTop As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLayerBottom As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLayerSepArrange As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuLayerLock As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLayerVisible As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLayerDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents canvasContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuCanvasCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCanvasPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCanvasDuplicate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCanvasDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCanvasSepClipboard As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuCanvasForward As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCanvasBackward As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCanvasSepArrange As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuCanvasLock As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCanvasVisible As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCanvasSepTools As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuCanvasTemplateSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _txtSampleBarcode As System.Windows.Forms.TextBox

End Class
End Namespace
