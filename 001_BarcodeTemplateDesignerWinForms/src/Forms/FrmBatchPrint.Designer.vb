Namespace Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmBatchPrint
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.splitMain = New System.Windows.Forms.SplitContainer()
        Me.leftPanel = New System.Windows.Forms.TableLayoutPanel()
        Me._lblTemplateInfo = New System.Windows.Forms.Label()
        Me.printerPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.lblPrinter = New System.Windows.Forms.Label()
        Me._cboPrinter = New System.Windows.Forms.ComboBox()
        Me.lblMode = New System.Windows.Forms.Label()
        Me._cboMode = New System.Windows.Forms.ComboBox()
        Me.buttonPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me._btnAddSample = New System.Windows.Forms.Button()
        Me._btnLoadCsv = New System.Windows.Forms.Button()
        Me._btnSaveCsv = New System.Windows.Forms.Button()
        Me._btnValidate = New System.Windows.Forms.Button()
        Me._btnPreview = New System.Windows.Forms.Button()
        Me._btnPrintSelected = New System.Windows.Forms.Button()
        Me._btnPrintAll = New System.Windows.Forms.Button()
        Me._btnSavePreview = New System.Windows.Forms.Button()
        Me._btnSaveCommands = New System.Windows.Forms.Button()
        Me._btnClose = New System.Windows.Forms.Button()
        Me._gridRows = New System.Windows.Forms.DataGridView()
        Me.colBarcode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colItemCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProductName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProductNameAr = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPrice = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCurrency = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me._preview = New System.Windows.Forms.PictureBox()
        Me.statusMain = New System.Windows.Forms.StatusStrip()
        Me._lblStatus = New System.Windows.Forms.ToolStripStatusLabel()
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        Me.leftPanel.SuspendLayout()
        Me.printerPanel.SuspendLayout()
        Me.buttonPanel.SuspendLayout()
        CType(Me._gridRows, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._preview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.statusMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'splitMain
        '
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.splitMain.Location = New System.Drawing.Point(0, 0)
        Me.splitMain.Name = "splitMain"
        '
        'splitMain.Panel1
        '
        Me.splitMain.Panel1.Controls.Add(Me.leftPanel)
        '
        'splitMain.Panel2
        '
        Me.splitMain.Panel2.Controls.Add(Me._preview)
        Me.splitMain.Size = New System.Drawing.Size(1184, 660)
        Me.splitMain.SplitterDistance = 782
        Me.splitMain.TabIndex = 0
        '
        'leftPanel
        '
        Me.leftPanel.ColumnCount = 1
        Me.leftPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.leftPanel.Controls.Add(Me._lblTemplateInfo, 0, 0)
        Me.leftPanel.Controls.Add(Me.printerPanel, 0, 1)
        Me.leftPanel.Controls.Add(Me.buttonPanel, 0, 2)
        Me.leftPanel.Controls.Add(Me._gridRows, 0, 3)
        Me.leftPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.leftPanel.Location = New System.Drawing.Point(0, 0)
        Me.leftPanel.Name = "leftPanel"
        Me.leftPanel.Padding = New System.Windows.Forms.Padding(10)
        Me.leftPanel.RowCount = 4
        Me.leftPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.leftPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.leftPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.leftPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.leftPanel.Size = New System.Drawing.Size(782, 660)
        Me.leftPanel.TabIndex = 0
        '
        '_lblTemplateInfo
        '
        Me._lblTemplateInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me._lblTemplateInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._lblTemplateInfo.Location = New System.Drawing.Point(13, 10)
        Me._lblTemplateInfo.Name = "_lblTemplateInfo"
        Me._lblTemplateInfo.Size = New System.Drawing.Size(756, 44)
        Me._lblTemplateInfo.TabIndex = 0
        Me._lblTemplateInfo.Text = "Template"
        Me._lblTemplateInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'printerPanel
        '
        Me.printerPanel.ColumnCount = 4
        Me.printerPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 55.0!))
        Me.printerPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 62.0!))
        Me.printerPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 45.0!))
        Me.printerPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 38.0!))
        Me.printerPanel.Controls.Add(Me.lblPrinter, 0, 0)
        Me.printerPanel.Controls.Add(Me._cboPrinter, 1, 0)
        Me.printerPanel.Controls.Add(Me.lblMode, 2, 0)
        Me.printerPanel.Controls.Add(Me._cboMode, 3, 0)
        Me.printerPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.printerPanel.Location = New System.Drawing.Point(13, 57)
        Me.printerPanel.Name = "printerPanel"
        Me.printerPanel.RowCount = 1
        Me.printerPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.printerPanel.Size = New System.Drawing.Size(756, 30)
        Me.printerPanel.TabIndex = 1
        '
        'lblPrinter
        '
        Me.lblPrinter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPrinter.Location = New System.Drawing.Point(3, 0)
        Me.lblPrinter.Name = "lblPrinter"
        Me.lblPrinter.Size = New System.Drawing.Size(49, 30)
        Me.lblPrinter.TabIndex = 0
        Me.lblPrinter.Text = "Printer"
        Me.lblPrinter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_cboPrinter
        '
        Me._cboPrinter.Dock = System.Windows.Forms.DockStyle.Fill
        Me._cboPrinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cboPrinter.FormattingEnabled = True
        Me._cboPrinter.Location = New System.Drawing.Point(58, 3)
        Me._cboPrinter.Name = "_cboPrinter"
        Me._cboPrinter.Size = New System.Drawing.Size(400, 21)
        Me._cboPrinter.TabIndex = 1
        '
        'lblMode
        '
        Me.lblMode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMode.Location = New System.Drawing.Point(464, 0)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(39, 30)
        Me.lblMode.TabIndex = 2
        Me.lblMode.Text = "Mode"
        Me.lblMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_cboMode
        '
        Me._cboMode.Dock = System.Windows.Forms.DockStyle.Fill
        Me._cboMode.FormattingEnabled = True
        Me._cboMode.Location = New System.Drawing.Point(509, 3)
        Me._cboMode.Name = "_cboMode"
        Me._cboMode.Size = New System.Drawing.Size(244, 21)
        Me._cboMode.TabIndex = 3
        '
        'buttonPanel
        '
        Me.buttonPanel.Controls.Add(Me._btnAddSample)
        Me.buttonPanel.Controls.Add(Me._btnLoadCsv)
        Me.buttonPanel.Controls.Add(Me._btnSaveCsv)
        Me.buttonPanel.Controls.Add(Me._btnValidate)
        Me.buttonPanel.Controls.Add(Me._btnPreview)
        Me.buttonPanel.Controls.Add(Me._btnPrintSelected)
        Me.buttonPanel.Controls.Add(Me._btnPrintAll)
        Me.buttonPanel.Controls.Add(Me._btnSavePreview)
        Me.buttonPanel.Controls.Add(Me._btnSaveCommands)
        Me.buttonPanel.Controls.Add(Me._btnClose)
        Me.buttonPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.buttonPanel.Location = New System.Drawing.Point(13, 93)
        Me.buttonPanel.Name = "buttonPanel"
        Me.buttonPanel.Size = New System.Drawing.Size(756, 74)
        Me.buttonPanel.TabIndex = 2
        '
        '_btnAddSample
        '
        Me._btnAddSample.Location = New System.Drawing.Point(3, 3)
        Me._btnAddSample.Name = "_btnAddSample"
        Me._btnAddSample.Size = New System.Drawing.Size(100, 27)
        Me._btnAddSample.TabIndex = 0
        Me._btnAddSample.Text = "Add Sample"
        Me._btnAddSample.UseVisualStyleBackColor = True
        '
        '_btnLoadCsv
        '
        Me._btnLoadCsv.Location = New System.Drawing.Point(109, 3)
        Me._btnLoadCsv.Name = "_btnLoadCsv"
        Me._btnLoadCsv.Size = New System.Drawing.Size(90, 27)
        Me._btnLoadCsv.TabIndex = 1
        Me._btnLoadCsv.Text = "Load CSV"
        Me._btnLoadCsv.UseVisualStyleBackColor = True
        '
        '_btnSaveCsv
        '
        Me._btnSaveCsv.Location = New System.Drawing.Point(205, 3)
        Me._btnSaveCsv.Name = "_btnSaveCsv"
        Me._btnSaveCsv.Size = New System.Drawing.Size(90, 27)
        Me._btnSaveCsv.TabIndex = 2
        Me._btnSaveCsv.Text = "Save CSV"
        Me._btnSaveCsv.UseVisualStyleBackColor = True
        '
        '_btnValidate
        '
        Me._btnValidate.Location = New System.Drawing.Point(301, 3)
        Me._btnValidate.Name = "_btnValidate"
        Me._btnValidate.Size = New System.Drawing.Size(90, 27)
        Me._btnValidate.TabIndex = 3
        Me._btnValidate.Text = "Validate"
        Me._btnValidate.UseVisualStyleBackColor = True
        '
        '_btnPreview
        '
        Me._btnPreview.Location = New System.Drawing.Point(397, 3)
        Me._btnPreview.Name = "_btnPreview"
        Me._btnPreview.Size = New System.Drawing.Size(90, 27)
        Me._btnPreview.TabIndex = 4
        Me._btnPreview.Text = "Preview"
        Me._btnPreview.UseVisualStyleBackColor = True
        '
        '_btnPrintSelected
        '
        Me._btnPrintSelected.Location = New System.Drawing.Point(493, 3)
        Me._btnPrintSelected.Name = "_btnPrintSelected"
        Me._btnPrintSelected.Size = New System.Drawing.Size(105, 27)
        Me._btnPrintSelected.TabIndex = 5
        Me._btnPrintSelected.Text = "Print Selected"
        Me._btnPrintSelected.UseVisualStyleBackColor = True
        '
        '_btnPrintAll
        '
        Me._btnPrintAll.Location = New System.Drawing.Point(604, 3)
        Me._btnPrintAll.Name = "_btnPrintAll"
        Me._btnPrintAll.Size = New System.Drawing.Size(80, 27)
        Me._btnPrintAll.TabIndex = 6
        Me._btnPrintAll.Text = "Print All"
        Me._btnPrintAll.UseVisualStyleBackColor = True
        '
        '_btnSavePreview
        '
        Me._btnSavePreview.Location = New System.Drawing.Point(3, 36)
        Me._btnSavePreview.Name = "_btnSavePreview"
        Me._btnSavePreview.Size = New System.Drawing.Size(115, 27)
        Me._btnSavePreview.TabIndex = 7
        Me._btnSavePreview.Text = "Save Preview"
        Me._btnSavePreview.UseVisualStyleBackColor = True
        '
        '_btnSaveCommands
        '
        Me._btnSaveCommands.Location = New System.Drawing.Point(124, 36)
        Me._btnSaveCommands.Name = "_btnSaveCommands"
        Me._btnSaveCommands.Size = New System.Drawing.Size(140, 27)
        Me._btnSaveCommands.TabIndex = 8
        Me._btnSaveCommands.Text = "Export Commands"
        Me._btnSaveCommands.UseVisualStyleBackColor = True
        '
        '_btnClose
        '
        Me._btnClose.Location = New System.Drawing.Point(270, 36)
        Me._btnClose.Name = "_btnClose"
        Me._btnClose.Size = New System.Drawing.Size(90, 27)
        Me._btnClose.TabIndex = 9
        Me._btnClose.Text = "Close"
        Me._btnClose.UseVisualStyleBackColor = True
        '
        '_gridRows
        '
        Me._gridRows.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me._gridRows.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colBarcode, Me.colItemCode, Me.colProductName, Me.colProductNameAr, Me.colPrice, Me.colCurrency, Me.colQty, Me.colStatus})
        Me._gridRows.Dock = System.Windows.Forms.DockStyle.Fill
        Me._gridRows.Location = New System.Drawing.Point(13, 173)
        Me._gridRows.Name = "_gridRows"
        Me._gridRows.Size = New System.Drawing.Size(756, 474)
        Me._gridRows.TabIndex = 3
        '
        'colBarcode
        '
        Me.colBarcode.HeaderText = "Barcode"
        Me.colBarcode.Name = "colBarcode"
        '
        'colItemCode
        '
        Me.colItemCode.HeaderText = "Item Code"
        Me.colItemCode.Name = "colItemCode"
        '
        'colProductName
        '
        Me.colProductName.HeaderText = "Product Name"
        Me.colProductName.Name = "colProductName"
        '
        'colProductNameAr
        '
        Me.colProductNameAr.HeaderText = "Arabic Name"
        Me.colProductNameAr.Name = "colProductNameAr"
        '
        'colPrice
        '
        Me.colPrice.HeaderText = "Price"
        Me.colPrice.Name = "colPrice"
        '
        'colCurrency
        '
        Me.colCurrency.HeaderText = "Currency"
        Me.colCurrency.Name = "colCurrency"
        '
        'colQty
        '
        Me.colQty.HeaderText = "Qty"
        Me.colQty.Name = "colQty"
        '
        'colStatus
        '
        Me.colStatus.HeaderText = "Status"
        Me.colStatus.Name = "colStatus"
        Me.colStatus.ReadOnly = True
        '
        '_preview
        '
        Me._preview.BackColor = System.Drawing.Color.White
        Me._preview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._preview.Dock = System.Windows.Forms.DockStyle.Fill
        Me._preview.Location = New System.Drawing.Point(0, 0)
        Me._preview.Name = "_preview"
        Me._preview.Size = New System.Drawing.Size(398, 660)
        Me._preview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me._preview.TabIndex = 0
        Me._preview.TabStop = False
        '
        'statusMain
        '
        Me.statusMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._lblStatus})
        Me.statusMain.Location = New System.Drawing.Point(0, 660)
        Me.statusMain.Name = "statusMain"
        Me.statusMain.Size = New System.Drawing.Size(1184, 22)
        Me.statusMain.TabIndex = 1
        '
        '_lblStatus
        '
        Me._lblStatus.Name = "_lblStatus"
        Me._lblStatus.Size = New System.Drawing.Size(42, 17)
        Me._lblStatus.Text = "Ready."
        '
        'FrmBatchPrint
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1184, 682)
        Me.Controls.Add(Me.splitMain)
        Me.Controls.Add(Me.statusMain)
        Me.MinimumSize = New System.Drawing.Size(950, 560)
        Me.Name = "FrmBatchPrint"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Batch Print Labels"
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel2.ResumeLayout(False)
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.ResumeLayout(False)
        Me.leftPanel.ResumeLayout(False)
        Me.printerPanel.ResumeLayout(False)
        Me.buttonPanel.ResumeLayout(False)
        CType(Me._gridRows, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._preview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.statusMain.ResumeLayout(False)
        Me.statusMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents splitMain As SplitContainer
    Friend WithEvents leftPanel As TableLayoutPanel
    Friend WithEvents _lblTemplateInfo As Label
    Friend WithEvents printerPanel As TableLayoutPanel
    Friend WithEvents lblPrinter As Label
    Friend WithEvents _cboPrinter As ComboBox
    Friend WithEvents lblMode As Label
    Friend WithEvents _cboMode As ComboBox
    Friend WithEvents buttonPanel As FlowLayoutPanel
    Friend WithEvents _btnAddSample As Button
    Friend WithEvents _btnLoadCsv As Button
    Friend WithEvents _btnSaveCsv As Button
    Friend WithEvents _btnValidate As Button
    Friend WithEvents _btnPreview As Button
    Friend WithEvents _btnPrintSelected As Button
    Friend WithEvents _btnPrintAll As Button
    Friend WithEvents _btnSavePreview As Button
    Friend WithEvents _btnSaveCommands As Button
    Friend WithEvents _btnClose As Button
    Friend WithEvents _gridRows As DataGridView
    Friend WithEvents colBarcode As DataGridViewTextBoxColumn
    Friend WithEvents colItemCode As DataGridViewTextBoxColumn
    Friend WithEvents colProductName As DataGridViewTextBoxColumn
    Friend WithEvents colProductNameAr As DataGridViewTextBoxColumn
    Friend WithEvents colPrice As DataGridViewTextBoxColumn
    Friend WithEvents colCurrency As DataGridViewTextBoxColumn
    Friend WithEvents colQty As DataGridViewTextBoxColumn
    Friend WithEvents colStatus As DataGridViewTextBoxColumn
    Friend WithEvents _preview As PictureBox
    Friend WithEvents statusMain As StatusStrip
    Friend WithEvents _lblStatus As ToolStripStatusLabel
End Class

End Namespace
