Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmScannerQa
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
        Me.mainTable = New System.Windows.Forms.TableLayoutPanel()
        Me.headerPanel = New System.Windows.Forms.Panel()
        Me._lblTemplateInfo = New System.Windows.Forms.Label()
        Me.lblPrinter = New System.Windows.Forms.Label()
        Me._cboPrinter = New System.Windows.Forms.ComboBox()
        Me.lblMode = New System.Windows.Forms.Label()
        Me._cboMode = New System.Windows.Forms.ComboBox()
        Me.lblCopies = New System.Windows.Forms.Label()
        Me._nudCopies = New System.Windows.Forms.NumericUpDown()
        Me._btnPrintSelected = New System.Windows.Forms.Button()
        Me._btnSavePreview = New System.Windows.Forms.Button()
        Me._btnExport = New System.Windows.Forms.Button()
        Me._btnClose = New System.Windows.Forms.Button()
        Me.splitMain = New System.Windows.Forms.SplitContainer()
        Me.leftTable = New System.Windows.Forms.TableLayoutPanel()
        Me.grpResults = New System.Windows.Forms.GroupBox()
        Me._gridResults = New System.Windows.Forms.DataGridView()
        Me.colSample = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSymbology = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colExpected = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colScanned = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colResult = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPrinter = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDpi = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRecordedAt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNotes = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me._lblSummary = New System.Windows.Forms.Label()
        Me.rightTable = New System.Windows.Forms.TableLayoutPanel()
        Me.grpScan = New System.Windows.Forms.GroupBox()
        Me.scanTable = New System.Windows.Forms.TableLayoutPanel()
        Me.lblExpected = New System.Windows.Forms.Label()
        Me._txtExpected = New System.Windows.Forms.TextBox()
        Me.lblScanned = New System.Windows.Forms.Label()
        Me._txtScanned = New System.Windows.Forms.TextBox()
        Me.lblResult = New System.Windows.Forms.Label()
        Me._cboResult = New System.Windows.Forms.ComboBox()
        Me.lblNotes = New System.Windows.Forms.Label()
        Me._txtNotes = New System.Windows.Forms.TextBox()
        Me.scanButtons = New System.Windows.Forms.FlowLayoutPanel()
        Me._btnRecord = New System.Windows.Forms.Button()
        Me._btnRefreshPreview = New System.Windows.Forms.Button()
        Me.grpPreview = New System.Windows.Forms.GroupBox()
        Me._picPreview = New System.Windows.Forms.PictureBox()
        Me.mainTable.SuspendLayout()
        Me.headerPanel.SuspendLayout()
        CType(Me._nudCopies, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        Me.leftTable.SuspendLayout()
        Me.grpResults.SuspendLayout()
        CType(Me._gridResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.rightTable.SuspendLayout()
        Me.grpScan.SuspendLayout()
        Me.scanTable.SuspendLayout()
        Me.scanButtons.SuspendLayout()
        Me.grpPreview.SuspendLayout()
        CType(Me._picPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mainTable
        '
        Me.mainTable.ColumnCount = 1
        Me.mainTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.mainTable.Controls.Add(Me.headerPanel, 0, 0)
        Me.mainTable.Controls.Add(Me.splitMain, 0, 1)
        Me.mainTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mainTable.Location = New System.Drawing.Point(0, 0)
        Me.mainTable.Name = "mainTable"
        Me.mainTable.RowCount = 2
        Me.mainTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 76.0!))
        Me.mainTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.mainTable.Size = New System.Drawing.Size(1180, 720)
        Me.mainTable.TabIndex = 0
        '
        'headerPanel
        '
        Me.headerPanel.Controls.Add(Me._lblTemplateInfo)
        Me.headerPanel.Controls.Add(Me.lblPrinter)
        Me.headerPanel.Controls.Add(Me._cboPrinter)
        Me.headerPanel.Controls.Add(Me.lblMode)
        Me.headerPanel.Controls.Add(Me._cboMode)
        Me.headerPanel.Controls.Add(Me.lblCopies)
        Me.headerPanel.Controls.Add(Me._nudCopies)
        Me.headerPanel.Controls.Add(Me._btnPrintSelected)
        Me.headerPanel.Controls.Add(Me._btnSavePreview)
        Me.headerPanel.Controls.Add(Me._btnExport)
        Me.headerPanel.Controls.Add(Me._btnClose)
        Me.headerPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.headerPanel.Location = New System.Drawing.Point(3, 3)
        Me.headerPanel.Name = "headerPanel"
        Me.headerPanel.Size = New System.Drawing.Size(1174, 70)
        Me.headerPanel.TabIndex = 0
        '
        '_lblTemplateInfo
        '
        Me._lblTemplateInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._lblTemplateInfo.Location = New System.Drawing.Point(10, 8)
        Me._lblTemplateInfo.Name = "_lblTemplateInfo"
        Me._lblTemplateInfo.Size = New System.Drawing.Size(1154, 20)
        Me._lblTemplateInfo.TabIndex = 0
        Me._lblTemplateInfo.Text = "Template information"
        Me._lblTemplateInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPrinter
        '
        Me.lblPrinter.Location = New System.Drawing.Point(10, 39)
        Me.lblPrinter.Name = "lblPrinter"
        Me.lblPrinter.Size = New System.Drawing.Size(48, 23)
        Me.lblPrinter.TabIndex = 1
        Me.lblPrinter.Text = "Printer"
        Me.lblPrinter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_cboPrinter
        '
        Me._cboPrinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cboPrinter.FormattingEnabled = True
        Me._cboPrinter.Location = New System.Drawing.Point(62, 40)
        Me._cboPrinter.Name = "_cboPrinter"
        Me._cboPrinter.Size = New System.Drawing.Size(230, 21)
        Me._cboPrinter.TabIndex = 2
        '
        'lblMode
        '
        Me.lblMode.Location = New System.Drawing.Point(304, 39)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(42, 23)
        Me.lblMode.TabIndex = 3
        Me.lblMode.Text = "Mode"
        Me.lblMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_cboMode
        '
        Me._cboMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cboMode.FormattingEnabled = True
        Me._cboMode.Location = New System.Drawing.Point(350, 40)
        Me._cboMode.Name = "_cboMode"
        Me._cboMode.Size = New System.Drawing.Size(145, 21)
        Me._cboMode.TabIndex = 4
        '
        'lblCopies
        '
        Me.lblCopies.Location = New System.Drawing.Point(506, 39)
        Me.lblCopies.Name = "lblCopies"
        Me.lblCopies.Size = New System.Drawing.Size(44, 23)
        Me.lblCopies.TabIndex = 5
        Me.lblCopies.Text = "Copies"
        Me.lblCopies.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_nudCopies
        '
        Me._nudCopies.Location = New System.Drawing.Point(554, 41)
        Me._nudCopies.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
        Me._nudCopies.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me._nudCopies.Name = "_nudCopies"
        Me._nudCopies.Size = New System.Drawing.Size(56, 20)
        Me._nudCopies.TabIndex = 6
        Me._nudCopies.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        '_btnPrintSelected
        '
        Me._btnPrintSelected.Location = New System.Drawing.Point(626, 36)
        Me._btnPrintSelected.Name = "_btnPrintSelected"
        Me._btnPrintSelected.Size = New System.Drawing.Size(104, 28)
        Me._btnPrintSelected.TabIndex = 7
        Me._btnPrintSelected.Text = "Print Selected"
        Me._btnPrintSelected.UseVisualStyleBackColor = True
        '
        '_btnSavePreview
        '
        Me._btnSavePreview.Location = New System.Drawing.Point(736, 36)
        Me._btnSavePreview.Name = "_btnSavePreview"
        Me._btnSavePreview.Size = New System.Drawing.Size(104, 28)
        Me._btnSavePreview.TabIndex = 8
        Me._btnSavePreview.Text = "Save Preview"
        Me._btnSavePreview.UseVisualStyleBackColor = True
        '
        '_btnExport
        '
        Me._btnExport.Location = New System.Drawing.Point(846, 36)
        Me._btnExport.Name = "_btnExport"
        Me._btnExport.Size = New System.Drawing.Size(94, 28)
        Me._btnExport.TabIndex = 9
        Me._btnExport.Text = "Export CSV"
        Me._btnExport.UseVisualStyleBackColor = True
        '
        '_btnClose
        '
        Me._btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._btnClose.Location = New System.Drawing.Point(1080, 36)
        Me._btnClose.Name = "_btnClose"
        Me._btnClose.Size = New System.Drawing.Size(84, 28)
        Me._btnClose.TabIndex = 10
        Me._btnClose.Text = "Close"
        Me._btnClose.UseVisualStyleBackColor = True
        '
        'splitMain
        '
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.splitMain.Location = New System.Drawing.Point(3, 79)
        Me.splitMain.Name = "splitMain"
        '
        'splitMain.Panel1
        '
        Me.splitMain.Panel1.Controls.Add(Me.leftTable)
        Me.splitMain.Panel1MinSize = 520
        '
        'splitMain.Panel2
        '
        Me.splitMain.Panel2.Controls.Add(Me.rightTable)
        Me.splitMain.Panel2MinSize = 360
        Me.splitMain.Size = New System.Drawing.Size(1174, 638)
        Me.splitMain.SplitterDistance = 744
        Me.splitMain.TabIndex = 1
        '
        'leftTable
        '
        Me.leftTable.ColumnCount = 1
        Me.leftTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.leftTable.Controls.Add(Me.grpResults, 0, 0)
        Me.leftTable.Controls.Add(Me._lblSummary, 0, 1)
        Me.leftTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.leftTable.Location = New System.Drawing.Point(0, 0)
        Me.leftTable.Name = "leftTable"
        Me.leftTable.RowCount = 2
        Me.leftTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.leftTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.leftTable.Size = New System.Drawing.Size(744, 638)
        Me.leftTable.TabIndex = 0
        '
        'grpResults
        '
        Me.grpResults.Controls.Add(Me._gridResults)
        Me.grpResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpResults.Location = New System.Drawing.Point(3, 3)
        Me.grpResults.Name = "grpResults"
        Me.grpResults.Padding = New System.Windows.Forms.Padding(8)
        Me.grpResults.Size = New System.Drawing.Size(738, 598)
        Me.grpResults.TabIndex = 0
        Me.grpResults.TabStop = False
        Me.grpResults.Text = "Scanner QA samples and results"
        '
        '_gridResults
        '
        Me._gridResults.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me._gridResults.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colSample, Me.colSymbology, Me.colExpected, Me.colScanned, Me.colResult, Me.colPrinter, Me.colMode, Me.colDpi, Me.colRecordedAt, Me.colNotes})
        Me._gridResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me._gridResults.Location = New System.Drawing.Point(8, 21)
        Me._gridResults.Name = "_gridResults"
        Me._gridResults.Size = New System.Drawing.Size(722, 569)
        Me._gridResults.TabIndex = 0
        '
        'colSample
        '
        Me.colSample.HeaderText = "Sample"
        Me.colSample.Name = "colSample"
        '
        'colSymbology
        '
        Me.colSymbology.HeaderText = "Barcode"
        Me.colSymbology.Name = "colSymbology"
        '
        'colExpected
        '
        Me.colExpected.HeaderText = "Expected"
        Me.colExpected.Name = "colExpected"
        '
        'colScanned
        '
        Me.colScanned.HeaderText = "Scanned"
        Me.colScanned.Name = "colScanned"
        '
        'colResult
        '
        Me.colResult.HeaderText = "Result"
        Me.colResult.Name = "colResult"
        '
        'colPrinter
        '
        Me.colPrinter.HeaderText = "Printer"
        Me.colPrinter.Name = "colPrinter"
        '
        'colMode
        '
        Me.colMode.HeaderText = "Mode"
        Me.colMode.Name = "colMode"
        '
        'colDpi
        '
        Me.colDpi.HeaderText = "DPI"
        Me.colDpi.Name = "colDpi"
        '
        'colRecordedAt
        '
        Me.colRecordedAt.HeaderText = "Recorded"
        Me.colRecordedAt.Name = "colRecordedAt"
        '
        'colNotes
        '
        Me.colNotes.HeaderText = "Notes"
        Me.colNotes.Name = "colNotes"
        '
        '_lblSummary
        '
        Me._lblSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me._lblSummary.Location = New System.Drawing.Point(3, 604)
        Me._lblSummary.Name = "_lblSummary"
        Me._lblSummary.Size = New System.Drawing.Size(738, 34)
        Me._lblSummary.TabIndex = 1
        Me._lblSummary.Text = "Ready."
        Me._lblSummary.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rightTable
        '
        Me.rightTable.ColumnCount = 1
        Me.rightTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.rightTable.Controls.Add(Me.grpScan, 0, 0)
        Me.rightTable.Controls.Add(Me.grpPreview, 0, 1)
        Me.rightTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rightTable.Location = New System.Drawing.Point(0, 0)
        Me.rightTable.Name = "rightTable"
        Me.rightTable.RowCount = 2
        Me.rightTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 226.0!))
        Me.rightTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.rightTable.Size = New System.Drawing.Size(426, 638)
        Me.rightTable.TabIndex = 0
        '
        'grpScan
        '
        Me.grpScan.Controls.Add(Me.scanTable)
        Me.grpScan.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpScan.Location = New System.Drawing.Point(3, 3)
        Me.grpScan.Name = "grpScan"
        Me.grpScan.Padding = New System.Windows.Forms.Padding(8)
        Me.grpScan.Size = New System.Drawing.Size(420, 220)
        Me.grpScan.TabIndex = 0
        Me.grpScan.TabStop = False
        Me.grpScan.Text = "Scan result"
        '
        'scanTable
        '
        Me.scanTable.ColumnCount = 2
        Me.scanTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 86.0!))
        Me.scanTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.scanTable.Controls.Add(Me.lblExpected, 0, 0)
        Me.scanTable.Controls.Add(Me._txtExpected, 1, 0)
        Me.scanTable.Controls.Add(Me.lblScanned, 0, 1)
        Me.scanTable.Controls.Add(Me._txtScanned, 1, 1)
        Me.scanTable.Controls.Add(Me.lblResult, 0, 2)
        Me.scanTable.Controls.Add(Me._cboResult, 1, 2)
        Me.scanTable.Controls.Add(Me.lblNotes, 0, 3)
        Me.scanTable.Controls.Add(Me._txtNotes, 1, 3)
        Me.scanTable.Controls.Add(Me.scanButtons, 0, 4)
        Me.scanTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scanTable.Location = New System.Drawing.Point(8, 21)
        Me.scanTable.Name = "scanTable"
        Me.scanTable.RowCount = 5
        Me.scanTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.scanTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.scanTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.scanTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.scanTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.scanTable.Size = New System.Drawing.Size(404, 191)
        Me.scanTable.TabIndex = 0
        '
        'lblExpected
        '
        Me.lblExpected.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblExpected.Location = New System.Drawing.Point(3, 0)
        Me.lblExpected.Name = "lblExpected"
        Me.lblExpected.Size = New System.Drawing.Size(80, 32)
        Me.lblExpected.TabIndex = 0
        Me.lblExpected.Text = "Expected"
        Me.lblExpected.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_txtExpected
        '
        Me._txtExpected.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtExpected.Location = New System.Drawing.Point(89, 3)
        Me._txtExpected.Name = "_txtExpected"
        Me._txtExpected.ReadOnly = True
        Me._txtExpected.Size = New System.Drawing.Size(312, 20)
        Me._txtExpected.TabIndex = 1
        '
        'lblScanned
        '
        Me.lblScanned.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblScanned.Location = New System.Drawing.Point(3, 32)
        Me.lblScanned.Name = "lblScanned"
        Me.lblScanned.Size = New System.Drawing.Size(80, 32)
        Me.lblScanned.TabIndex = 2
        Me.lblScanned.Text = "Scanned"
        Me.lblScanned.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_txtScanned
        '
        Me._txtScanned.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtScanned.Location = New System.Drawing.Point(89, 35)
        Me._txtScanned.Name = "_txtScanned"
        Me._txtScanned.Size = New System.Drawing.Size(312, 20)
        Me._txtScanned.TabIndex = 3
        '
        'lblResult
        '
        Me.lblResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblResult.Location = New System.Drawing.Point(3, 64)
        Me.lblResult.Name = "lblResult"
        Me.lblResult.Size = New System.Drawing.Size(80, 32)
        Me.lblResult.TabIndex = 4
        Me.lblResult.Text = "Result"
        Me.lblResult.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_cboResult
        '
        Me._cboResult.Dock = System.Windows.Forms.DockStyle.Left
        Me._cboResult.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cboResult.FormattingEnabled = True
        Me._cboResult.Location = New System.Drawing.Point(89, 67)
        Me._cboResult.Name = "_cboResult"
        Me._cboResult.Size = New System.Drawing.Size(120, 21)
        Me._cboResult.TabIndex = 5
        '
        'lblNotes
        '
        Me.lblNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNotes.Location = New System.Drawing.Point(3, 96)
        Me.lblNotes.Name = "lblNotes"
        Me.lblNotes.Size = New System.Drawing.Size(80, 55)
        Me.lblNotes.TabIndex = 6
        Me.lblNotes.Text = "Notes"
        Me.lblNotes.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_txtNotes
        '
        Me._txtNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtNotes.Location = New System.Drawing.Point(89, 99)
        Me._txtNotes.Multiline = True
        Me._txtNotes.Name = "_txtNotes"
        Me._txtNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me._txtNotes.Size = New System.Drawing.Size(312, 49)
        Me._txtNotes.TabIndex = 7
        '
        'scanButtons
        '
        Me.scanTable.SetColumnSpan(Me.scanButtons, 2)
        Me.scanButtons.Controls.Add(Me._btnRecord)
        Me.scanButtons.Controls.Add(Me._btnRefreshPreview)
        Me.scanButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scanButtons.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.scanButtons.Location = New System.Drawing.Point(3, 154)
        Me.scanButtons.Name = "scanButtons"
        Me.scanButtons.Size = New System.Drawing.Size(398, 34)
        Me.scanButtons.TabIndex = 8
        '
        '_btnRecord
        '
        Me._btnRecord.Location = New System.Drawing.Point(287, 3)
        Me._btnRecord.Name = "_btnRecord"
        Me._btnRecord.Size = New System.Drawing.Size(108, 28)
        Me._btnRecord.TabIndex = 0
        Me._btnRecord.Text = "Record Result"
        Me._btnRecord.UseVisualStyleBackColor = True
        '
        '_btnRefreshPreview
        '
        Me._btnRefreshPreview.Location = New System.Drawing.Point(173, 3)
        Me._btnRefreshPreview.Name = "_btnRefreshPreview"
        Me._btnRefreshPreview.Size = New System.Drawing.Size(108, 28)
        Me._btnRefreshPreview.TabIndex = 1
        Me._btnRefreshPreview.Text = "Refresh Preview"
        Me._btnRefreshPreview.UseVisualStyleBackColor = True
        '
        'grpPreview
        '
        Me.grpPreview.Controls.Add(Me._picPreview)
        Me.grpPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpPreview.Location = New System.Drawing.Point(3, 229)
        Me.grpPreview.Name = "grpPreview"
        Me.grpPreview.Padding = New System.Windows.Forms.Padding(8)
        Me.grpPreview.Size = New System.Drawing.Size(420, 406)
        Me.grpPreview.TabIndex = 1
        Me.grpPreview.TabStop = False
        Me.grpPreview.Text = "Label preview"
        '
        '_picPreview
        '
        Me._picPreview.BackColor = System.Drawing.Color.White
        Me._picPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._picPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me._picPreview.Location = New System.Drawing.Point(8, 21)
        Me._picPreview.Name = "_picPreview"
        Me._picPreview.Size = New System.Drawing.Size(404, 377)
        Me._picPreview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me._picPreview.TabIndex = 0
        Me._picPreview.TabStop = False
        '
        'FrmScannerQa
        '
        Me.AcceptButton = Me._btnRecord
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me._btnClose
        Me.ClientSize = New System.Drawing.Size(1180, 720)
        Me.Controls.Add(Me.mainTable)
        Me.MinimumSize = New System.Drawing.Size(1000, 620)
        Me.Name = "FrmScannerQa"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Scanner QA"
        Me.mainTable.ResumeLayout(False)
        Me.headerPanel.ResumeLayout(False)
        CType(Me._nudCopies, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel2.ResumeLayout(False)
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.ResumeLayout(False)
        Me.leftTable.ResumeLayout(False)
        Me.grpResults.ResumeLayout(False)
        CType(Me._gridResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.rightTable.ResumeLayout(False)
        Me.grpScan.ResumeLayout(False)
        Me.scanTable.ResumeLayout(False)
        Me.scanTable.PerformLayout()
        Me.scanButtons.ResumeLayout(False)
        Me.grpPreview.ResumeLayout(False)
        CType(Me._picPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents mainTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents headerPanel As System.Windows.Forms.Panel
    Friend WithEvents _lblTemplateInfo As System.Windows.Forms.Label
    Friend WithEvents lblPrinter As System.Windows.Forms.Label
    Friend WithEvents _cboPrinter As System.Windows.Forms.ComboBox
    Friend WithEvents lblMode As System.Windows.Forms.Label
    Friend WithEvents _cboMode As System.Windows.Forms.ComboBox
    Friend WithEvents lblCopies As System.Windows.Forms.Label
    Friend WithEvents _nudCopies As System.Windows.Forms.NumericUpDown
    Friend WithEvents _btnPrintSelected As System.Windows.Forms.Button
    Friend WithEvents _btnSavePreview As System.Windows.Forms.Button
    Friend WithEvents _btnExport As System.Windows.Forms.Button
    Friend WithEvents _btnClose As System.Windows.Forms.Button
    Friend WithEvents splitMain As System.Windows.Forms.SplitContainer
    Friend WithEvents leftTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grpResults As System.Windows.Forms.GroupBox
    Friend WithEvents _gridResults As System.Windows.Forms.DataGridView
    Friend WithEvents colSample As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSymbology As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colExpected As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colScanned As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colResult As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPrinter As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDpi As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRecordedAt As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colNotes As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _lblSummary As System.Windows.Forms.Label
    Friend WithEvents rightTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grpScan As System.Windows.Forms.GroupBox
    Friend WithEvents scanTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblExpected As System.Windows.Forms.Label
    Friend WithEvents _txtExpected As System.Windows.Forms.TextBox
    Friend WithEvents lblScanned As System.Windows.Forms.Label
    Friend WithEvents _txtScanned As System.Windows.Forms.TextBox
    Friend WithEvents lblResult As System.Windows.Forms.Label
    Friend WithEvents _cboResult As System.Windows.Forms.ComboBox
    Friend WithEvents lblNotes As System.Windows.Forms.Label
    Friend WithEvents _txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents scanButtons As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents _btnRecord As System.Windows.Forms.Button
    Friend WithEvents _btnRefreshPreview As System.Windows.Forms.Button
    Friend WithEvents grpPreview As System.Windows.Forms.GroupBox
    Friend WithEvents _picPreview As System.Windows.Forms.PictureBox
End Class
End Namespace
