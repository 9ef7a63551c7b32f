Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmPreflightReport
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
        Me.mainTable = New System.Windows.Forms.TableLayoutPanel()
        Me.headerPanel = New System.Windows.Forms.Panel()
        Me._btnRun = New System.Windows.Forms.Button()
        Me._btnExport = New System.Windows.Forms.Button()
        Me._btnAutoFix = New System.Windows.Forms.Button()
        Me._btnPreview = New System.Windows.Forms.Button()
        Me._btnClose = New System.Windows.Forms.Button()
        Me._lblSummary = New System.Windows.Forms.Label()
        Me.splitMain = New System.Windows.Forms.SplitContainer()
        Me.leftTable = New System.Windows.Forms.TableLayoutPanel()
        Me.grpSamples = New System.Windows.Forms.GroupBox()
        Me._lstSamples = New System.Windows.Forms.ListView()
        Me.colSampleName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colSampleBarcode = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colSampleProduct = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colSamplePrice = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.grpIssues = New System.Windows.Forms.GroupBox()
        Me._lstIssues = New System.Windows.Forms.ListView()
        Me.colSeverity = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colCategory = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colSample = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colElement = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colMessage = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.grpPreview = New System.Windows.Forms.GroupBox()
        Me._picPreview = New System.Windows.Forms.PictureBox()
        Me.mainTable.SuspendLayout()
        Me.headerPanel.SuspendLayout()
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        Me.leftTable.SuspendLayout()
        Me.grpSamples.SuspendLayout()
        Me.grpIssues.SuspendLayout()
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
        Me.mainTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 58.0!))
        Me.mainTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.mainTable.Size = New System.Drawing.Size(1080, 680)
        Me.mainTable.TabIndex = 0
        '
        'headerPanel
        '
        Me.headerPanel.Controls.Add(Me._btnRun)
        Me.headerPanel.Controls.Add(Me._btnExport)
        Me.headerPanel.Controls.Add(Me._btnAutoFix)
        Me.headerPanel.Controls.Add(Me._btnPreview)
        Me.headerPanel.Controls.Add(Me._btnClose)
        Me.headerPanel.Controls.Add(Me._lblSummary)
        Me.headerPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.headerPanel.Location = New System.Drawing.Point(3, 3)
        Me.headerPanel.Name = "headerPanel"
        Me.headerPanel.Size = New System.Drawing.Size(1074, 52)
        Me.headerPanel.TabIndex = 0
        '
        '_btnRun
        '
        Me._btnRun.Location = New System.Drawing.Point(10, 10)
        Me._btnRun.Name = "_btnRun"
        Me._btnRun.Size = New System.Drawing.Size(110, 32)
        Me._btnRun.TabIndex = 0
        Me._btnRun.Text = "Run preflight"
        Me._btnRun.UseVisualStyleBackColor = True
        '
        '_btnExport
        '
        Me._btnExport.Location = New System.Drawing.Point(126, 10)
        Me._btnExport.Name = "_btnExport"
        Me._btnExport.Size = New System.Drawing.Size(110, 32)
        Me._btnExport.TabIndex = 1
        Me._btnExport.Text = "Export CSV"
        Me._btnExport.UseVisualStyleBackColor = True
        '
        '_btnAutoFix
        '
        Me._btnAutoFix.Location = New System.Drawing.Point(242, 10)
        Me._btnAutoFix.Name = "_btnAutoFix"
        Me._btnAutoFix.Size = New System.Drawing.Size(120, 32)
        Me._btnAutoFix.TabIndex = 2
        Me._btnAutoFix.Text = "Auto fix QA"
        Me._btnAutoFix.UseVisualStyleBackColor = True
        '
        '_btnPreview
        '
        Me._btnPreview.Location = New System.Drawing.Point(368, 10)
        Me._btnPreview.Name = "_btnPreview"
        Me._btnPreview.Size = New System.Drawing.Size(120, 32)
        Me._btnPreview.TabIndex = 3
        Me._btnPreview.Text = "Preview sample"
        Me._btnPreview.UseVisualStyleBackColor = True
        '
        '_btnClose
        '
        Me._btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._btnClose.Location = New System.Drawing.Point(980, 10)
        Me._btnClose.Name = "_btnClose"
        Me._btnClose.Size = New System.Drawing.Size(84, 32)
        Me._btnClose.TabIndex = 5
        Me._btnClose.Text = "Close"
        Me._btnClose.UseVisualStyleBackColor = True
        '
        '_lblSummary
        '
        Me._lblSummary.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._lblSummary.Location = New System.Drawing.Point(500, 10)
        Me._lblSummary.Name = "_lblSummary"
        Me._lblSummary.Size = New System.Drawing.Size(470, 32)
        Me._lblSummary.TabIndex = 4
        Me._lblSummary.Text = "Ready."
        Me._lblSummary.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'splitMain
        '
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splitMain.Location = New System.Drawing.Point(3, 61)
        Me.splitMain.Name = "splitMain"
        '
        'splitMain.Panel1
        '
        Me.splitMain.Panel1.Controls.Add(Me.leftTable)
        Me.splitMain.Panel1MinSize = 420
        '
        'splitMain.Panel2
        '
        Me.splitMain.Panel2.Controls.Add(Me.grpPreview)
        Me.splitMain.Panel2MinSize = 320
        Me.splitMain.Size = New System.Drawing.Size(1074, 616)
        Me.splitMain.SplitterDistance = 610
        Me.splitMain.TabIndex = 1
        '
        'leftTable
        '
        Me.leftTable.ColumnCount = 1
        Me.leftTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.leftTable.Controls.Add(Me.grpSamples, 0, 0)
        Me.leftTable.Controls.Add(Me.grpIssues, 0, 1)
        Me.leftTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.leftTable.Location = New System.Drawing.Point(0, 0)
        Me.leftTable.Name = "leftTable"
        Me.leftTable.RowCount = 2
        Me.leftTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 34.0!))
        Me.leftTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 66.0!))
        Me.leftTable.Size = New System.Drawing.Size(610, 616)
        Me.leftTable.TabIndex = 0
        '
        'grpSamples
        '
        Me.grpSamples.Controls.Add(Me._lstSamples)
        Me.grpSamples.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpSamples.Location = New System.Drawing.Point(3, 3)
        Me.grpSamples.Name = "grpSamples"
        Me.grpSamples.Padding = New System.Windows.Forms.Padding(8)
        Me.grpSamples.Size = New System.Drawing.Size(604, 203)
        Me.grpSamples.TabIndex = 0
        Me.grpSamples.TabStop = False
        Me.grpSamples.Text = "Sample rows"
        '
        '_lstSamples
        '
        Me._lstSamples.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colSampleName, Me.colSampleBarcode, Me.colSampleProduct, Me.colSamplePrice})
        Me._lstSamples.Dock = System.Windows.Forms.DockStyle.Fill
        Me._lstSamples.FullRowSelect = True
        Me._lstSamples.HideSelection = False
        Me._lstSamples.Location = New System.Drawing.Point(8, 21)
        Me._lstSamples.MultiSelect = False
        Me._lstSamples.Name = "_lstSamples"
        Me._lstSamples.Size = New System.Drawing.Size(588, 174)
        Me._lstSamples.TabIndex = 0
        Me._lstSamples.UseCompatibleStateImageBehavior = False
        Me._lstSamples.View = System.Windows.Forms.View.Details
        '
        'colSampleName
        '
        Me.colSampleName.Text = "Name"
        Me.colSampleName.Width = 130
        '
        'colSampleBarcode
        '
        Me.colSampleBarcode.Text = "Barcode"
        Me.colSampleBarcode.Width = 120
        '
        'colSampleProduct
        '
        Me.colSampleProduct.Text = "Product"
        Me.colSampleProduct.Width = 220
        '
        'colSamplePrice
        '
        Me.colSamplePrice.Text = "Price"
        Me.colSamplePrice.Width = 80
        '
        'grpIssues
        '
        Me.grpIssues.Controls.Add(Me._lstIssues)
        Me.grpIssues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpIssues.Location = New System.Drawing.Point(3, 212)
        Me.grpIssues.Name = "grpIssues"
        Me.grpIssues.Padding = New System.Windows.Forms.Padding(8)
        Me.grpIssues.Size = New System.Drawing.Size(604, 401)
        Me.grpIssues.TabIndex = 1
        Me.grpIssues.TabStop = False
        Me.grpIssues.Text = "Preflight issues"
        '
        '_lstIssues
        '
        Me._lstIssues.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colSeverity, Me.colCategory, Me.colSample, Me.colElement, Me.colMessage})
        Me._lstIssues.Dock = System.Windows.Forms.DockStyle.Fill
        Me._lstIssues.FullRowSelect = True
        Me._lstIssues.HideSelection = False
        Me._lstIssues.Location = New System.Drawing.Point(8, 21)
        Me._lstIssues.MultiSelect = False
        Me._lstIssues.Name = "_lstIssues"
        Me._lstIssues.Size = New System.Drawing.Size(588, 372)
        Me._lstIssues.TabIndex = 0
        Me._lstIssues.UseCompatibleStateImageBehavior = False
        Me._lstIssues.View = System.Windows.Forms.View.Details
        '
        'colSeverity
        '
        Me.colSeverity.Text = "Severity"
        Me.colSeverity.Width = 70
        '
        'colCategory
        '
        Me.colCategory.Text = "Category"
        Me.colCategory.Width = 95
        '
        'colSample
        '
        Me.colSample.Text = "Sample"
        Me.colSample.Width = 110
        '
        'colElement
        '
        Me.colElement.Text = "Element"
        Me.colElement.Width = 120
        '
        'colMessage
        '
        Me.colMessage.Text = "Message"
        Me.colMessage.Width = 360
        '
        'grpPreview
        '
        Me.grpPreview.Controls.Add(Me._picPreview)
        Me.grpPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpPreview.Location = New System.Drawing.Point(0, 0)
        Me.grpPreview.Name = "grpPreview"
        Me.grpPreview.Padding = New System.Windows.Forms.Padding(8)
        Me.grpPreview.Size = New System.Drawing.Size(460, 616)
        Me.grpPreview.TabIndex = 0
        Me.grpPreview.TabStop = False
        Me.grpPreview.Text = "Rendered preview"
        '
        '_picPreview
        '
        Me._picPreview.BackColor = System.Drawing.Color.WhiteSmoke
        Me._picPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._picPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me._picPreview.Location = New System.Drawing.Point(8, 21)
        Me._picPreview.Name = "_picPreview"
        Me._picPreview.Size = New System.Drawing.Size(444, 587)
        Me._picPreview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me._picPreview.TabIndex = 0
        Me._picPreview.TabStop = False
        '
        'FrmPreflightReport
        '
        Me.AcceptButton = Me._btnRun
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me._btnClose
        Me.ClientSize = New System.Drawing.Size(1080, 680)
        Me.Controls.Add(Me.mainTable)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.MinimumSize = New System.Drawing.Size(920, 560)
        Me.Name = "FrmPreflightReport"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Template Preflight QA"
        Me.mainTable.ResumeLayout(False)
        Me.headerPanel.ResumeLayout(False)
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel2.ResumeLayout(False)
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.ResumeLayout(False)
        Me.leftTable.ResumeLayout(False)
        Me.grpSamples.ResumeLayout(False)
        Me.grpIssues.ResumeLayout(False)
        Me.grpPreview.ResumeLayout(False)
        CType(Me._picPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents mainTable As TableLayoutPanel
    Friend WithEvents headerPanel As Panel
    Friend WithEvents _btnRun As Button
    Friend WithEvents _btnExport As Button
    Friend WithEvents _btnAutoFix As Button
    Friend WithEvents _btnPreview As Button
    Friend WithEvents _btnClose As Button
    Friend WithEvents _lblSummary As Label
    Friend WithEvents splitMain As SplitContainer
    Friend WithEvents leftTable As TableLayoutPanel
    Friend WithEvents grpSamples As GroupBox
    Friend WithEvents _lstSamples As ListView
    Friend WithEvents colSampleName As ColumnHeader
    Friend WithEvents colSampleBarcode As ColumnHeader
    Friend WithEvents colSampleProduct As ColumnHeader
    Friend WithEvents colSamplePrice As ColumnHeader
    Friend WithEvents grpIssues As GroupBox
    Friend WithEvents _lstIssues As ListView
    Friend WithEvents colSeverity As ColumnHeader
    Friend WithEvents colCategory As ColumnHeader
    Friend WithEvents colSample As ColumnHeader
    Friend WithEvents colElement As ColumnHeader
    Friend WithEvents colMessage As ColumnHeader
    Friend WithEvents grpPreview As GroupBox
    Friend WithEvents _picPreview As PictureBox
End Class
End Namespace
