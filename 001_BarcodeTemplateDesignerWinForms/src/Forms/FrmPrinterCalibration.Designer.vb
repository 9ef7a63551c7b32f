Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPrinterCalibration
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mainPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.lblProfileName = New System.Windows.Forms.Label()
        Me._txtProfileName = New System.Windows.Forms.TextBox()
        Me.lblPrinter = New System.Windows.Forms.Label()
        Me._cmbPrinter = New System.Windows.Forms.ComboBox()
        Me.lblPrinterMode = New System.Windows.Forms.Label()
        Me._cmbPrinterMode = New System.Windows.Forms.ComboBox()
        Me.lblXOffset = New System.Windows.Forms.Label()
        Me._nudXOffset = New System.Windows.Forms.NumericUpDown()
        Me.lblYOffset = New System.Windows.Forms.Label()
        Me._nudYOffset = New System.Windows.Forms.NumericUpDown()
        Me.lblScale = New System.Windows.Forms.Label()
        Me._nudScale = New System.Windows.Forms.NumericUpDown()
        Me.lblDarkness = New System.Windows.Forms.Label()
        Me._nudDarkness = New System.Windows.Forms.NumericUpDown()
        Me.lblSpeed = New System.Windows.Forms.Label()
        Me._nudSpeed = New System.Windows.Forms.NumericUpDown()
        Me.lblMediaMode = New System.Windows.Forms.Label()
        Me._cmbMediaMode = New System.Windows.Forms.ComboBox()
        Me.lblWindowsBitmapLayout = New System.Windows.Forms.Label()
        Me._cmbWindowsBitmapLayout = New System.Windows.Forms.ComboBox()
        Me.lblHelp = New System.Windows.Forms.Label()
        Me.buttonPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me._btnClose = New System.Windows.Forms.Button()
        Me._btnTestPrint = New System.Windows.Forms.Button()
        Me._btnSaveProfile = New System.Windows.Forms.Button()
        Me._btnLoadProfile = New System.Windows.Forms.Button()
        Me._btnReset = New System.Windows.Forms.Button()
        Me.mainPanel.SuspendLayout()
        CType(Me._nudXOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._nudYOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._nudScale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._nudDarkness, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._nudSpeed, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.buttonPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'mainPanel
        '
        Me.mainPanel.ColumnCount = 2
        Me.mainPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 145.0!))
        Me.mainPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.mainPanel.Controls.Add(Me.lblProfileName, 0, 0)
        Me.mainPanel.Controls.Add(Me._txtProfileName, 1, 0)
        Me.mainPanel.Controls.Add(Me.lblPrinter, 0, 1)
        Me.mainPanel.Controls.Add(Me._cmbPrinter, 1, 1)
        Me.mainPanel.Controls.Add(Me.lblPrinterMode, 0, 2)
        Me.mainPanel.Controls.Add(Me._cmbPrinterMode, 1, 2)
        Me.mainPanel.Controls.Add(Me.lblXOffset, 0, 3)
        Me.mainPanel.Controls.Add(Me._nudXOffset, 1, 3)
        Me.mainPanel.Controls.Add(Me.lblYOffset, 0, 4)
        Me.mainPanel.Controls.Add(Me._nudYOffset, 1, 4)
        Me.mainPanel.Controls.Add(Me.lblScale, 0, 5)
        Me.mainPanel.Controls.Add(Me._nudScale, 1, 5)
        Me.mainPanel.Controls.Add(Me.lblDarkness, 0, 6)
        Me.mainPanel.Controls.Add(Me._nudDarkness, 1, 6)
        Me.mainPanel.Controls.Add(Me.lblSpeed, 0, 7)
        Me.mainPanel.Controls.Add(Me._nudSpeed, 1, 7)
        Me.mainPanel.Controls.Add(Me.lblMediaMode, 0, 8)
        Me.mainPanel.Controls.Add(Me._cmbMediaMode, 1, 8)
        Me.mainPanel.Controls.Add(Me.lblWindowsBitmapLayout, 0, 9)
        Me.mainPanel.Controls.Add(Me._cmbWindowsBitmapLayout, 1, 9)
        Me.mainPanel.Controls.Add(Me.lblHelp, 0, 10)
        Me.mainPanel.Controls.Add(Me.buttonPanel, 0, 11)
        Me.mainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mainPanel.Location = New System.Drawing.Point(0, 0)
        Me.mainPanel.Name = "mainPanel"
        Me.mainPanel.Padding = New System.Windows.Forms.Padding(12)
        Me.mainPanel.RowCount = 12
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
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 74.0!))
        Me.mainPanel.Size = New System.Drawing.Size(560, 470)
        Me.mainPanel.TabIndex = 0
        '
        'lblProfileName
        '
        Me.lblProfileName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblProfileName.Location = New System.Drawing.Point(15, 12)
        Me.lblProfileName.Name = "lblProfileName"
        Me.lblProfileName.Size = New System.Drawing.Size(139, 32)
        Me.lblProfileName.TabIndex = 0
        Me.lblProfileName.Text = "Profile name"
        Me.lblProfileName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_txtProfileName
        '
        Me._txtProfileName.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtProfileName.Location = New System.Drawing.Point(160, 15)
        Me._txtProfileName.Name = "_txtProfileName"
        Me._txtProfileName.Size = New System.Drawing.Size(385, 20)
        Me._txtProfileName.TabIndex = 1
        '
        'lblPrinter
        '
        Me.lblPrinter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPrinter.Location = New System.Drawing.Point(15, 44)
        Me.lblPrinter.Name = "lblPrinter"
        Me.lblPrinter.Size = New System.Drawing.Size(139, 32)
        Me.lblPrinter.TabIndex = 2
        Me.lblPrinter.Text = "Printer"
        Me.lblPrinter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_cmbPrinter
        '
        Me._cmbPrinter.Dock = System.Windows.Forms.DockStyle.Left
        Me._cmbPrinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cmbPrinter.FormattingEnabled = True
        Me._cmbPrinter.Location = New System.Drawing.Point(160, 47)
        Me._cmbPrinter.Name = "_cmbPrinter"
        Me._cmbPrinter.Size = New System.Drawing.Size(280, 21)
        Me._cmbPrinter.TabIndex = 3
        '
        'lblPrinterMode
        '
        Me.lblPrinterMode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPrinterMode.Location = New System.Drawing.Point(15, 76)
        Me.lblPrinterMode.Name = "lblPrinterMode"
        Me.lblPrinterMode.Size = New System.Drawing.Size(139, 32)
        Me.lblPrinterMode.TabIndex = 4
        Me.lblPrinterMode.Text = "Printer mode"
        Me.lblPrinterMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_cmbPrinterMode
        '
        Me._cmbPrinterMode.Dock = System.Windows.Forms.DockStyle.Left
        Me._cmbPrinterMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cmbPrinterMode.FormattingEnabled = True
        Me._cmbPrinterMode.Location = New System.Drawing.Point(160, 79)
        Me._cmbPrinterMode.Name = "_cmbPrinterMode"
        Me._cmbPrinterMode.Size = New System.Drawing.Size(180, 21)
        Me._cmbPrinterMode.TabIndex = 5
        '
        'lblXOffset
        '
        Me.lblXOffset.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblXOffset.Location = New System.Drawing.Point(15, 108)
        Me.lblXOffset.Name = "lblXOffset"
        Me.lblXOffset.Size = New System.Drawing.Size(139, 32)
        Me.lblXOffset.TabIndex = 6
        Me.lblXOffset.Text = "X offset mm"
        Me.lblXOffset.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_nudXOffset
        '
        Me._nudXOffset.DecimalPlaces = 2
        Me._nudXOffset.Dock = System.Windows.Forms.DockStyle.Left
        Me._nudXOffset.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me._nudXOffset.Location = New System.Drawing.Point(160, 111)
        Me._nudXOffset.Minimum = New Decimal(New Integer() {100, 0, 0, -2147483648})
        Me._nudXOffset.Name = "_nudXOffset"
        Me._nudXOffset.Size = New System.Drawing.Size(120, 20)
        Me._nudXOffset.TabIndex = 7
        '
        'lblYOffset
        '
        Me.lblYOffset.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblYOffset.Location = New System.Drawing.Point(15, 140)
        Me.lblYOffset.Name = "lblYOffset"
        Me.lblYOffset.Size = New System.Drawing.Size(139, 32)
        Me.lblYOffset.TabIndex = 8
        Me.lblYOffset.Text = "Y offset mm"
        Me.lblYOffset.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_nudYOffset
        '
        Me._nudYOffset.DecimalPlaces = 2
        Me._nudYOffset.Dock = System.Windows.Forms.DockStyle.Left
        Me._nudYOffset.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me._nudYOffset.Location = New System.Drawing.Point(160, 143)
        Me._nudYOffset.Minimum = New Decimal(New Integer() {100, 0, 0, -2147483648})
        Me._nudYOffset.Name = "_nudYOffset"
        Me._nudYOffset.Size = New System.Drawing.Size(120, 20)
        Me._nudYOffset.TabIndex = 9
        '
        'lblScale
        '
        Me.lblScale.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblScale.Location = New System.Drawing.Point(15, 172)
        Me.lblScale.Name = "lblScale"
        Me.lblScale.Size = New System.Drawing.Size(139, 32)
        Me.lblScale.TabIndex = 10
        Me.lblScale.Text = "Scale percent"
        Me.lblScale.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_nudScale
        '
        Me._nudScale.DecimalPlaces = 2
        Me._nudScale.Dock = System.Windows.Forms.DockStyle.Left
        Me._nudScale.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me._nudScale.Location = New System.Drawing.Point(160, 175)
        Me._nudScale.Maximum = New Decimal(New Integer() {150, 0, 0, 0})
        Me._nudScale.Minimum = New Decimal(New Integer() {50, 0, 0, 0})
        Me._nudScale.Name = "_nudScale"
        Me._nudScale.Size = New System.Drawing.Size(120, 20)
        Me._nudScale.TabIndex = 11
        Me._nudScale.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'lblDarkness
        '
        Me.lblDarkness.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDarkness.Location = New System.Drawing.Point(15, 204)
        Me.lblDarkness.Name = "lblDarkness"
        Me.lblDarkness.Size = New System.Drawing.Size(139, 32)
        Me.lblDarkness.TabIndex = 12
        Me.lblDarkness.Text = "Darkness"
        Me.lblDarkness.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_nudDarkness
        '
        Me._nudDarkness.Dock = System.Windows.Forms.DockStyle.Left
        Me._nudDarkness.Location = New System.Drawing.Point(160, 207)
        Me._nudDarkness.Maximum = New Decimal(New Integer() {30, 0, 0, 0})
        Me._nudDarkness.Name = "_nudDarkness"
        Me._nudDarkness.Size = New System.Drawing.Size(120, 20)
        Me._nudDarkness.TabIndex = 13
        Me._nudDarkness.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'lblSpeed
        '
        Me.lblSpeed.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSpeed.Location = New System.Drawing.Point(15, 236)
        Me.lblSpeed.Name = "lblSpeed"
        Me.lblSpeed.Size = New System.Drawing.Size(139, 32)
        Me.lblSpeed.TabIndex = 14
        Me.lblSpeed.Text = "Speed"
        Me.lblSpeed.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_nudSpeed
        '
        Me._nudSpeed.Dock = System.Windows.Forms.DockStyle.Left
        Me._nudSpeed.Location = New System.Drawing.Point(160, 239)
        Me._nudSpeed.Maximum = New Decimal(New Integer() {14, 0, 0, 0})
        Me._nudSpeed.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me._nudSpeed.Name = "_nudSpeed"
        Me._nudSpeed.Size = New System.Drawing.Size(120, 20)
        Me._nudSpeed.TabIndex = 15
        Me._nudSpeed.Value = New Decimal(New Integer() {4, 0, 0, 0})
        '
        'lblMediaMode
        '
        Me.lblMediaMode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMediaMode.Location = New System.Drawing.Point(15, 268)
        Me.lblMediaMode.Name = "lblMediaMode"
        Me.lblMediaMode.Size = New System.Drawing.Size(139, 32)
        Me.lblMediaMode.TabIndex = 16
        Me.lblMediaMode.Text = "Media mode"
        Me.lblMediaMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_cmbMediaMode
        '
        Me._cmbMediaMode.Dock = System.Windows.Forms.DockStyle.Left
        Me._cmbMediaMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cmbMediaMode.FormattingEnabled = True
        Me._cmbMediaMode.Location = New System.Drawing.Point(160, 271)
        Me._cmbMediaMode.Name = "_cmbMediaMode"
        Me._cmbMediaMode.Size = New System.Drawing.Size(180, 21)
        Me._cmbMediaMode.TabIndex = 17
        '
        'lblWindowsBitmapLayout
        '
        Me.lblWindowsBitmapLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblWindowsBitmapLayout.Location = New System.Drawing.Point(15, 300)
        Me.lblWindowsBitmapLayout.Name = "lblWindowsBitmapLayout"
        Me.lblWindowsBitmapLayout.Size = New System.Drawing.Size(139, 32)
        Me.lblWindowsBitmapLayout.TabIndex = 18
        Me.lblWindowsBitmapLayout.Text = "WindowsBitmap layout"
        Me.lblWindowsBitmapLayout.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_cmbWindowsBitmapLayout
        '
        Me._cmbWindowsBitmapLayout.Dock = System.Windows.Forms.DockStyle.Left
        Me._cmbWindowsBitmapLayout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cmbWindowsBitmapLayout.FormattingEnabled = True
        Me._cmbWindowsBitmapLayout.Location = New System.Drawing.Point(160, 303)
        Me._cmbWindowsBitmapLayout.Name = "_cmbWindowsBitmapLayout"
        Me._cmbWindowsBitmapLayout.Size = New System.Drawing.Size(220, 21)
        Me._cmbWindowsBitmapLayout.TabIndex = 19
        '
        'lblHelp
        '
        Me.mainPanel.SetColumnSpan(Me.lblHelp, 2)
        Me.lblHelp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblHelp.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblHelp.Location = New System.Drawing.Point(15, 332)
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.lblHelp.Size = New System.Drawing.Size(530, 52)
        Me.lblHelp.TabIndex = 20
        Me.lblHelp.Text = "Use calibration to record real-printer offsets, scale correction, darkness, speed" &
    ", media type, and WindowsBitmap page placement."
        '
        'buttonPanel
        '
        Me.mainPanel.SetColumnSpan(Me.buttonPanel, 2)
        Me.buttonPanel.Controls.Add(Me._btnClose)
        Me.buttonPanel.Controls.Add(Me._btnTestPrint)
        Me.buttonPanel.Controls.Add(Me._btnSaveProfile)
        Me.buttonPanel.Controls.Add(Me._btnLoadProfile)
        Me.buttonPanel.Controls.Add(Me._btnReset)
        Me.buttonPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.buttonPanel.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.buttonPanel.Location = New System.Drawing.Point(15, 387)
        Me.buttonPanel.Name = "buttonPanel"
        Me.buttonPanel.Size = New System.Drawing.Size(530, 68)
        Me.buttonPanel.TabIndex = 21
        '
        '_btnClose
        '
        Me._btnClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me._btnClose.Location = New System.Drawing.Point(443, 3)
        Me._btnClose.Name = "_btnClose"
        Me._btnClose.Size = New System.Drawing.Size(84, 28)
        Me._btnClose.TabIndex = 0
        Me._btnClose.Text = "Close"
        Me._btnClose.UseVisualStyleBackColor = True
        '
        '_btnTestPrint
        '
        Me._btnTestPrint.Location = New System.Drawing.Point(353, 3)
        Me._btnTestPrint.Name = "_btnTestPrint"
        Me._btnTestPrint.Size = New System.Drawing.Size(84, 28)
        Me._btnTestPrint.TabIndex = 1
        Me._btnTestPrint.Text = "Print Test"
        Me._btnTestPrint.UseVisualStyleBackColor = True
        '
        '_btnSaveProfile
        '
        Me._btnSaveProfile.Location = New System.Drawing.Point(255, 3)
        Me._btnSaveProfile.Name = "_btnSaveProfile"
        Me._btnSaveProfile.Size = New System.Drawing.Size(92, 28)
        Me._btnSaveProfile.TabIndex = 2
        Me._btnSaveProfile.Text = "Save Profile"
        Me._btnSaveProfile.UseVisualStyleBackColor = True
        '
        '_btnLoadProfile
        '
        Me._btnLoadProfile.Location = New System.Drawing.Point(157, 3)
        Me._btnLoadProfile.Name = "_btnLoadProfile"
        Me._btnLoadProfile.Size = New System.Drawing.Size(92, 28)
        Me._btnLoadProfile.TabIndex = 3
        Me._btnLoadProfile.Text = "Load Profile"
        Me._btnLoadProfile.UseVisualStyleBackColor = True
        '
        '_btnReset
        '
        Me._btnReset.Location = New System.Drawing.Point(67, 3)
        Me._btnReset.Name = "_btnReset"
        Me._btnReset.Size = New System.Drawing.Size(84, 28)
        Me._btnReset.TabIndex = 4
        Me._btnReset.Text = "Reset"
        Me._btnReset.UseVisualStyleBackColor = True
        '
        'FrmPrinterCalibration
        '
        Me.AcceptButton = Me._btnClose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me._btnClose
        Me.ClientSize = New System.Drawing.Size(560, 470)
        Me.Controls.Add(Me.mainPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmPrinterCalibration"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Printer Calibration"
        Me.mainPanel.ResumeLayout(False)
        Me.mainPanel.PerformLayout()
        CType(Me._nudXOffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._nudYOffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._nudScale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._nudDarkness, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._nudSpeed, System.ComponentModel.ISupportInitialize).EndInit()
        Me.buttonPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents mainPanel As TableLayoutPanel
    Friend WithEvents lblProfileName As Label
    Friend WithEvents _txtProfileName As TextBox
    Friend WithEvents lblPrinter As Label
    Friend WithEvents _cmbPrinter As ComboBox
    Friend WithEvents lblPrinterMode As Label
    Friend WithEvents _cmbPrinterMode As ComboBox
    Friend WithEvents lblXOffset As Label
    Friend WithEvents _nudXOffset As NumericUpDown
    Friend WithEvents lblYOffset As Label
    Friend WithEvents _nudYOffset As NumericUpDown
    Friend WithEvents lblScale As Label
    Friend WithEvents _nudScale As NumericUpDown
    Friend WithEvents lblDarkness As Label
    Friend WithEvents _nudDarkness As NumericUpDown
    Friend WithEvents lblSpeed As Label
    Friend WithEvents _nudSpeed As NumericUpDown
    Friend WithEvents lblMediaMode As Label
    Friend WithEvents _cmbMediaMode As ComboBox
    Friend WithEvents lblWindowsBitmapLayout As Label
    Friend WithEvents _cmbWindowsBitmapLayout As ComboBox
    Friend WithEvents lblHelp As Label
    Friend WithEvents buttonPanel As FlowLayoutPanel
    Friend WithEvents _btnClose As Button
    Friend WithEvents _btnTestPrint As Button
    Friend WithEvents _btnSaveProfile As Button
    Friend WithEvents _btnLoadProfile As Button
    Friend WithEvents _btnReset As Button
End Class
End Namespace
