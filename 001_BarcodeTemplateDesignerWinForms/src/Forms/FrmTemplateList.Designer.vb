Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmTemplateList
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
        Me.connectionPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.lblConnection = New System.Windows.Forms.Label()
        Me._txtConnection = New System.Windows.Forms.TextBox()
        Me._btnUseSolviLor = New System.Windows.Forms.Button()
        Me.lblCompanyCode = New System.Windows.Forms.Label()
        Me._txtCompanyCode = New System.Windows.Forms.TextBox()
        Me._btnRefresh = New System.Windows.Forms.Button()
        Me._lblStatus = New System.Windows.Forms.Label()
        Me._lstTemplates = New System.Windows.Forms.ListView()
        Me.colCode = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colNameEn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colNameAr = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colPrinterMode = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colUpdated = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.buttonPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me._btnClose = New System.Windows.Forms.Button()
        Me._btnOpen = New System.Windows.Forms.Button()
        Me._btnSaveCurrent = New System.Windows.Forms.Button()
        Me._cmbPrinterMode = New System.Windows.Forms.ComboBox()
        Me.lblPrinterMode = New System.Windows.Forms.Label()
        Me.connectionPanel.SuspendLayout()
        Me.buttonPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'connectionPanel
        '
        Me.connectionPanel.ColumnCount = 3
        Me.connectionPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.connectionPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.connectionPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.connectionPanel.Controls.Add(Me.lblConnection, 0, 0)
        Me.connectionPanel.Controls.Add(Me._txtConnection, 1, 0)
        Me.connectionPanel.Controls.Add(Me._btnUseSolviLor, 2, 0)
        Me.connectionPanel.Controls.Add(Me.lblCompanyCode, 0, 1)
        Me.connectionPanel.Controls.Add(Me._txtCompanyCode, 1, 1)
        Me.connectionPanel.Controls.Add(Me._btnRefresh, 2, 1)
        Me.connectionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.connectionPanel.Name = "connectionPanel"
        Me.connectionPanel.Padding = New System.Windows.Forms.Padding(6)
        Me.connectionPanel.RowCount = 2
        Me.connectionPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.connectionPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.connectionPanel.Size = New System.Drawing.Size(820, 80)
        Me.connectionPanel.TabIndex = 0
        '
        'lblConnection
        '
        Me.lblConnection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblConnection.Name = "lblConnection"
        Me.lblConnection.Text = "SQL connection"
        Me.lblConnection.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_txtConnection
        '
        Me._txtConnection.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtConnection.Name = "_txtConnection"
        Me._txtConnection.TabIndex = 0
        '
        '_btnUseSolviLor
        '
        Me._btnUseSolviLor.Dock = System.Windows.Forms.DockStyle.Fill
        Me._btnUseSolviLor.Name = "_btnUseSolviLor"
        Me._btnUseSolviLor.TabIndex = 1
        Me._btnUseSolviLor.Text = "ERP Connection"
        Me._btnUseSolviLor.UseVisualStyleBackColor = True
        '
        'lblCompanyCode
        '
        Me.lblCompanyCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCompanyCode.Name = "lblCompanyCode"
        Me.lblCompanyCode.Text = "Company code"
        Me.lblCompanyCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_txtCompanyCode
        '
        Me._txtCompanyCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtCompanyCode.Name = "_txtCompanyCode"
        Me._txtCompanyCode.TabIndex = 2
        '
        '_btnRefresh
        '
        Me._btnRefresh.Dock = System.Windows.Forms.DockStyle.Fill
        Me._btnRefresh.Name = "_btnRefresh"
        Me._btnRefresh.TabIndex = 3
        Me._btnRefresh.Text = "Refresh"
        Me._btnRefresh.UseVisualStyleBackColor = True
        '
        '_lblStatus
        '
        Me._lblStatus.Dock = System.Windows.Forms.DockStyle.Top
        Me._lblStatus.Name = "_lblStatus"
        Me._lblStatus.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me._lblStatus.Size = New System.Drawing.Size(820, 28)
        Me._lblStatus.Text = "Ready."
        Me._lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_lstTemplates
        '
        Me._lstTemplates.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colCode, Me.colNameEn, Me.colNameAr, Me.colPrinterMode, Me.colUpdated})
        Me._lstTemplates.Dock = System.Windows.Forms.DockStyle.Fill
        Me._lstTemplates.FullRowSelect = True
        Me._lstTemplates.HideSelection = False
        Me._lstTemplates.MultiSelect = False
        Me._lstTemplates.Name = "_lstTemplates"
        Me._lstTemplates.TabIndex = 4
        Me._lstTemplates.UseCompatibleStateImageBehavior = False
        Me._lstTemplates.View = System.Windows.Forms.View.Details
        '
        'columns
        '
        Me.colCode.Text = "Template code"
        Me.colCode.Width = 150
        Me.colNameEn.Text = "English name"
        Me.colNameEn.Width = 200
        Me.colNameAr.Text = "Arabic name"
        Me.colNameAr.Width = 200
        Me.colPrinterMode.Text = "Printer mode"
        Me.colPrinterMode.Width = 100
        Me.colUpdated.Text = "Updated"
        Me.colUpdated.Width = 130
        '
        'buttonPanel
        '
        Me.buttonPanel.Controls.Add(Me._btnClose)
        Me.buttonPanel.Controls.Add(Me._btnOpen)
        Me.buttonPanel.Controls.Add(Me._btnSaveCurrent)
        Me.buttonPanel.Controls.Add(Me._cmbPrinterMode)
        Me.buttonPanel.Controls.Add(Me.lblPrinterMode)
        Me.buttonPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.buttonPanel.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.buttonPanel.Name = "buttonPanel"
        Me.buttonPanel.Padding = New System.Windows.Forms.Padding(6)
        Me.buttonPanel.Size = New System.Drawing.Size(820, 48)
        Me.buttonPanel.TabIndex = 5
        '
        '_btnClose
        '
        Me._btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._btnClose.Name = "_btnClose"
        Me._btnClose.Size = New System.Drawing.Size(90, 30)
        Me._btnClose.TabIndex = 9
        Me._btnClose.Text = "Close"
        Me._btnClose.UseVisualStyleBackColor = True
        '
        '_btnOpen
        '
        Me._btnOpen.Name = "_btnOpen"
        Me._btnOpen.Size = New System.Drawing.Size(90, 30)
        Me._btnOpen.TabIndex = 8
        Me._btnOpen.Text = "Open"
        Me._btnOpen.UseVisualStyleBackColor = True
        '
        '_btnSaveCurrent
        '
        Me._btnSaveCurrent.Name = "_btnSaveCurrent"
        Me._btnSaveCurrent.Size = New System.Drawing.Size(110, 30)
        Me._btnSaveCurrent.TabIndex = 7
        Me._btnSaveCurrent.Text = "Save Current"
        Me._btnSaveCurrent.UseVisualStyleBackColor = True
        '
        '_cmbPrinterMode
        '
        Me._cmbPrinterMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cmbPrinterMode.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me._cmbPrinterMode.Name = "_cmbPrinterMode"
        Me._cmbPrinterMode.Size = New System.Drawing.Size(120, 23)
        Me._cmbPrinterMode.TabIndex = 6
        '
        'lblPrinterMode
        '
        Me.lblPrinterMode.Name = "lblPrinterMode"
        Me.lblPrinterMode.Size = New System.Drawing.Size(90, 30)
        Me.lblPrinterMode.Text = "Printer mode"
        Me.lblPrinterMode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FrmTemplateList
        '
        Me.AcceptButton = Me._btnOpen
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me._btnClose
        Me.ClientSize = New System.Drawing.Size(820, 480)
        Me.Controls.Add(Me._lstTemplates)
        Me.Controls.Add(Me.buttonPanel)
        Me.Controls.Add(Me._lblStatus)
        Me.Controls.Add(Me.connectionPanel)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.MinimizeBox = False
        Me.Name = "FrmTemplateList"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "SQL Templates"
        Me.connectionPanel.ResumeLayout(False)
        Me.connectionPanel.PerformLayout()
        Me.buttonPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents connectionPanel As TableLayoutPanel
    Friend WithEvents lblConnection As Label
    Friend WithEvents _txtConnection As TextBox
    Friend WithEvents _btnUseSolviLor As Button
    Friend WithEvents lblCompanyCode As Label
    Friend WithEvents _txtCompanyCode As TextBox
    Friend WithEvents _btnRefresh As Button
    Friend WithEvents _lblStatus As Label
    Friend WithEvents _lstTemplates As ListView
    Friend WithEvents colCode As ColumnHeader
    Friend WithEvents colNameEn As ColumnHeader
    Friend WithEvents colNameAr As ColumnHeader
    Friend WithEvents colPrinterMode As ColumnHeader
    Friend WithEvents colUpdated As ColumnHeader
    Friend WithEvents buttonPanel As FlowLayoutPanel
    Friend WithEvents _btnClose As Button
    Friend WithEvents _btnOpen As Button
    Friend WithEvents _btnSaveCurrent As Button
    Friend WithEvents _cmbPrinterMode As ComboBox
    Friend WithEvents lblPrinterMode As Label
End Class
End Namespace
