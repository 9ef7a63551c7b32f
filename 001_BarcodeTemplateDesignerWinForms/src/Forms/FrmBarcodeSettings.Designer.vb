Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmBarcodeSettings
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
        Me.lblValueExpression = New System.Windows.Forms.Label()
        Me.expressionPanel = New System.Windows.Forms.TableLayoutPanel()
        Me._txtValueExpression = New System.Windows.Forms.TextBox()
        Me._btnExpressionBrowse = New System.Windows.Forms.Button()
        Me.lblAutoDetectMode = New System.Windows.Forms.Label()
        Me._cmbAutoDetectMode = New System.Windows.Forms.ComboBox()
        Me.lblSymbology = New System.Windows.Forms.Label()
        Me._cmbSymbology = New System.Windows.Forms.ComboBox()
        Me.lblVisualStyle = New System.Windows.Forms.Label()
        Me._cmbVisualStyle = New System.Windows.Forms.ComboBox()
        Me._chkShowText = New System.Windows.Forms.CheckBox()
        Me.lblQuietZone = New System.Windows.Forms.Label()
        Me._nudQuietZone = New System.Windows.Forms.NumericUpDown()
        Me._chkAutoCheckDigit = New System.Windows.Forms.CheckBox()
        Me.lblFont = New System.Windows.Forms.Label()
        Me._cmbFont = New System.Windows.Forms.ComboBox()
        Me.lblFontSize = New System.Windows.Forms.Label()
        Me._nudFontSize = New System.Windows.Forms.NumericUpDown()
        Me.lblRotation = New System.Windows.Forms.Label()
        Me._cmbRotation = New System.Windows.Forms.ComboBox()
        Me.lblHelp = New System.Windows.Forms.Label()
        Me.buttonPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me._btnOK = New System.Windows.Forms.Button()
        Me._btnCancel = New System.Windows.Forms.Button()
        Me.mainPanel.SuspendLayout
        Me.expressionPanel.SuspendLayout
        CType(Me._nudQuietZone,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me._nudFontSize,System.ComponentModel.ISupportInitialize).BeginInit
        Me.buttonPanel.SuspendLayout
        Me.SuspendLayout
        '
        'mainPanel
        '
        Me.mainPanel.ColumnCount = 2
        Me.mainPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130!))
        Me.mainPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.mainPanel.Controls.Add(Me.lblValueExpression, 0, 0)
        Me.mainPanel.Controls.Add(Me.expressionPanel, 1, 0)
        Me.mainPanel.Controls.Add(Me.lblAutoDetectMode, 0, 1)
        Me.mainPanel.Controls.Add(Me._cmbAutoDetectMode, 1, 1)
        Me.mainPanel.Controls.Add(Me.lblSymbology, 0, 2)
        Me.mainPanel.Controls.Add(Me._cmbSymbology, 1, 2)
        Me.mainPanel.Controls.Add(Me.lblVisualStyle, 0, 3)
        Me.mainPanel.Controls.Add(Me._cmbVisualStyle, 1, 3)
        Me.mainPanel.Controls.Add(Me._chkShowText, 1, 4)
        Me.mainPanel.Controls.Add(Me.lblQuietZone, 0, 5)
        Me.mainPanel.Controls.Add(Me._nudQuietZone, 1, 5)
        Me.mainPanel.Controls.Add(Me._chkAutoCheckDigit, 1, 6)
        Me.mainPanel.Controls.Add(Me.lblFont, 0, 7)
        Me.mainPanel.Controls.Add(Me._cmbFont, 1, 7)
        Me.mainPanel.Controls.Add(Me.lblFontSize, 0, 8)
        Me.mainPanel.Controls.Add(Me._nudFontSize, 1, 8)
        Me.mainPanel.Controls.Add(Me.lblRotation, 0, 9)
        Me.mainPanel.Controls.Add(Me._cmbRotation, 1, 9)
        Me.mainPanel.Controls.Add(Me.lblHelp, 0, 10)
        Me.mainPanel.Controls.Add(Me.buttonPanel, 0, 11)
        Me.mainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mainPanel.Location = New System.Drawing.Point(0, 0)
        Me.mainPanel.Name = "mainPanel"
        Me.mainPanel.Padding = New System.Windows.Forms.Padding(12)
        Me.mainPanel.RowCount = 12
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 44!))
        Me.mainPanel.Size = New System.Drawing.Size(520, 454)
        Me.mainPanel.TabIndex = 0
        '
        'lblValueExpression
        '
        Me.lblValueExpression.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblValueExpression.Location = New System.Drawing.Point(15, 12)
        Me.lblValueExpression.Name = "lblValueExpression"
        Me.lblValueExpression.Size = New System.Drawing.Size(124, 32)
        Me.lblValueExpression.TabIndex = 0
        Me.lblValueExpression.Text = "Value expression"
        Me.lblValueExpression.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'expressionPanel
        '
        Me.expressionPanel.ColumnCount = 2
        Me.expressionPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.expressionPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 38!))
        Me.expressionPanel.Controls.Add(Me._txtValueExpression, 0, 0)
        Me.expressionPanel.Controls.Add(Me._btnExpressionBrowse, 1, 0)
        Me.expressionPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.expressionPanel.Location = New System.Drawing.Point(145, 15)
        Me.expressionPanel.Name = "expressionPanel"
        Me.expressionPanel.RowCount = 1
        Me.expressionPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.expressionPanel.Size = New System.Drawing.Size(360, 26)
        Me.expressionPanel.TabIndex = 1
        '
        '_txtValueExpression
        '
        Me._txtValueExpression.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtValueExpression.Location = New System.Drawing.Point(3, 3)
        Me._txtValueExpression.Name = "_txtValueExpression"
        Me._txtValueExpression.Size = New System.Drawing.Size(316, 20)
        Me._txtValueExpression.TabIndex = 0
        '
        '_btnExpressionBrowse
        '
        Me._btnExpressionBrowse.Dock = System.Windows.Forms.DockStyle.Fill
        Me._btnExpressionBrowse.Location = New System.Drawing.Point(325, 3)
        Me._btnExpressionBrowse.Name = "_btnExpressionBrowse"
        Me._btnExpressionBrowse.Size = New System.Drawing.Size(32, 20)
        Me._btnExpressionBrowse.TabIndex = 1
        Me._btnExpressionBrowse.Text = "..."
        Me._btnExpressionBrowse.UseVisualStyleBackColor = true
        '
        'lblAutoDetectMode
        '
        Me.lblAutoDetectMode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblAutoDetectMode.Location = New System.Drawing.Point(15, 44)
        Me.lblAutoDetectMode.Name = "lblAutoDetectMode"
        Me.lblAutoDetectMode.Size = New System.Drawing.Size(124, 32)
        Me.lblAutoDetectMode.TabIndex = 2
        Me.lblAutoDetectMode.Text = "Auto detect mode"
        Me.lblAutoDetectMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_cmbAutoDetectMode
        '
        Me._cmbAutoDetectMode.Dock = System.Windows.Forms.DockStyle.Fill
        Me._cmbAutoDetectMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cmbAutoDetectMode.FormattingEnabled = true
        Me._cmbAutoDetectMode.Location = New System.Drawing.Point(145, 47)
        Me._cmbAutoDetectMode.Name = "_cmbAutoDetectMode"
        Me._cmbAutoDetectMode.Size = New System.Drawing.Size(360, 21)
        Me._cmbAutoDetectMode.TabIndex = 3
        '
        'lblSymbology
        '
        Me.lblSymbology.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSymbology.Location = New System.Drawing.Point(15, 76)
        Me.lblSymbology.Name = "lblSymbology"
        Me.lblSymbology.Size = New System.Drawing.Size(124, 32)
        Me.lblSymbology.TabIndex = 4
        Me.lblSymbology.Text = "Symbology"
        Me.lblSymbology.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_cmbSymbology
        '
        Me._cmbSymbology.Dock = System.Windows.Forms.DockStyle.Fill
        Me._cmbSymbology.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cmbSymbology.FormattingEnabled = true
        Me._cmbSymbology.Location = New System.Drawing.Point(145, 79)
        Me._cmbSymbology.Name = "_cmbSymbology"
        Me._cmbSymbology.Size = New System.Drawing.Size(360, 21)
        Me._cmbSymbology.TabIndex = 5
        '
        'lblVisualStyle
        '
        Me.lblVisualStyle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblVisualStyle.Location = New System.Drawing.Point(15, 108)
        Me.lblVisualStyle.Name = "lblVisualStyle"
        Me.lblVisualStyle.Size = New System.Drawing.Size(124, 32)
        Me.lblVisualStyle.TabIndex = 6
        Me.lblVisualStyle.Text = "Visual style"
        Me.lblVisualStyle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_cmbVisualStyle
        '
        Me._cmbVisualStyle.Dock = System.Windows.Forms.DockStyle.Fill
        Me._cmbVisualStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cmbVisualStyle.FormattingEnabled = true
        Me._cmbVisualStyle.Location = New System.Drawing.Point(145, 111)
        Me._cmbVisualStyle.Name = "_cmbVisualStyle"
        Me._cmbVisualStyle.Size = New System.Drawing.Size(360, 21)
        Me._cmbVisualStyle.TabIndex = 7
        '
        '_chkShowText
        '
        Me._chkShowText.AutoSize = true
        Me._chkShowText.Dock = System.Windows.Forms.DockStyle.Fill
        Me._chkShowText.Location = New System.Drawing.Point(145, 143)
        Me._chkShowText.Name = "_chkShowText"
        Me._chkShowText.Size = New System.Drawing.Size(360, 26)
        Me._chkShowText.TabIndex = 8
        Me._chkShowText.Text = "Show human readable text"
        Me._chkShowText.UseVisualStyleBackColor = true
        '
        'lblQuietZone
        '
        Me.lblQuietZone.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblQuietZone.Location = New System.Drawing.Point(15, 172)
        Me.lblQuietZone.Name = "lblQuietZone"
        Me.lblQuietZone.Size = New System.Drawing.Size(124, 32)
        Me.lblQuietZone.TabIndex = 9
        Me.lblQuietZone.Text = "Quiet zone pixels"
        Me.lblQuietZone.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_nudQuietZone
        '
        Me._nudQuietZone.Dock = System.Windows.Forms.DockStyle.Left
        Me._nudQuietZone.Location = New System.Drawing.Point(145, 175)
        Me._nudQuietZone.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me._nudQuietZone.Name = "_nudQuietZone"
        Me._nudQuietZone.Size = New System.Drawing.Size(120, 20)
        Me._nudQuietZone.TabIndex = 10
        Me._nudQuietZone.Value = New Decimal(New Integer() {8, 0, 0, 0})
        '
        '_chkAutoCheckDigit
        '
        Me._chkAutoCheckDigit.AutoSize = true
        Me._chkAutoCheckDigit.Dock = System.Windows.Forms.DockStyle.Fill
        Me._chkAutoCheckDigit.Location = New System.Drawing.Point(145, 207)
        Me._chkAutoCheckDigit.Name = "_chkAutoCheckDigit"
        Me._chkAutoCheckDigit.Size = New System.Drawing.Size(360, 26)
        Me._chkAutoCheckDigit.TabIndex = 11
        Me._chkAutoCheckDigit.Text = "Auto check digit"
        Me._chkAutoCheckDigit.UseVisualStyleBackColor = true
        '
        'lblFont
        '
        Me.lblFont.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFont.Location = New System.Drawing.Point(15, 236)
        Me.lblFont.Name = "lblFont"
        Me.lblFont.Size = New System.Drawing.Size(124, 32)
        Me.lblFont.TabIndex = 12
        Me.lblFont.Text = "Text font"
        Me.lblFont.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_cmbFont
        '
        Me._cmbFont.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me._cmbFont.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me._cmbFont.Dock = System.Windows.Forms.DockStyle.Fill
        Me._cmbFont.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cmbFont.FormattingEnabled = true
        Me._cmbFont.Location = New System.Drawing.Point(145, 239)
        Me._cmbFont.Name = "_cmbFont"
        Me._cmbFont.Size = New System.Drawing.Size(360, 21)
        Me._cmbFont.TabIndex = 13
        '
        'lblFontSize
        '
        Me.lblFontSize.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFontSize.Location = New System.Drawing.Point(15, 268)
        Me.lblFontSize.Name = "lblFontSize"
        Me.lblFontSize.Size = New System.Drawing.Size(124, 32)
        Me.lblFontSize.TabIndex = 14
        Me.lblFontSize.Text = "Text size"
        Me.lblFontSize.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_nudFontSize
        '
        Me._nudFontSize.DecimalPlaces = 1
        Me._nudFontSize.Dock = System.Windows.Forms.DockStyle.Left
        Me._nudFontSize.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me._nudFontSize.Location = New System.Drawing.Point(145, 271)
        Me._nudFontSize.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
        Me._nudFontSize.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me._nudFontSize.Name = "_nudFontSize"
        Me._nudFontSize.Size = New System.Drawing.Size(120, 20)
        Me._nudFontSize.TabIndex = 15
        Me._nudFontSize.Value = New Decimal(New Integer() {8, 0, 0, 0})
        '
        'lblRotation
        '
        Me.lblRotation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRotation.Location = New System.Drawing.Point(15, 300)
        Me.lblRotation.Name = "lblRotation"
        Me.lblRotation.Size = New System.Drawing.Size(124, 32)
        Me.lblRotation.TabIndex = 16
        Me.lblRotation.Text = "Rotation"
        Me.lblRotation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_cmbRotation
        '
        Me._cmbRotation.Dock = System.Windows.Forms.DockStyle.Fill
        Me._cmbRotation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cmbRotation.FormattingEnabled = true
        Me._cmbRotation.Location = New System.Drawing.Point(145, 303)
        Me._cmbRotation.Name = "_cmbRotation"
        Me._cmbRotation.Size = New System.Drawing.Size(360, 21)
        Me._cmbRotation.TabIndex = 17
        '
        'lblHelp
        '
        Me.mainPanel.SetColumnSpan(Me.lblHelp, 2)
        Me.lblHelp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblHelp.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblHelp.Location = New System.Drawing.Point(15, 332)
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.lblHelp.Size = New System.Drawing.Size(490, 66)
        Me.lblHelp.TabIndex = 18
        Me.lblHelp.Text = "Auto visual style uses retail EAN/UPC guards and text, ITF-14 bearer bars, and GS"& _ 
    "1 label text when suitable."
        '
        'buttonPanel
        '
        Me.mainPanel.SetColumnSpan(Me.buttonPanel, 2)
        Me.buttonPanel.Controls.Add(Me._btnOK)
        Me.buttonPanel.Controls.Add(Me._btnCancel)
        Me.buttonPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.buttonPanel.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.buttonPanel.Location = New System.Drawing.Point(15, 401)
        Me.buttonPanel.Name = "buttonPanel"
        Me.buttonPanel.Size = New System.Drawing.Size(490, 38)
        Me.buttonPanel.TabIndex = 19
        '
        '_btnOK
        '
        Me._btnOK.Location = New System.Drawing.Point(397, 3)
        Me._btnOK.Name = "_btnOK"
        Me._btnOK.Size = New System.Drawing.Size(90, 28)
        Me._btnOK.TabIndex = 0
        Me._btnOK.Text = "OK"
        Me._btnOK.UseVisualStyleBackColor = true
        '
        '_btnCancel
        '
        Me._btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._btnCancel.Location = New System.Drawing.Point(301, 3)
        Me._btnCancel.Name = "_btnCancel"
        Me._btnCancel.Size = New System.Drawing.Size(90, 28)
        Me._btnCancel.TabIndex = 1
        Me._btnCancel.Text = "Cancel"
        Me._btnCancel.UseVisualStyleBackColor = true
        '
        'FrmBarcodeSettings
        '
        Me.AcceptButton = Me._btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me._btnCancel
        Me.ClientSize = New System.Drawing.Size(520, 454)
        Me.Controls.Add(Me.mainPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "FrmBarcodeSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Barcode Settings"
        Me.mainPanel.ResumeLayout(false)
        Me.mainPanel.PerformLayout
        Me.expressionPanel.ResumeLayout(false)
        Me.expressionPanel.PerformLayout
        CType(Me._nudQuietZone,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me._nudFontSize,System.ComponentModel.ISupportInitialize).EndInit
        Me.buttonPanel.ResumeLayout(false)
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents mainPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblValueExpression As System.Windows.Forms.Label
    Friend WithEvents expressionPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _txtValueExpression As System.Windows.Forms.TextBox
    Friend WithEvents _btnExpressionBrowse As System.Windows.Forms.Button
    Friend WithEvents lblAutoDetectMode As System.Windows.Forms.Label
    Friend WithEvents _cmbAutoDetectMode As System.Windows.Forms.ComboBox
    Friend WithEvents lblSymbology As System.Windows.Forms.Label
    Friend WithEvents _cmbSymbology As System.Windows.Forms.ComboBox
    Friend WithEvents lblVisualStyle As System.Windows.Forms.Label
    Friend WithEvents _cmbVisualStyle As System.Windows.Forms.ComboBox
    Friend WithEvents _chkShowText As System.Windows.Forms.CheckBox
    Friend WithEvents lblQuietZone As System.Windows.Forms.Label
    Friend WithEvents _nudQuietZone As System.Windows.Forms.NumericUpDown
    Friend WithEvents _chkAutoCheckDigit As System.Windows.Forms.CheckBox
    Friend WithEvents lblFont As System.Windows.Forms.Label
    Friend WithEvents _cmbFont As System.Windows.Forms.ComboBox
    Friend WithEvents lblFontSize As System.Windows.Forms.Label
    Friend WithEvents _nudFontSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblRotation As System.Windows.Forms.Label
    Friend WithEvents _cmbRotation As System.Windows.Forms.ComboBox
    Friend WithEvents lblHelp As System.Windows.Forms.Label
    Friend WithEvents buttonPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents _btnOK As System.Windows.Forms.Button
    Friend WithEvents _btnCancel As System.Windows.Forms.Button
End Class
End Namespace
