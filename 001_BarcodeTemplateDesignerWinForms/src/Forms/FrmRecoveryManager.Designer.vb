Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmRecoveryManager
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
        Me._lblSummary = New System.Windows.Forms.Label()
        Me._lstSnapshots = New System.Windows.Forms.ListView()
        Me.colKind = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colCode = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colSaved = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colSize = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colFile = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.buttonPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me._btnClose = New System.Windows.Forms.Button()
        Me._btnRestore = New System.Windows.Forms.Button()
        Me._btnDelete = New System.Windows.Forms.Button()
        Me._btnOpenFolder = New System.Windows.Forms.Button()
        Me.buttonPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        '_lblSummary
        '
        Me._lblSummary.Dock = System.Windows.Forms.DockStyle.Top
        Me._lblSummary.Name = "_lblSummary"
        Me._lblSummary.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me._lblSummary.Size = New System.Drawing.Size(860, 32)
        Me._lblSummary.TabIndex = 0
        Me._lblSummary.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_lstSnapshots
        '
        Me._lstSnapshots.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colKind, Me.colCode, Me.colName, Me.colSaved, Me.colSize, Me.colFile})
        Me._lstSnapshots.Dock = System.Windows.Forms.DockStyle.Fill
        Me._lstSnapshots.FullRowSelect = True
        Me._lstSnapshots.HideSelection = False
        Me._lstSnapshots.MultiSelect = False
        Me._lstSnapshots.Name = "_lstSnapshots"
        Me._lstSnapshots.TabIndex = 1
        Me._lstSnapshots.UseCompatibleStateImageBehavior = False
        Me._lstSnapshots.View = System.Windows.Forms.View.Details
        '
        'columns
        '
        Me.colKind.Text = "Kind"
        Me.colKind.Width = 80
        Me.colCode.Text = "Template code"
        Me.colCode.Width = 120
        Me.colName.Text = "Template name"
        Me.colName.Width = 160
        Me.colSaved.Text = "Saved"
        Me.colSaved.Width = 135
        Me.colSize.Text = "Size"
        Me.colSize.Width = 70
        Me.colFile.Text = "File"
        Me.colFile.Width = 280
        '
        'buttonPanel
        '
        Me.buttonPanel.Controls.Add(Me._btnClose)
        Me.buttonPanel.Controls.Add(Me._btnRestore)
        Me.buttonPanel.Controls.Add(Me._btnDelete)
        Me.buttonPanel.Controls.Add(Me._btnOpenFolder)
        Me.buttonPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.buttonPanel.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.buttonPanel.Name = "buttonPanel"
        Me.buttonPanel.Padding = New System.Windows.Forms.Padding(6)
        Me.buttonPanel.Size = New System.Drawing.Size(860, 48)
        Me.buttonPanel.TabIndex = 2
        '
        '_btnClose
        '
        Me._btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._btnClose.Name = "_btnClose"
        Me._btnClose.Size = New System.Drawing.Size(90, 30)
        Me._btnClose.TabIndex = 3
        Me._btnClose.Text = "Close"
        Me._btnClose.UseVisualStyleBackColor = True
        '
        '_btnRestore
        '
        Me._btnRestore.Name = "_btnRestore"
        Me._btnRestore.Size = New System.Drawing.Size(90, 30)
        Me._btnRestore.TabIndex = 0
        Me._btnRestore.Text = "Restore"
        Me._btnRestore.UseVisualStyleBackColor = True
        '
        '_btnDelete
        '
        Me._btnDelete.Name = "_btnDelete"
        Me._btnDelete.Size = New System.Drawing.Size(90, 30)
        Me._btnDelete.TabIndex = 1
        Me._btnDelete.Text = "Delete"
        Me._btnDelete.UseVisualStyleBackColor = True
        '
        '_btnOpenFolder
        '
        Me._btnOpenFolder.Name = "_btnOpenFolder"
        Me._btnOpenFolder.Size = New System.Drawing.Size(110, 30)
        Me._btnOpenFolder.TabIndex = 2
        Me._btnOpenFolder.Text = "Open Folder"
        Me._btnOpenFolder.UseVisualStyleBackColor = True
        '
        'FrmRecoveryManager
        '
        Me.AcceptButton = Me._btnRestore
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me._btnClose
        Me.ClientSize = New System.Drawing.Size(860, 460)
        Me.Controls.Add(Me._lstSnapshots)
        Me.Controls.Add(Me.buttonPanel)
        Me.Controls.Add(Me._lblSummary)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.MinimizeBox = False
        Me.Name = "FrmRecoveryManager"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Recovery Snapshots"
        Me.buttonPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents _lblSummary As Label
    Friend WithEvents _lstSnapshots As ListView
    Friend WithEvents colKind As ColumnHeader
    Friend WithEvents colCode As ColumnHeader
    Friend WithEvents colName As ColumnHeader
    Friend WithEvents colSaved As ColumnHeader
    Friend WithEvents colSize As ColumnHeader
    Friend WithEvents colFile As ColumnHeader
    Friend WithEvents buttonPanel As FlowLayoutPanel
    Friend WithEvents _btnClose As Button
    Friend WithEvents _btnRestore As Button
    Friend WithEvents _btnDelete As Button
    Friend WithEvents _btnOpenFolder As Button
End Class
End Namespace
