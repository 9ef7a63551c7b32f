Namespace Forms
Partial Class FrmTemplateDesigner
    Inherits System.Windows.Forms.Form

    Friend WithEvents _canvas As Controls.LabelDesignerCanvas
    Friend WithEvents splitWorkspace As System.Windows.Forms.SplitContainer
    Friend WithEvents toolboxPanel As System.Windows.Forms.Panel
    Friend WithEvents lblToolboxTitle As System.Windows.Forms.Label
    Friend WithEvents toolboxButtons As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _btnToolText As System.Windows.Forms.Button
    Friend WithEvents _btnToolProductName As System.Windows.Forms.Button
    Friend WithEvents _btnToolPrice As System.Windows.Forms.Button
    Friend WithEvents _btnToolBarcode As System.Windows.Forms.Button
    Friend WithEvents _btnToolQr As System.Windows.Forms.Button
    Friend WithEvents _btnToolImage As System.Windows.Forms.Button
    Friend WithEvents _btnToolRectangle As System.Windows.Forms.Button
    Friend WithEvents _btnToolLine As System.Windows.Forms.Button
    Friend WithEvents _btnToolBorder As System.Windows.Forms.Button
    Friend WithEvents _propertyGrid As System.Windows.Forms.PropertyGrid
    Friend WithEvents quickScrollPanel As System.Windows.Forms.Panel
    Friend WithEvents quickPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblQuickTitle As System.Windows.Forms.Label
    Friend WithEvents lblQuickName As System.Windows.Forms.Label
    Friend WithEvents _txtQuickName As System.Windows.Forms.TextBox
    Friend WithEvents lblQuickBindTo As System.Windows.Forms.Label
    Friend WithEvents quickBindPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _cmbQuickBindTo As System.Windows.Forms.ComboBox
    Friend WithEvents _btnQuickBindBrowse As System.Windows.Forms.Button
    Friend WithEvents _btnQuickBarcodeSettings As System.Windows.Forms.Button
    Friend WithEvents lblQuickX As System.Windows.Forms.Label
    Friend WithEvents _nudQuickX As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblQuickY As System.Windows.Forms.Label
    Friend WithEvents _nudQuickY As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblQuickWidth As System.Windows.Forms.Label
    Friend WithEvents _nudQuickWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblQuickHeight As System.Windows.Forms.Label
    Friend WithEvents _nudQuickHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblQuickFont As System.Windows.Forms.Label
    Friend WithEvents _cmbQuickFont As System.Windows.Forms.ComboBox
    Friend WithEvents lblQuickFontSize As System.Windows.Forms.Label
    Friend WithEvents _nudQuickFontSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblQuickAlign As System.Windows.Forms.Label
    Friend WithEvents _cmbQuickAlign As System.Windows.Forms.ComboBox
    Friend WithEvents _chkQuickBold As System.Windows.Forms.CheckBox
    Friend WithEvents _chkQuickItalic As System.Windows.Forms.CheckBox
    Friend WithEvents _chkQuickUnderline As System.Windows.Forms.CheckBox
    Friend WithEvents _chkQuickRightToLeft As System.Windows.Forms.CheckBox
    Friend WithEvents _chkQuickVisible As System.Windows.Forms.CheckBox
    Friend WithEvents _chkQuickLocked As System.Windows.Forms.CheckBox
    Friend WithEvents lblQuickHelp As System.Windows.Forms.Label
    Friend WithEvents validationPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _btnRunValidation As System.Windows.Forms.Button
    Friend WithEvents _validationList As System.Windows.Forms.ListBox
End Class
End Namespace
