' Holds the working state and the designer-declared controls for one part of a partial Windows
' Forms class. The state covers a loaded label template, a dirty flag, SQL save and printer
' settings, and an auto-save timer. It also has several Boolean flags and one counter, named for
' the zoom combo, layer list, sample data, quick controls and history. Controls are declared
' Friend and WithEvents, so other parts of the class can bind handlers to them with Handles
' clauses.
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Serialization
Imports BarcodeTemplate.Data.SqlServer
Imports BarcodeTemplate.Designer.WinForms.Commands
Imports BarcodeTemplate.Designer.WinForms.Controls
Imports Microsoft.Win32

Namespace Forms

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Public Partial Class FrmTemplateDesigner
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Until assigned, these Boolean fields start False, the Integer starts at 0, and the timer
        ''' and template start as Nothing, so code that reads them early must allow for those
        ''' defaults.
        ''' </summary>
        Private _sqlSaveEnabled As Boolean
        Private _sqlPrinterMode As PrinterMode
        Private _autoSaveTimer As Timer
        Private _template As LabelTemplate
        Private _dirty As Boolean
        Private _updatingZoomCombo As Boolean
        Private _updatingLayerList As Boolean
        Private _pendingLayerSelectionSync As Boolean
        ''' <summary>
        ''' Under Visual Basic's default integer overflow checking, incrementing past
        ''' Integer.MaxValue raises OverflowException rather than wrapping.
        ''' </summary>
        Private _layerListVersion As Integer
        Private _updatingSampleControls As Boolean
        Private _updatingQuickControls As Boolean
        Private _restoringHistory As Boolean

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer
        ''' <summary>
        ''' WithEvents reattaches Handles-bound handlers whenever one of these fields is assigned a
        ''' new control.
        ''' </summary>
        Friend WithEvents btnAddRect As ToolStripButton
        Friend WithEvents btnAddLine As ToolStripButton
        Friend WithEvents sepAdd As ToolStripSeparator
        Friend WithEvents sepClipboard As ToolStripSeparator
        Friend WithEvents sepArrange As ToolStripSeparator
        Friend WithEvents lblZoom As ToolStripLabel
        Friend WithEvents sepView As ToolStripSeparator
        Friend WithEvents btnValidate As ToolStripButton
        Friend WithEvents _btnPreflight As ToolStripButton
        Friend WithEvents _btnScannerQa As ToolStripButton
        Friend WithEvents btnPrintForm As ToolStripButton
        Friend WithEvents _btnBatchPrint As ToolStripButton
        Friend WithEvents splitMain As SplitContainer
        Friend WithEvents tabsSide As TabControl
        Friend WithEvents tabProperties As TabPage
        Friend WithEvents tabAdvanced As TabPage
        Friend WithEvents tabLayers As TabPage
        Friend WithEvents pnlLayers As Panel
        Friend WithEvents lblLayerHelp As Label
        Friend WithEvents tabSampleData As TabPage
        Friend WithEvents tabValidation As TabPage
        Friend WithEvents tabPresets As TabPage
        Friend WithEvents sampleDataPanel As TableLayoutPanel
        Friend WithEvents lblSampleBarcode As Label
        Friend WithEvents lblSampleProduct As Label
        Friend WithEvents lblSamplePrice As Label
        Friend WithEvents lblSampleCurrency As Label
        Friend WithEvents lblSampleNote As Label
        Friend WithEvents statusMain As StatusStrip
        ''' <summary>
        ''' Typed as SafeListView from the designer's own Controls namespace, not the stock
        ''' ListView.
        ''' </summary>
        Friend WithEvents _layerList As SafeListView

    End Class

End Namespace
