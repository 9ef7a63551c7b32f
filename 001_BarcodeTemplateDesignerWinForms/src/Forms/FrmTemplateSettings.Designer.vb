Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmTemplateSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents mainPanel As TableLayoutPanel
    Friend WithEvents lblTemplateCode As Label
    Friend WithEvents _txtTemplateCode As TextBox
    Friend WithEvents lblNameEn As Label
    Friend WithEvents _txtNameEn As TextBox
    Friend WithEvents lblNameAr As Label
    Friend WithEvents _txtNameAr As TextBox
    Friend WithEvents lblWidth As Label
    Friend WithEvents _nudWidth As NumericUpDown
    Friend WithEvents lblHeight As Label
    Friend WithEvents _nudHeight As NumericUpDown
    Friend WithEvents lblDpi As Label
    Friend WithEvents _cmbDpi As ComboBox
    Friend WithEvents _chkRespectPrintableArea As CheckBox
    Friend WithEvents lblPrintMarginLeft As Label
    Friend WithEvents _nudPrintMarginLeft As NumericUpDown
    Friend WithEvents lblPrintMarginTop As Label
    Friend WithEvents _nudPrintMarginTop As NumericUpDown
    Friend WithEvents lblPrintMarginRight As Label
    Friend WithEvents _nudPrintMarginRight As NumericUpDown
    Friend WithEvents lblPrintMarginBottom As Label
    Friend WithEvents _nudPrintMarginBottom As NumericUpDown
    Friend WithEvents lblBackgroundColor As Label
    Friend WithEvents colorPanel As TableLayoutPanel
    Friend WithEvents _txtBackgroundColor As TextBox
    Friend WithEvents _btnPickBackground As Button
    Friend WithEvents _chkGuideBorder As CheckBox
    Friend WithEvents lblGuideBorder As Label
    Friend WithEvents _nudGuideBorder As NumericUpDown
    Friend WithEvents buttonPanel As FlowLayoutPanel
    Friend WithEvents _btnOK As Button
    Friend WithEvents _btnCancel As Button


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mainPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.lblTemplateCode = New System.Windows.Forms.Label()
        Me._txtTemplateCode = New System.Windows.Forms.TextBox()
        Me.lblNameEn = New System.Windows.Forms.Label()
        Me._txtNameEn = New System.Windows.Forms.TextBox()
        Me.lblNameAr = New System.Windows.Forms.Label()
        Me._txtNameAr = New System.Windows.Forms.TextBox()
        Me.lblWidth = New System.Windows.Forms.Label()
        Me._nudWidth = New System.Windows.Forms.NumericUpDown()
        Me.lblHeight = New System.Windows.Forms.Label()
        Me._nudHeight = New System.Windows.Forms.NumericUpDown()
        Me.lblDpi = New System.Windows.Forms.Label()
        Me._cmbDpi = New System.Windows.Forms.ComboBox()
        Me._chkRespectPrintableArea = New System.Windows.Forms.CheckBox()
        Me.lblPrintMarginLeft = New System.Windows.Forms.Label()
        Me._nudPrintMarginLeft = New System.Windows.Forms.NumericUpDown()
        Me.lblPrintMarginTop = New System.Windows.Forms.Label()
        Me._nudPrintMarginTop = New System.Windows.Forms.NumericUpDown()
        Me.lblPrintMarginRight = New System.Windows.Forms.Label()
        Me._nudPrintMarginRight = New System.Windows.Forms.NumericUpDown()
        Me.lblPrintMarginBottom = New System.Windows.Forms.Label()
        Me._nudPrintMarginBottom = New System.Windows.Forms.NumericUpDown()
        Me.lblBackgroundColor = New System.Windows.Forms.Label()
        Me.colorPanel = New System.Windows.Forms.TableLayoutPanel()
        Me._txtBackgroundColor = New System.Windows.Forms.TextBox()
        Me._btnPickBackground = New System.Windows.Forms.Button()
        Me._chkGuideBorder = New System.Windows.Forms.CheckBox()
        Me.lblGuideBorder = New System.Windows.Forms.Label()
        Me._nudGuideBorder = New System.Windows.Forms.NumericUpDown()
        Me.buttonPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me._btnOK = New System.Windows.Forms.Button()
        Me._btnCancel = New System.Windows.Forms.Button()
        Me.mainPanel.SuspendLayout()
        CType(Me._nudWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._nudHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._nudPrintMarginLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._nudPrintMarginTop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._nudPrintMarginRight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._nudPrintMarginBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.colorPanel.SuspendLayout()
        CType(Me._nudGuideBorder, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.buttonPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'mainPanel
        '
        Me.mainPanel.ColumnCount = 2
        Me.mainPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 145.0!))
        Me.mainPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.mainPanel.Controls.Add(Me.lblTemplateCode, 0, 0)
        Me.mainPanel.Controls.Add(Me._txtTemplateCode, 1, 0)
        Me.mainPanel.Controls.Add(Me.lblNameEn, 0, 1)
        Me.mainPanel.Controls.Add(Me._txtNameEn, 1, 1)
        Me.mainPanel.Controls.Add(Me.lblNameAr, 0, 2)
        Me.mainPanel.Controls.Add(Me._txtNameAr, 1, 2)
        Me.mainPanel.Controls.Add(Me.lblWidth, 0, 3)
        Me.mainPanel.Controls.Add(Me._nudWidth, 1, 3)
        Me.mainPanel.Controls.Add(Me.lblHeight, 0, 4)
        Me.mainPanel.Controls.Add(Me._nudHeight, 1, 4)
        Me.mainPanel.Controls.Add(Me.lblDpi, 0, 5)
        Me.mainPanel.Controls.Add(Me._cmbDpi, 1, 5)
        Me.mainPanel.Controls.Add(Me._chkRespectPrintableArea, 1, 6)
        Me.mainPanel.Controls.Add(Me.lblPrintMarginLeft, 0, 7)
        Me.mainPanel.Controls.Add(Me._nudPrintMarginLeft, 1, 7)
        Me.mainPanel.Controls.Add(Me.lblPrintMarginTop, 0, 8)
        Me.mainPanel.Controls.Add(Me._nudPrintMarginTop, 1, 8)
        Me.mainPanel.Controls.Add(Me.lblPrintMarginRight, 0, 9)
        Me.mainPanel.Controls.Add(Me._nudPrintMarginRight, 1, 9)
        Me.mainPanel.Controls.Add(Me.lblPrintMarginBottom, 0, 10)
        Me.mainPanel.Controls.Add(Me._nudPrintMarginBottom, 1, 10)
        Me.mainPanel.Controls.Add(Me.lblBackgroundColor, 0, 11)
        Me.mainPanel.Controls.Add(Me.colorPanel, 1, 11)
        Me.mainPanel.Controls.Add(Me._chkGuideBorder, 1, 12)
        Me.mainPanel.Controls.Add(Me.lblGuideBorder, 0, 13)
        Me.mainPanel.Controls.Add(Me._nudGuideBorder, 1, 13)
        Me.mainPanel.Controls.Add(Me.buttonPanel, 0, 14)
        Me.mainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mainPanel.Location = New System.Drawing.Point(0, 0)
        Me.mainPanel.Name = "mainPanel"
        Me.mainPanel.Padding = New System.Windows.Forms.Padding(12)
        Me.mainPanel.RowCount = 15
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.mainPanel.Size = New System.Drawing.Size(484, 527)
        Me.mainPanel.TabIndex = 0
        '
        'lblTemplateCode
        '
        Me.lblTemplateCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTemplateCode.Location = New System.Drawing.Point(15, 12)
        Me.lblTemplateCode.Name = "lblTemplateCode"
        Me.lblTemplateCode.Size = New System.Drawing.Size(139, 32)
        Me.lblTemplateCode.TabIndex = 0
        Me.lblTemplateCode.Text = "Template code"
        Me.lblTemplateCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_txtTemplateCode
        '
        Me._txtTemplateCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtTemplateCode.Location = New System.Drawing.Point(160, 15)
        Me._txtTemplateCode.Name = "_txtTemplateCode"
        Me._txtTemplateCode.Size = New System.Drawing.Size(309, 20)
        Me._txtTemplateCode.TabIndex = 1
        '
        'lblNameEn
        '
        Me.lblNameEn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNameEn.Location = New System.Drawing.Point(15, 44)
        Me.lblNameEn.Name = "lblNameEn"
        Me.lblNameEn.Size = New System.Drawing.Size(139, 32)
        Me.lblNameEn.TabIndex = 2
        Me.lblNameEn.Text = "English name"
        Me.lblNameEn.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_txtNameEn
        '
        Me._txtNameEn.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtNameEn.Location = New System.Drawing.Point(160, 47)
        Me._txtNameEn.Name = "_txtNameEn"
        Me._txtNameEn.Size = New System.Drawing.Size(309, 20)
        Me._txtNameEn.TabIndex = 3
        '
        'lblNameAr
        '
        Me.lblNameAr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNameAr.Location = New System.Drawing.Point(15, 76)
        Me.lblNameAr.Name = "lblNameAr"
        Me.lblNameAr.Size = New System.Drawing.Size(139, 32)
        Me.lblNameAr.TabIndex = 4
        Me.lblNameAr.Text = "Arabic name"
        Me.lblNameAr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_txtNameAr
        '
        Me._txtNameAr.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtNameAr.Location = New System.Drawing.Point(160, 79)
        Me._txtNameAr.Name = "_txtNameAr"
        Me._txtNameAr.Size = New System.Drawing.Size(309, 20)
        Me._txtNameAr.TabIndex = 5
        '
        'lblWidth
        '
        Me.lblWidth.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblWidth.Location = New System.Drawing.Point(15, 108)
        Me.lblWidth.Name = "lblWidth"
        Me.lblWidth.Size = New System.Drawing.Size(139, 32)
        Me.lblWidth.TabIndex = 6
        Me.lblWidth.Text = "Width mm"
        Me.lblWidth.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_nudWidth
        '
        Me._nudWidth.DecimalPlaces = 2
        Me._nudWidth.Dock = System.Windows.Forms.DockStyle.Left
        Me._nudWidth.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me._nudWidth.Location = New System.Drawing.Point(160, 111)
        Me._nudWidth.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me._nudWidth.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me._nudWidth.Name = "_nudWidth"
        Me._nudWidth.Size = New System.Drawing.Size(120, 20)
        Me._nudWidth.TabIndex = 7
        Me._nudWidth.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'lblHeight
        '
        Me.lblHeight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblHeight.Location = New System.Drawing.Point(15, 140)
        Me.lblHeight.Name = "lblHeight"
        Me.lblHeight.Size = New System.Drawing.Size(139, 32)
        Me.lblHeight.TabIndex = 8
        Me.lblHeight.Text = "Height mm"
        Me.lblHeight.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_nudHeight
        '
        Me._nudHeight.DecimalPlaces = 2
        Me._nudHeight.Dock = System.Windows.Forms.DockStyle.Left
        Me._nudHeight.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me._nudHeight.Location = New System.Drawing.Point(160, 143)
        Me._nudHeight.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me._nudHeight.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me._nudHeight.Name = "_nudHeight"
        Me._nudHeight.Size = New System.Drawing.Size(120, 20)
        Me._nudHeight.TabIndex = 9
        Me._nudHeight.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'lblDpi
        '
        Me.lblDpi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDpi.Location = New System.Drawing.Point(15, 172)
        Me.lblDpi.Name = "lblDpi"
        Me.lblDpi.Size = New System.Drawing.Size(139, 32)
        Me.lblDpi.TabIndex = 10
        Me.lblDpi.Text = "DPI"
        Me.lblDpi.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_cmbDpi
        '
        Me._cmbDpi.Dock = System.Windows.Forms.DockStyle.Left
        Me._cmbDpi.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cmbDpi.Location = New System.Drawing.Point(160, 175)
        Me._cmbDpi.Name = "_cmbDpi"
        Me._cmbDpi.Size = New System.Drawing.Size(120, 21)
        Me._cmbDpi.TabIndex = 11
        '
        '_chkRespectPrintableArea
        '
        Me._chkRespectPrintableArea.AutoSize = True
        Me._chkRespectPrintableArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me._chkRespectPrintableArea.Location = New System.Drawing.Point(160, 207)
        Me._chkRespectPrintableArea.Name = "_chkRespectPrintableArea"
        Me._chkRespectPrintableArea.Size = New System.Drawing.Size(309, 26)
        Me._chkRespectPrintableArea.TabIndex = 12
        Me._chkRespectPrintableArea.Text = "Respect printer printable area"
        Me._chkRespectPrintableArea.UseVisualStyleBackColor = True
        '
        'lblPrintMarginLeft
        '
        Me.lblPrintMarginLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPrintMarginLeft.Location = New System.Drawing.Point(15, 236)
        Me.lblPrintMarginLeft.Name = "lblPrintMarginLeft"
        Me.lblPrintMarginLeft.Size = New System.Drawing.Size(139, 32)
        Me.lblPrintMarginLeft.TabIndex = 13
        Me.lblPrintMarginLeft.Text = "Print margin left mm"
        Me.lblPrintMarginLeft.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_nudPrintMarginLeft
        '
        Me._nudPrintMarginLeft.DecimalPlaces = 2
        Me._nudPrintMarginLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me._nudPrintMarginLeft.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me._nudPrintMarginLeft.Location = New System.Drawing.Point(160, 239)
        Me._nudPrintMarginLeft.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me._nudPrintMarginLeft.Name = "_nudPrintMarginLeft"
        Me._nudPrintMarginLeft.Size = New System.Drawing.Size(120, 20)
        Me._nudPrintMarginLeft.TabIndex = 14
        '
        'lblPrintMarginTop
        '
        Me.lblPrintMarginTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPrintMarginTop.Location = New System.Drawing.Point(15, 268)
        Me.lblPrintMarginTop.Name = "lblPrintMarginTop"
        Me.lblPrintMarginTop.Size = New System.Drawing.Size(139, 32)
        Me.lblPrintMarginTop.TabIndex = 15
        Me.lblPrintMarginTop.Text = "Print margin top mm"
        Me.lblPrintMarginTop.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_nudPrintMarginTop
        '
        Me._nudPrintMarginTop.DecimalPlaces = 2
        Me._nudPrintMarginTop.Dock = System.Windows.Forms.DockStyle.Left
        Me._nudPrintMarginTop.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me._nudPrintMarginTop.Location = New System.Drawing.Point(160, 271)
        Me._nudPrintMarginTop.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me._nudPrintMarginTop.Name = "_nudPrintMarginTop"
        Me._nudPrintMarginTop.Size = New System.Drawing.Size(120, 20)
        Me._nudPrintMarginTop.TabIndex = 16
        '
        'lblPrintMarginRight
        '
        Me.lblPrintMarginRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPrintMarginRight.Location = New System.Drawing.Point(15, 300)
        Me.lblPrintMarginRight.Name = "lblPrintMarginRight"
        Me.lblPrintMarginRight.Size = New System.Drawing.Size(139, 32)
        Me.lblPrintMarginRight.TabIndex = 17
        Me.lblPrintMarginRight.Text = "Print margin right mm"
        Me.lblPrintMarginRight.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_nudPrintMarginRight
        '
        Me._nudPrintMarginRight.DecimalPlaces = 2
        Me._nudPrintMarginRight.Dock = System.Windows.Forms.DockStyle.Left
        Me._nudPrintMarginRight.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me._nudPrintMarginRight.Location = New System.Drawing.Point(160, 303)
        Me._nudPrintMarginRight.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me._nudPrintMarginRight.Name = "_nudPrintMarginRight"
        Me._nudPrintMarginRight.Size = New System.Drawing.Size(120, 20)
        Me._nudPrintMarginRight.TabIndex = 18
        '
        'lblPrintMarginBottom
        '
        Me.lblPrintMarginBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPrintMarginBottom.Location = New System.Drawing.Point(15, 332)
        Me.lblPrintMarginBottom.Name = "lblPrintMarginBottom"
        Me.lblPrintMarginBottom.Size = New System.Drawing.Size(139, 32)
        Me.lblPrintMarginBottom.TabIndex = 19
        Me.lblPrintMarginBottom.Text = "Print margin bottom mm"
        Me.lblPrintMarginBottom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_nudPrintMarginBottom
        '
        Me._nudPrintMarginBottom.DecimalPlaces = 2
        Me._nudPrintMarginBottom.Dock = System.Windows.Forms.DockStyle.Left
        Me._nudPrintMarginBottom.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me._nudPrintMarginBottom.Location = New System.Drawing.Point(160, 335)
        Me._nudPrintMarginBottom.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me._nudPrintMarginBottom.Name = "_nudPrintMarginBottom"
        Me._nudPrintMarginBottom.Size = New System.Drawing.Size(120, 20)
        Me._nudPrintMarginBottom.TabIndex = 20
        '
        'lblBackgroundColor
        '
        Me.lblBackgroundColor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBackgroundColor.Location = New System.Drawing.Point(15, 364)
        Me.lblBackgroundColor.Name = "lblBackgroundColor"
        Me.lblBackgroundColor.Size = New System.Drawing.Size(139, 32)
        Me.lblBackgroundColor.TabIndex = 21
        Me.lblBackgroundColor.Text = "Background color"
        Me.lblBackgroundColor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'colorPanel
        '
        Me.colorPanel.ColumnCount = 2
        Me.colorPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.colorPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.colorPanel.Controls.Add(Me._txtBackgroundColor, 0, 0)
        Me.colorPanel.Controls.Add(Me._btnPickBackground, 1, 0)
        Me.colorPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.colorPanel.Location = New System.Drawing.Point(160, 367)
        Me.colorPanel.Name = "colorPanel"
        Me.colorPanel.RowCount = 1
        Me.colorPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.colorPanel.Size = New System.Drawing.Size(309, 26)
        Me.colorPanel.TabIndex = 22
        '
        '_txtBackgroundColor
        '
        Me._txtBackgroundColor.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtBackgroundColor.Location = New System.Drawing.Point(3, 3)
        Me._txtBackgroundColor.Name = "_txtBackgroundColor"
        Me._txtBackgroundColor.Size = New System.Drawing.Size(265, 20)
        Me._txtBackgroundColor.TabIndex = 0
        '
        '_btnPickBackground
        '
        Me._btnPickBackground.Dock = System.Windows.Forms.DockStyle.Fill
        Me._btnPickBackground.Location = New System.Drawing.Point(274, 3)
        Me._btnPickBackground.Name = "_btnPickBackground"
        Me._btnPickBackground.Size = New System.Drawing.Size(32, 20)
        Me._btnPickBackground.TabIndex = 1
        Me._btnPickBackground.Text = "..."
        Me._btnPickBackground.UseVisualStyleBackColor = True
        '
        '_chkGuideBorder
        '
        Me._chkGuideBorder.AutoSize = True
        Me._chkGuideBorder.Dock = System.Windows.Forms.DockStyle.Fill
        Me._chkGuideBorder.Location = New System.Drawing.Point(160, 399)
        Me._chkGuideBorder.Name = "_chkGuideBorder"
        Me._chkGuideBorder.Size = New System.Drawing.Size(309, 26)
        Me._chkGuideBorder.TabIndex = 23
        Me._chkGuideBorder.Text = "Show guide border"
        Me._chkGuideBorder.UseVisualStyleBackColor = True
        '
        'lblGuideBorder
        '
        Me.lblGuideBorder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblGuideBorder.Location = New System.Drawing.Point(15, 428)
        Me.lblGuideBorder.Name = "lblGuideBorder"
        Me.lblGuideBorder.Size = New System.Drawing.Size(139, 32)
        Me.lblGuideBorder.TabIndex = 24
        Me.lblGuideBorder.Text = "Guide border dots"
        Me.lblGuideBorder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_nudGuideBorder
        '
        Me._nudGuideBorder.Dock = System.Windows.Forms.DockStyle.Left
        Me._nudGuideBorder.Location = New System.Drawing.Point(160, 431)
        Me._nudGuideBorder.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me._nudGuideBorder.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me._nudGuideBorder.Name = "_nudGuideBorder"
        Me._nudGuideBorder.Size = New System.Drawing.Size(120, 20)
        Me._nudGuideBorder.TabIndex = 25
        Me._nudGuideBorder.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'buttonPanel
        '
        Me.mainPanel.SetColumnSpan(Me.buttonPanel, 2)
        Me.buttonPanel.Controls.Add(Me._btnOK)
        Me.buttonPanel.Controls.Add(Me._btnCancel)
        Me.buttonPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.buttonPanel.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.buttonPanel.Location = New System.Drawing.Point(15, 463)
        Me.buttonPanel.Name = "buttonPanel"
        Me.buttonPanel.Size = New System.Drawing.Size(454, 49)
        Me.buttonPanel.TabIndex = 26
        '
        '_btnOK
        '
        Me._btnOK.Location = New System.Drawing.Point(361, 3)
        Me._btnOK.Name = "_btnOK"
        Me._btnOK.Size = New System.Drawing.Size(90, 28)
        Me._btnOK.TabIndex = 0
        Me._btnOK.Text = "OK"
        Me._btnOK.UseVisualStyleBackColor = True
        '
        '_btnCancel
        '
        Me._btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._btnCancel.Location = New System.Drawing.Point(265, 3)
        Me._btnCancel.Name = "_btnCancel"
        Me._btnCancel.Size = New System.Drawing.Size(90, 28)
        Me._btnCancel.TabIndex = 1
        Me._btnCancel.Text = "Cancel"
        Me._btnCancel.UseVisualStyleBackColor = True
        '
        'FrmTemplateSettings
        '
        Me.AcceptButton = Me._btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me._btnCancel
        Me.ClientSize = New System.Drawing.Size(484, 527)
        Me.Controls.Add(Me.mainPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmTemplateSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Template Settings"
        Me.mainPanel.ResumeLayout(False)
        Me.mainPanel.PerformLayout()
        CType(Me._nudWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._nudHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._nudPrintMarginLeft, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._nudPrintMarginTop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._nudPrintMarginRight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._nudPrintMarginBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.colorPanel.ResumeLayout(False)
        Me.colorPanel.PerformLayout()
        CType(Me._nudGuideBorder, System.ComponentModel.ISupportInitialize).EndInit()
        Me.buttonPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
