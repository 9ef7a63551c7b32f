Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPrinterDiagnostics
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
        Me.topPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.lblPrinter = New System.Windows.Forms.Label()
        Me._cmbPrinter = New System.Windows.Forms.ComboBox()
        Me._btnRefresh = New System.Windows.Forms.Button()
        Me._btnInspect = New System.Windows.Forms.Button()
        Me.lblLayout = New System.Windows.Forms.Label()
        Me._cmbWindowsBitmapLayout = New System.Windows.Forms.ComboBox()
        Me._btnPrintDiagnostic = New System.Windows.Forms.Button()
        Me._btnClose = New System.Windows.Forms.Button()
        Me._txtDiagnostics = New System.Windows.Forms.TextBox()
        Me._lblStatus = New System.Windows.Forms.Label()
        Me.mainPanel.SuspendLayout()
        Me.topPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'mainPanel
        '
        Me.mainPanel.ColumnCount = 1
        Me.mainPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.mainPanel.Controls.Add(Me.topPanel, 0, 0)
        Me.mainPanel.Controls.Add(Me._txtDiagnostics, 0, 1)
        Me.mainPanel.Controls.Add(Me._lblStatus, 0, 2)
        Me.mainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mainPanel.Location = New System.Drawing.Point(0, 0)
        Me.mainPanel.Name = "mainPanel"
        Me.mainPanel.Padding = New System.Windows.Forms.Padding(12)
        Me.mainPanel.RowCount = 3
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 78.0!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.mainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.mainPanel.Size = New System.Drawing.Size(820, 560)
        Me.mainPanel.TabIndex = 0
        '
        'topPanel
        '
        Me.topPanel.ColumnCount = 6
        Me.topPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 92.0!))
        Me.topPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.topPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 94.0!))
        Me.topPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 26.0!))
        Me.topPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.topPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.topPanel.Controls.Add(Me.lblPrinter, 0, 0)
        Me.topPanel.Controls.Add(Me._cmbPrinter, 1, 0)
        Me.topPanel.Controls.Add(Me._btnRefresh, 2, 0)
        Me.topPanel.Controls.Add(Me._btnInspect, 5, 0)
        Me.topPanel.Controls.Add(Me.lblLayout, 0, 1)
        Me.topPanel.Controls.Add(Me._cmbWindowsBitmapLayout, 1, 1)
        Me.topPanel.Controls.Add(Me._btnPrintDiagnostic, 4, 1)
        Me.topPanel.Controls.Add(Me._btnClose, 5, 1)
        Me.topPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.topPanel.Location = New System.Drawing.Point(15, 15)
        Me.topPanel.Name = "topPanel"
        Me.topPanel.RowCount = 2
        Me.topPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.topPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.topPanel.Size = New System.Drawing.Size(790, 72)
        Me.topPanel.TabIndex = 0
        '
        'lblPrinter
        '
        Me.lblPrinter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPrinter.Location = New System.Drawing.Point(3, 0)
        Me.lblPrinter.Name = "lblPrinter"
        Me.lblPrinter.Size = New System.Drawing.Size(86, 34)
        Me.lblPrinter.TabIndex = 0
        Me.lblPrinter.Text = "Printer"
        Me.lblPrinter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_cmbPrinter
        '
        Me._cmbPrinter.Dock = System.Windows.Forms.DockStyle.Fill
        Me._cmbPrinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cmbPrinter.FormattingEnabled = True
        Me._cmbPrinter.Location = New System.Drawing.Point(95, 6)
        Me._cmbPrinter.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me._cmbPrinter.Name = "_cmbPrinter"
        Me._cmbPrinter.Size = New System.Drawing.Size(292, 21)
        Me._cmbPrinter.TabIndex = 1
        '
        '_btnRefresh
        '
        Me._btnRefresh.Dock = System.Windows.Forms.DockStyle.Fill
        Me._btnRefresh.Location = New System.Drawing.Point(393, 3)
        Me._btnRefresh.Name = "_btnRefresh"
        Me._btnRefresh.Size = New System.Drawing.Size(88, 28)
        Me._btnRefresh.TabIndex = 2
        Me._btnRefresh.Text = "Refresh"
        Me._btnRefresh.UseVisualStyleBackColor = True
        '
        '_btnInspect
        '
        Me._btnInspect.Dock = System.Windows.Forms.DockStyle.Right
        Me._btnInspect.Location = New System.Drawing.Point(673, 3)
        Me._btnInspect.Name = "_btnInspect"
        Me._btnInspect.Size = New System.Drawing.Size(114, 28)
        Me._btnInspect.TabIndex = 3
        Me._btnInspect.Text = "Inspect"
        Me._btnInspect.UseVisualStyleBackColor = True
        '
        'lblLayout
        '
        Me.lblLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblLayout.Location = New System.Drawing.Point(3, 34)
        Me.lblLayout.Name = "lblLayout"
        Me.lblLayout.Size = New System.Drawing.Size(86, 38)
        Me.lblLayout.TabIndex = 4
        Me.lblLayout.Text = "Layout"
        Me.lblLayout.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_cmbWindowsBitmapLayout
        '
        Me._cmbWindowsBitmapLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me._cmbWindowsBitmapLayout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cmbWindowsBitmapLayout.FormattingEnabled = True
        Me._cmbWindowsBitmapLayout.Location = New System.Drawing.Point(95, 40)
        Me._cmbWindowsBitmapLayout.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me._cmbWindowsBitmapLayout.Name = "_cmbWindowsBitmapLayout"
        Me._cmbWindowsBitmapLayout.Size = New System.Drawing.Size(292, 21)
        Me._cmbWindowsBitmapLayout.TabIndex = 5
        '
        '_btnPrintDiagnostic
        '
        Me._btnPrintDiagnostic.Dock = System.Windows.Forms.DockStyle.Fill
        Me._btnPrintDiagnostic.Location = New System.Drawing.Point(513, 37)
        Me._btnPrintDiagnostic.Name = "_btnPrintDiagnostic"
        Me._btnPrintDiagnostic.Size = New System.Drawing.Size(154, 32)
        Me._btnPrintDiagnostic.TabIndex = 6
        Me._btnPrintDiagnostic.Text = "Print Diagnostic"
        Me._btnPrintDiagnostic.UseVisualStyleBackColor = True
        '
        '_btnClose
        '
        Me._btnClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me._btnClose.Dock = System.Windows.Forms.DockStyle.Right
        Me._btnClose.Location = New System.Drawing.Point(673, 37)
        Me._btnClose.Name = "_btnClose"
        Me._btnClose.Size = New System.Drawing.Size(114, 32)
        Me._btnClose.TabIndex = 7
        Me._btnClose.Text = "Close"
        Me._btnClose.UseVisualStyleBackColor = True
        '
        '_txtDiagnostics
        '
        Me._txtDiagnostics.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtDiagnostics.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._txtDiagnostics.Location = New System.Drawing.Point(15, 93)
        Me._txtDiagnostics.Multiline = True
        Me._txtDiagnostics.Name = "_txtDiagnostics"
        Me._txtDiagnostics.ReadOnly = True
        Me._txtDiagnostics.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me._txtDiagnostics.Size = New System.Drawing.Size(790, 424)
        Me._txtDiagnostics.TabIndex = 1
        Me._txtDiagnostics.WordWrap = False
        '
        '_lblStatus
        '
        Me._lblStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me._lblStatus.ForeColor = System.Drawing.SystemColors.GrayText
        Me._lblStatus.Location = New System.Drawing.Point(15, 520)
        Me._lblStatus.Name = "_lblStatus"
        Me._lblStatus.Size = New System.Drawing.Size(790, 28)
        Me._lblStatus.TabIndex = 2
        Me._lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FrmPrinterDiagnostics
        '
        Me.AcceptButton = Me._btnInspect
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me._btnClose
        Me.ClientSize = New System.Drawing.Size(820, 560)
        Me.Controls.Add(Me.mainPanel)
        Me.MinimizeBox = False
        Me.Name = "FrmPrinterDiagnostics"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Printer Diagnostics"
        Me.mainPanel.ResumeLayout(False)
        Me.mainPanel.PerformLayout()
        Me.topPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents mainPanel As TableLayoutPanel
    Friend WithEvents topPanel As TableLayoutPanel
    Friend WithEvents lblPrinter As Label
    Friend WithEvents _cmbPrinter As ComboBox
    Friend WithEvents _btnRefresh As Button
    Friend WithEvents _btnInspect As Button
    Friend WithEvents lblLayout As Label
    Friend WithEvents _cmbWindowsBitmapLayout As ComboBox
    Friend WithEvents _btnPrintDiagnostic As Button
    Friend WithEvents _btnClose As Button
    Friend WithEvents _txtDiagnostics As TextBox
    Friend WithEvents _lblStatus As Label
End Class
End Namespace
