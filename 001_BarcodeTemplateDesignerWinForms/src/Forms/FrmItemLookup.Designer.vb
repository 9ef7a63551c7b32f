Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmItemLookup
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
        Me.searchPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.lblSearch = New System.Windows.Forms.Label()
        Me._txtSearch = New System.Windows.Forms.TextBox()
        Me._btnSearch = New System.Windows.Forms.Button()
        Me._lblStatus = New System.Windows.Forms.Label()
        Me.splitMain = New System.Windows.Forms.SplitContainer()
        Me._lstItems = New System.Windows.Forms.ListView()
        Me.colBarcode = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colItemCode = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colNameAr = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colPrice = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colCurrency = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me._picPreview = New System.Windows.Forms.PictureBox()
        Me.buttonPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me._btnCancel = New System.Windows.Forms.Button()
        Me._btnSelect = New System.Windows.Forms.Button()
        Me.searchPanel.SuspendLayout()
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        CType(Me._picPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.buttonPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'searchPanel
        '
        Me.searchPanel.ColumnCount = 3
        Me.searchPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 230.0!))
        Me.searchPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.searchPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.searchPanel.Controls.Add(Me.lblSearch, 0, 0)
        Me.searchPanel.Controls.Add(Me._txtSearch, 1, 0)
        Me.searchPanel.Controls.Add(Me._btnSearch, 2, 0)
        Me.searchPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.searchPanel.Name = "searchPanel"
        Me.searchPanel.Padding = New System.Windows.Forms.Padding(6)
        Me.searchPanel.RowCount = 1
        Me.searchPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.searchPanel.Size = New System.Drawing.Size(940, 46)
        Me.searchPanel.TabIndex = 0
        '
        'lblSearch
        '
        Me.lblSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSearch.Name = "lblSearch"
        Me.lblSearch.Text = "Barcode, item code or item name"
        Me.lblSearch.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_txtSearch
        '
        Me._txtSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtSearch.Name = "_txtSearch"
        Me._txtSearch.TabIndex = 0
        '
        '_btnSearch
        '
        Me._btnSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me._btnSearch.Name = "_btnSearch"
        Me._btnSearch.TabIndex = 1
        Me._btnSearch.Text = "Search"
        Me._btnSearch.UseVisualStyleBackColor = True
        '
        '_lblStatus
        '
        Me._lblStatus.Dock = System.Windows.Forms.DockStyle.Top
        Me._lblStatus.Name = "_lblStatus"
        Me._lblStatus.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me._lblStatus.Size = New System.Drawing.Size(940, 28)
        Me._lblStatus.Text = "Type a barcode, item code or name and press Search."
        Me._lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'splitMain
        '
        Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitMain.Name = "splitMain"
        Me.splitMain.Panel1.Controls.Add(Me._lstItems)
        Me.splitMain.Panel2.Controls.Add(Me._picPreview)
        Me.splitMain.Size = New System.Drawing.Size(940, 398)
        Me.splitMain.SplitterDistance = 600
        Me.splitMain.TabIndex = 2
        '
        '_lstItems
        '
        Me._lstItems.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colBarcode, Me.colItemCode, Me.colName, Me.colNameAr, Me.colPrice, Me.colCurrency})
        Me._lstItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me._lstItems.FullRowSelect = True
        Me._lstItems.HideSelection = False
        Me._lstItems.MultiSelect = False
        Me._lstItems.Name = "_lstItems"
        Me._lstItems.TabIndex = 2
        Me._lstItems.UseCompatibleStateImageBehavior = False
        Me._lstItems.View = System.Windows.Forms.View.Details
        '
        'columns
        '
        Me.colBarcode.Text = "Barcode"
        Me.colBarcode.Width = 120
        Me.colItemCode.Text = "Item code"
        Me.colItemCode.Width = 90
        Me.colName.Text = "Name"
        Me.colName.Width = 160
        Me.colNameAr.Text = "Arabic name"
        Me.colNameAr.Width = 120
        Me.colPrice.Text = "Price"
        Me.colPrice.Width = 60
        Me.colCurrency.Text = "Currency"
        Me.colCurrency.Width = 50
        '
        '_picPreview
        '
        Me._picPreview.BackColor = System.Drawing.Color.WhiteSmoke
        Me._picPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me._picPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me._picPreview.Name = "_picPreview"
        Me._picPreview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me._picPreview.TabIndex = 0
        Me._picPreview.TabStop = False
        '
        'buttonPanel
        '
        Me.buttonPanel.Controls.Add(Me._btnCancel)
        Me.buttonPanel.Controls.Add(Me._btnSelect)
        Me.buttonPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.buttonPanel.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.buttonPanel.Name = "buttonPanel"
        Me.buttonPanel.Padding = New System.Windows.Forms.Padding(6)
        Me.buttonPanel.Size = New System.Drawing.Size(940, 48)
        Me.buttonPanel.TabIndex = 3
        '
        '_btnCancel
        '
        Me._btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._btnCancel.Name = "_btnCancel"
        Me._btnCancel.Size = New System.Drawing.Size(90, 30)
        Me._btnCancel.TabIndex = 5
        Me._btnCancel.Text = "Cancel"
        Me._btnCancel.UseVisualStyleBackColor = True
        '
        '_btnSelect
        '
        Me._btnSelect.Name = "_btnSelect"
        Me._btnSelect.Size = New System.Drawing.Size(110, 30)
        Me._btnSelect.TabIndex = 4
        Me._btnSelect.Text = "Use Item"
        Me._btnSelect.UseVisualStyleBackColor = True
        '
        'FrmItemLookup
        '
        Me.AcceptButton = Me._btnSearch
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me._btnCancel
        Me.ClientSize = New System.Drawing.Size(940, 520)
        Me.Controls.Add(Me.splitMain)
        Me.Controls.Add(Me.buttonPanel)
        Me.Controls.Add(Me._lblStatus)
        Me.Controls.Add(Me.searchPanel)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.MinimizeBox = False
        Me.Name = "FrmItemLookup"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Item Lookup"
        Me.searchPanel.ResumeLayout(False)
        Me.searchPanel.PerformLayout()
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel2.ResumeLayout(False)
        CType(Me.splitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMain.ResumeLayout(False)
        CType(Me._picPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.buttonPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents searchPanel As TableLayoutPanel
    Friend WithEvents lblSearch As Label
    Friend WithEvents _txtSearch As TextBox
    Friend WithEvents _btnSearch As Button
    Friend WithEvents _lblStatus As Label
    Friend WithEvents splitMain As SplitContainer
    Friend WithEvents _lstItems As ListView
    Friend WithEvents colBarcode As ColumnHeader
    Friend WithEvents colItemCode As ColumnHeader
    Friend WithEvents colName As ColumnHeader
    Friend WithEvents colNameAr As ColumnHeader
    Friend WithEvents colPrice As ColumnHeader
    Friend WithEvents colCurrency As ColumnHeader
    Friend WithEvents _picPreview As PictureBox
    Friend WithEvents buttonPanel As FlowLayoutPanel
    Friend WithEvents _btnCancel As Button
    Friend WithEvents _btnSelect As Button
End Class
End Namespace
