Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmPrintBarcode
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents splitMain As System.Windows.Forms.SplitContainer
    Friend WithEvents inputPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _lblTemplateInfo As System.Windows.Forms.Label
    Friend WithEvents lblBarcode As System.Windows.Forms.Label
    Friend WithEvents _txtBarcode As System.Windows.Forms.TextBox
    Friend WithEvents lblProductName As System.Windows.Forms.Label
    Friend WithEvents _txtProductName As System.Windows.Forms.TextBox
    Friend WithEvents lblPrice As System.Windows.Forms.Label
    Friend WithEvents _txtPrice As System.Windows.Forms.TextBox
    Friend WithEvents lblCurrency As System.Windows.Forms.Label
    Friend WithEvents _txtCurrency As System.Windows.Forms.TextBox
    Friend WithEvents lblQty As System.Windows.Forms.Label
    Friend WithEvents _numQty As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblPrinter As System.Windows.Forms.Label
    Friend WithEvents _cboPrinter As System.Windows.Forms.ComboBox
    Friend WithEvents lblMode As System.Windows.Forms.Label
    Friend WithEvents _cboMode As System.Windows.Forms.ComboBox
    Friend WithEvents buttonPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents _btnPreview As System.Windows.Forms.Button
    Friend WithEvents _btnPrint As System.Windows.Forms.Button
    Friend WithEvents _btnSavePreview As System.Windows.Forms.Button
    Friend WithEvents _btnSaveCommand As System.Windows.Forms.Button
    Friend WithEvents _btnBatchPrint As System.Windows.Forms.Button
    Friend WithEvents _btnClose As System.Windows.Forms.Button
    Friend WithEvents _preview As System.Windows.Forms.PictureBox
    Friend WithEvents statusMain As System.Windows.Forms.StatusStrip
    Friend WithEvents _lblStatus As System.Windows.Forms.ToolStripStatusLabel

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.splitMain = New System.Windows.Forms.SplitContainer()
        Me.inputPanel = New System.Windows.Forms.TableLayoutPanel()
        Me._lblTemplateInfo = New System.Windows.Forms.Label()
        Me.lblBarcode = New System.Windows.Forms.Label()
        Me._txtBarcode = New System.Windows.Forms.TextBox()
        Me.lblProductName = New System.Windows.Forms.Label()
        Me._txtProductName = New System.Windows.Forms.TextBox()
        Me.lblPrice = New System.Windows.Forms.Label()
        Me._txtPrice = New System.Windows.Forms.TextBox()
        Me.lblCurrency = New System.Windows.Forms.Label()
        Me._txtCurrency = New System.Windows.Forms.TextBox()
        Me.lblQty = New System.Windows.Forms.Label()
        Me._numQty = New System.Windows.Forms.NumericUpDown()
        Me.lblPrinter = New System.Windows.Forms.Label()
        Me._cboPrinter = New System.Windows.Forms.ComboBox()
        Me.lblMode = New System.Windows.Forms.Label()
        Me._cboMode = New System.Windows.Forms.ComboBox()
        Me.buttonPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me._btnPreview = New System.Windows.Forms.Button()
        Me._btnPrint = New System.Windows.Forms.Button()
        Me._btnSavePreview = New System.Windows.Forms.Button()
        Me._btnSaveCommand = New System.Windows.Forms.Button()
        Me._btnBatchPrint = New System.Windows.Forms.Button()
        Me._btnClose = New System.Windows.Forms.Button()
        Me._preview = New System.Windows.Forms.PictureBox()
        Me.statusMain = New System.Windows.Forms.StatusStrip()
        Me._lblStatus = New System.Windows.Forms.ToolStripStatusLabel()
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        Me.inputPanel.SuspendLayout()
        CType(Me._numQty, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.buttonPanel.SuspendLayout()
        CType(Me._preview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.statusMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'splitMain
        '
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splitMain.Location = New System.Drawing.Point(0, 0)
        Me.splitMain.Name = "splitMain"
        '
        'splitMain.Panel1
        '
        Me.splitMain.Panel1.Controls.Add(Me.inputPanel)
        '
        'splitMain.Panel2
        '
        Me.splitMain.Panel2.Controls.Add(Me._preview)
        Me.splitMain.Size = New System.Drawing.Size(934, 559)
        Me.splitMain.SplitterDistance = 340
        Me.splitMain.TabIndex = 0
        '
        'inputPanel
        '
        Me.inputPanel.ColumnCount = 2
        Me.inputPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 96.0!))
        Me.inputPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.inputPanel.Controls.Add(Me._lblTemplateInfo, 0, 0)
        Me.inputPanel.Controls.Add(Me.lblBarcode, 0, 1)
        Me.inputPanel.Controls.Add(Me._txtBarcode, 1, 1)
        Me.inputPanel.Controls.Add(Me.lblProductName, 0, 2)
        Me.inputPanel.Controls.Add(Me._txtProductName, 1, 2)
        Me.inputPanel.Controls.Add(Me.lblPrice, 0, 3)
        Me.inputPanel.Controls.Add(Me._txtPrice, 1, 3)
        Me.inputPanel.Controls.Add(Me.lblCurrency, 0, 4)
        Me.inputPanel.Controls.Add(Me._txtCurrency, 1, 4)
        Me.inputPanel.Controls.Add(Me.lblQty, 0, 5)
        Me.inputPanel.Controls.Add(Me._numQty, 1, 5)
        Me.inputPanel.Controls.Add(Me.lblPrinter, 0, 6)
        Me.inputPanel.Controls.Add(Me._cboPrinter, 1, 6)
        Me.inputPanel.Controls.Add(Me.lblMode, 0, 7)
        Me.inputPanel.Controls.Add(Me._cboMode, 1, 7)
        Me.inputPanel.Controls.Add(Me.buttonPanel, 0, 8)
        Me.inputPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.inputPanel.Location = New System.Drawing.Point(0, 0)
        Me.inputPanel.Name = "inputPanel"
        Me.inputPanel.Padding = New System.Windows.Forms.Padding(12)
        Me.inputPanel.RowCount = 10
        Me.inputPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
        Me.inputPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.inputPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.inputPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.inputPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.inputPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.inputPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.inputPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.inputPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.inputPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.inputPanel.Size = New System.Drawing.Size(340, 559)
        Me.inputPanel.TabIndex = 0
        '
        '_lblTemplateInfo
        '
        Me.inputPanel.SetColumnSpan(Me._lblTemplateInfo, 2)
        Me._lblTemplateInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me._lblTemplateInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblTemplateInfo.Location = New System.Drawing.Point(15, 12)
        Me._lblTemplateInfo.Name = "_lblTemplateInfo"
        Me._lblTemplateInfo.Size = New System.Drawing.Size(310, 48)
        Me._lblTemplateInfo.TabIndex = 0
        Me._lblTemplateInfo.Text = "Template"
        Me._lblTemplateInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBarcode
        '
        Me.lblBarcode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBarcode.Location = New System.Drawing.Point(15, 60)
        Me.lblBarcode.Name = "lblBarcode"
        Me.lblBarcode.Size = New System.Drawing.Size(90, 34)
        Me.lblBarcode.TabIndex = 1
        Me.lblBarcode.Text = "Barcode"
        Me.lblBarcode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_txtBarcode
        '
        Me._txtBarcode.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtBarcode.Location = New System.Drawing.Point(111, 63)
        Me._txtBarcode.Name = "_txtBarcode"
        Me._txtBarcode.Size = New System.Drawing.Size(214, 20)
        Me._txtBarcode.TabIndex = 2
        '
        'lblProductName
        '
        Me.lblProductName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblProductName.Location = New System.Drawing.Point(15, 94)
        Me.lblProductName.Name = "lblProductName"
        Me.lblProductName.Size = New System.Drawing.Size(90, 34)
        Me.lblProductName.TabIndex = 3
        Me.lblProductName.Text = "Product"
        Me.lblProductName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_txtProductName
        '
        Me._txtProductName.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtProductName.Location = New System.Drawing.Point(111, 97)
        Me._txtProductName.Name = "_txtProductName"
        Me._txtProductName.Size = New System.Drawing.Size(214, 20)
        Me._txtProductName.TabIndex = 4
        '
        'lblPrice
        '
        Me.lblPrice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPrice.Location = New System.Drawing.Point(15, 128)
        Me.lblPrice.Name = "lblPrice"
        Me.lblPrice.Size = New System.Drawing.Size(90, 34)
        Me.lblPrice.TabIndex = 5
        Me.lblPrice.Text = "Price"
        Me.lblPrice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_txtPrice
        '
        Me._txtPrice.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtPrice.Location = New System.Drawing.Point(111, 131)
        Me._txtPrice.Name = "_txtPrice"
        Me._txtPrice.Size = New System.Drawing.Size(214, 20)
        Me._txtPrice.TabIndex = 6
        '
        'lblCurrency
        '
        Me.lblCurrency.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCurrency.Location = New System.Drawing.Point(15, 162)
        Me.lblCurrency.Name = "lblCurrency"
        Me.lblCurrency.Size = New System.Drawing.Size(90, 34)
        Me.lblCurrency.TabIndex = 7
        Me.lblCurrency.Text = "Currency"
        Me.lblCurrency.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_txtCurrency
        '
        Me._txtCurrency.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtCurrency.Location = New System.Drawing.Point(111, 165)
        Me._txtCurrency.Name = "_txtCurrency"
        Me._txtCurrency.Size = New System.Drawing.Size(214, 20)
        Me._txtCurrency.TabIndex = 8
        '
        'lblQty
        '
        Me.lblQty.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblQty.Location = New System.Drawing.Point(15, 196)
        Me.lblQty.Name = "lblQty"
        Me.lblQty.Size = New System.Drawing.Size(90, 34)
        Me.lblQty.TabIndex = 9
        Me.lblQty.Text = "Quantity"
        Me.lblQty.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_numQty
        '
        Me._numQty.Dock = System.Windows.Forms.DockStyle.Fill
        Me._numQty.Location = New System.Drawing.Point(111, 199)
        Me._numQty.Name = "_numQty"
        Me._numQty.Size = New System.Drawing.Size(214, 20)
        Me._numQty.TabIndex = 10
        '
        'lblPrinter
        '
        Me.lblPrinter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPrinter.Location = New System.Drawing.Point(15, 230)
        Me.lblPrinter.Name = "lblPrinter"
        Me.lblPrinter.Size = New System.Drawing.Size(90, 34)
        Me.lblPrinter.TabIndex = 11
        Me.lblPrinter.Text = "Printer"
        Me.lblPrinter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_cboPrinter
        '
        Me._cboPrinter.Dock = System.Windows.Forms.DockStyle.Fill
        Me._cboPrinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cboPrinter.FormattingEnabled = True
        Me._cboPrinter.Location = New System.Drawing.Point(111, 233)
        Me._cboPrinter.Name = "_cboPrinter"
        Me._cboPrinter.Size = New System.Drawing.Size(214, 21)
        Me._cboPrinter.TabIndex = 12
        '
        'lblMode
        '
        Me.lblMode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMode.Location = New System.Drawing.Point(15, 264)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(90, 34)
        Me.lblMode.TabIndex = 13
        Me.lblMode.Text = "Mode"
        Me.lblMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_cboMode
        '
        Me._cboMode.Dock = System.Windows.Forms.DockStyle.Fill
        Me._cboMode.FormattingEnabled = True
        Me._cboMode.Location = New System.Drawing.Point(111, 267)
        Me._cboMode.Name = "_cboMode"
        Me._cboMode.Size = New System.Drawing.Size(214, 21)
        Me._cboMode.TabIndex = 14
        '
        'buttonPanel
        '
        Me.inputPanel.SetColumnSpan(Me.buttonPanel, 2)
        Me.buttonPanel.Controls.Add(Me._btnPreview)
        Me.buttonPanel.Controls.Add(Me._btnPrint)
        Me.buttonPanel.Controls.Add(Me._btnSavePreview)
        Me.buttonPanel.Controls.Add(Me._btnSaveCommand)
        Me.buttonPanel.Controls.Add(Me._btnBatchPrint)
        Me.buttonPanel.Controls.Add(Me._btnClose)
        Me.buttonPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.buttonPanel.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.buttonPanel.Location = New System.Drawing.Point(15, 301)
        Me.buttonPanel.Name = "buttonPanel"
        Me.buttonPanel.Size = New System.Drawing.Size(310, 144)
        Me.buttonPanel.TabIndex = 15
        '
        '_btnPreview
        '
        Me._btnPreview.Location = New System.Drawing.Point(3, 3)
        Me._btnPreview.Name = "_btnPreview"
        Me._btnPreview.Size = New System.Drawing.Size(145, 27)
        Me._btnPreview.TabIndex = 0
        Me._btnPreview.Text = "Preview"
        Me._btnPreview.UseVisualStyleBackColor = True
        '
        '_btnPrint
        '
        Me._btnPrint.Location = New System.Drawing.Point(3, 36)
        Me._btnPrint.Name = "_btnPrint"
        Me._btnPrint.Size = New System.Drawing.Size(145, 27)
        Me._btnPrint.TabIndex = 1
        Me._btnPrint.Text = "Print"
        Me._btnPrint.UseVisualStyleBackColor = True
        '
        '_btnSavePreview
        '
        Me._btnSavePreview.Location = New System.Drawing.Point(3, 69)
        Me._btnSavePreview.Name = "_btnSavePreview"
        Me._btnSavePreview.Size = New System.Drawing.Size(145, 27)
        Me._btnSavePreview.TabIndex = 2
        Me._btnSavePreview.Text = "Save Preview PNG"
        Me._btnSavePreview.UseVisualStyleBackColor = True
        '
        '_btnSaveCommand
        '
        Me._btnSaveCommand.Location = New System.Drawing.Point(3, 102)
        Me._btnSaveCommand.Name = "_btnSaveCommand"
        Me._btnSaveCommand.Size = New System.Drawing.Size(145, 27)
        Me._btnSaveCommand.TabIndex = 3
        Me._btnSaveCommand.Text = "Save ZPL/EPL"
        Me._btnSaveCommand.UseVisualStyleBackColor = True
        '
        '_btnBatchPrint
        '
        Me._btnBatchPrint.Location = New System.Drawing.Point(154, 3)
        Me._btnBatchPrint.Name = "_btnBatchPrint"
        Me._btnBatchPrint.Size = New System.Drawing.Size(145, 27)
        Me._btnBatchPrint.TabIndex = 4
        Me._btnBatchPrint.Text = "Batch Print CSV"
        Me._btnBatchPrint.UseVisualStyleBackColor = True
        '
        '_btnClose
        '
        Me._btnClose.Location = New System.Drawing.Point(154, 36)
        Me._btnClose.Name = "_btnClose"
        Me._btnClose.Size = New System.Drawing.Size(145, 27)
        Me._btnClose.TabIndex = 5
        Me._btnClose.Text = "Close"
        Me._btnClose.UseVisualStyleBackColor = True
        '
        '_preview
        '
        Me._preview.BackColor = System.Drawing.Color.White
        Me._preview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._preview.Dock = System.Windows.Forms.DockStyle.Fill
        Me._preview.Location = New System.Drawing.Point(0, 0)
        Me._preview.Name = "_preview"
        Me._preview.Size = New System.Drawing.Size(590, 559)
        Me._preview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me._preview.TabIndex = 0
        Me._preview.TabStop = False
        '
        'statusMain
        '
        Me.statusMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._lblStatus})
        Me.statusMain.Location = New System.Drawing.Point(0, 559)
        Me.statusMain.Name = "statusMain"
        Me.statusMain.Size = New System.Drawing.Size(934, 22)
        Me.statusMain.TabIndex = 1
        '
        '_lblStatus
        '
        Me._lblStatus.Name = "_lblStatus"
        Me._lblStatus.Size = New System.Drawing.Size(42, 17)
        Me._lblStatus.Text = "Ready."
        '
        'FrmPrintBarcode
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(934, 581)
        Me.Controls.Add(Me.splitMain)
        Me.Controls.Add(Me.statusMain)
        Me.MinimumSize = New System.Drawing.Size(780, 480)
        Me.Name = "FrmPrintBarcode"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Print Barcode Label"
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel2.ResumeLayout(False)
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.ResumeLayout(False)
        Me.inputPanel.ResumeLayout(False)
        Me.inputPanel.PerformLayout()
        CType(Me._numQty, System.ComponentModel.ISupportInitialize).EndInit()
        Me.buttonPanel.ResumeLayout(False)
        CType(Me._preview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.statusMain.ResumeLayout(False)
        Me.statusMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
