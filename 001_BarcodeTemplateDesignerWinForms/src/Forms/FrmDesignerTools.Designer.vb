Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmDesignerTools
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
        Me.toolsTabs = New System.Windows.Forms.TabControl()
        Me.tabTemplate = New System.Windows.Forms.TabPage()
        Me.pgTemplateSettings = New System.Windows.Forms.PropertyGrid()
        Me.panelTemplateActions = New System.Windows.Forms.Panel()
        Me.btnApplyTemplate = New System.Windows.Forms.Button()
        Me.tabBarcode = New System.Windows.Forms.TabPage()
        Me.pgBarcodeSettings = New System.Windows.Forms.PropertyGrid()
        Me.lblBarcodeNote = New System.Windows.Forms.Label()
        Me.panelBarcodeActions = New System.Windows.Forms.Panel()
        Me.btnApplyBarcode = New System.Windows.Forms.Button()
        Me.tabCalibration = New System.Windows.Forms.TabPage()
        Me.pgCalibration = New System.Windows.Forms.PropertyGrid()
        Me.panelCalibrationActions = New System.Windows.Forms.Panel()
        Me.btnSaveCalibration = New System.Windows.Forms.Button()
        Me.tabBatch = New System.Windows.Forms.TabPage()
        Me.txtBatchCsv = New System.Windows.Forms.TextBox()
        Me.panelBatchActions = New System.Windows.Forms.Panel()
        Me.btnSaveCsv = New System.Windows.Forms.Button()
        Me.btnLoadCsv = New System.Windows.Forms.Button()
        Me.tabPreflight = New System.Windows.Forms.TabPage()
        Me.txtPreflightReport = New System.Windows.Forms.TextBox()
        Me.panelPreflightActions = New System.Windows.Forms.Panel()
        Me.btnRunPreflight = New System.Windows.Forms.Button()
        Me.tabItemLookup = New System.Windows.Forms.TabPage()
        Me.pgSampleData = New System.Windows.Forms.PropertyGrid()
        Me.panelItemActions = New System.Windows.Forms.Panel()
        Me.btnApplySampleData = New System.Windows.Forms.Button()
        Me.tabRecovery = New System.Windows.Forms.TabPage()
        Me.lstRecovery = New System.Windows.Forms.ListBox()
        Me.panelRecoveryActions = New System.Windows.Forms.Panel()
        Me.btnRestoreSnapshot = New System.Windows.Forms.Button()
        Me.btnRefreshRecovery = New System.Windows.Forms.Button()
        Me.btnSaveSnapshot = New System.Windows.Forms.Button()
        Me.toolsTabs.SuspendLayout()
        Me.tabTemplate.SuspendLayout()
        Me.panelTemplateActions.SuspendLayout()
        Me.tabBarcode.SuspendLayout()
        Me.panelBarcodeActions.SuspendLayout()
        Me.tabCalibration.SuspendLayout()
        Me.panelCalibrationActions.SuspendLayout()
        Me.tabBatch.SuspendLayout()
        Me.panelBatchActions.SuspendLayout()
        Me.tabPreflight.SuspendLayout()
        Me.panelPreflightActions.SuspendLayout()
        Me.tabItemLookup.SuspendLayout()
        Me.panelItemActions.SuspendLayout()
        Me.tabRecovery.SuspendLayout()
        Me.panelRecoveryActions.SuspendLayout()
        Me.SuspendLayout()
        '
        'toolsTabs
        '
        Me.toolsTabs.Controls.Add(Me.tabTemplate)
        Me.toolsTabs.Controls.Add(Me.tabBarcode)
        Me.toolsTabs.Controls.Add(Me.tabCalibration)
        Me.toolsTabs.Controls.Add(Me.tabBatch)
        Me.toolsTabs.Controls.Add(Me.tabPreflight)
        Me.toolsTabs.Controls.Add(Me.tabItemLookup)
        Me.toolsTabs.Controls.Add(Me.tabRecovery)
        Me.toolsTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.toolsTabs.Location = New System.Drawing.Point(0, 0)
        Me.toolsTabs.Name = "toolsTabs"
        Me.toolsTabs.SelectedIndex = 0
        Me.toolsTabs.Size = New System.Drawing.Size(900, 620)
        Me.toolsTabs.TabIndex = 0
        '
        'tabTemplate
        '
        Me.tabTemplate.Controls.Add(Me.pgTemplateSettings)
        Me.tabTemplate.Controls.Add(Me.panelTemplateActions)
        Me.tabTemplate.Location = New System.Drawing.Point(4, 22)
        Me.tabTemplate.Name = "tabTemplate"
        Me.tabTemplate.Padding = New System.Windows.Forms.Padding(8)
        Me.tabTemplate.Size = New System.Drawing.Size(892, 594)
        Me.tabTemplate.TabIndex = 0
        Me.tabTemplate.Text = "Template Settings"
        Me.tabTemplate.UseVisualStyleBackColor = True
        '
        'pgTemplateSettings
        '
        Me.pgTemplateSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pgTemplateSettings.HelpVisible = True
        Me.pgTemplateSettings.Location = New System.Drawing.Point(8, 8)
        Me.pgTemplateSettings.Name = "pgTemplateSettings"
        Me.pgTemplateSettings.Size = New System.Drawing.Size(876, 535)
        Me.pgTemplateSettings.TabIndex = 0
        Me.pgTemplateSettings.ToolbarVisible = True
        '
        'panelTemplateActions
        '
        Me.panelTemplateActions.Controls.Add(Me.btnApplyTemplate)
        Me.panelTemplateActions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelTemplateActions.Location = New System.Drawing.Point(8, 543)
        Me.panelTemplateActions.Name = "panelTemplateActions"
        Me.panelTemplateActions.Size = New System.Drawing.Size(876, 43)
        Me.panelTemplateActions.TabIndex = 1
        '
        'btnApplyTemplate
        '
        Me.btnApplyTemplate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnApplyTemplate.Location = New System.Drawing.Point(733, 8)
        Me.btnApplyTemplate.Name = "btnApplyTemplate"
        Me.btnApplyTemplate.Size = New System.Drawing.Size(140, 28)
        Me.btnApplyTemplate.TabIndex = 0
        Me.btnApplyTemplate.Text = "Apply Template"
        Me.btnApplyTemplate.UseVisualStyleBackColor = True
        '
        'tabBarcode
        '
        Me.tabBarcode.Controls.Add(Me.pgBarcodeSettings)
        Me.tabBarcode.Controls.Add(Me.lblBarcodeNote)
        Me.tabBarcode.Controls.Add(Me.panelBarcodeActions)
        Me.tabBarcode.Location = New System.Drawing.Point(4, 22)
        Me.tabBarcode.Name = "tabBarcode"
        Me.tabBarcode.Padding = New System.Windows.Forms.Padding(8)
        Me.tabBarcode.Size = New System.Drawing.Size(892, 594)
        Me.tabBarcode.TabIndex = 1
        Me.tabBarcode.Text = "Barcode Settings"
        Me.tabBarcode.UseVisualStyleBackColor = True
        '
        'pgBarcodeSettings
        '
        Me.pgBarcodeSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pgBarcodeSettings.HelpVisible = True
        Me.pgBarcodeSettings.Location = New System.Drawing.Point(8, 40)
        Me.pgBarcodeSettings.Name = "pgBarcodeSettings"
        Me.pgBarcodeSettings.Size = New System.Drawing.Size(876, 503)
        Me.pgBarcodeSettings.TabIndex = 1
        Me.pgBarcodeSettings.ToolbarVisible = True
        '
        'lblBarcodeNote
        '
        Me.lblBarcodeNote.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblBarcodeNote.Location = New System.Drawing.Point(8, 8)
        Me.lblBarcodeNote.Name = "lblBarcodeNote"
        Me.lblBarcodeNote.Size = New System.Drawing.Size(876, 32)
        Me.lblBarcodeNote.TabIndex = 0
        Me.lblBarcodeNote.Text = "Select a barcode first."
        Me.lblBarcodeNote.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'panelBarcodeActions
        '
        Me.panelBarcodeActions.Controls.Add(Me.btnApplyBarcode)
        Me.panelBarcodeActions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelBarcodeActions.Location = New System.Drawing.Point(8, 543)
        Me.panelBarcodeActions.Name = "panelBarcodeActions"
        Me.panelBarcodeActions.Size = New System.Drawing.Size(876, 43)
        Me.panelBarcodeActions.TabIndex = 2
        '
        'btnApplyBarcode
        '
        Me.btnApplyBarcode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnApplyBarcode.Location = New System.Drawing.Point(733, 8)
        Me.btnApplyBarcode.Name = "btnApplyBarcode"
        Me.btnApplyBarcode.Size = New System.Drawing.Size(140, 28)
        Me.btnApplyBarcode.TabIndex = 0
        Me.btnApplyBarcode.Text = "Apply Barcode"
        Me.btnApplyBarcode.UseVisualStyleBackColor = True
        '
        'tabCalibration
        '
        Me.tabCalibration.Controls.Add(Me.pgCalibration)
        Me.tabCalibration.Controls.Add(Me.panelCalibrationActions)
        Me.tabCalibration.Location = New System.Drawing.Point(4, 22)
        Me.tabCalibration.Name = "tabCalibration"
        Me.tabCalibration.Padding = New System.Windows.Forms.Padding(8)
        Me.tabCalibration.Size = New System.Drawing.Size(892, 594)
        Me.tabCalibration.TabIndex = 2
        Me.tabCalibration.Text = "Printer Calibration"
        Me.tabCalibration.UseVisualStyleBackColor = True
        '
        'pgCalibration
        '
        Me.pgCalibration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pgCalibration.HelpVisible = True
        Me.pgCalibration.Location = New System.Drawing.Point(8, 8)
        Me.pgCalibration.Name = "pgCalibration"
        Me.pgCalibration.Size = New System.Drawing.Size(876, 535)
        Me.pgCalibration.TabIndex = 0
        Me.pgCalibration.ToolbarVisible = True
        '
        'panelCalibrationActions
        '
        Me.panelCalibrationActions.Controls.Add(Me.btnSaveCalibration)
        Me.panelCalibrationActions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelCalibrationActions.Location = New System.Drawing.Point(8, 543)
        Me.panelCalibrationActions.Name = "panelCalibrationActions"
        Me.panelCalibrationActions.Size = New System.Drawing.Size(876, 43)
        Me.panelCalibrationActions.TabIndex = 1
        '
        'btnSaveCalibration
        '
        Me.btnSaveCalibration.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSaveCalibration.Location = New System.Drawing.Point(733, 8)
        Me.btnSaveCalibration.Name = "btnSaveCalibration"
        Me.btnSaveCalibration.Size = New System.Drawing.Size(140, 28)
        Me.btnSaveCalibration.TabIndex = 0
        Me.btnSaveCalibration.Text = "Save Calibration"
        Me.btnSaveCalibration.UseVisualStyleBackColor = True
        '
        'tabBatch
        '
        Me.tabBatch.Controls.Add(Me.txtBatchCsv)
        Me.tabBatch.Controls.Add(Me.panelBatchActions)
        Me.tabBatch.Location = New System.Drawing.Point(4, 22)
        Me.tabBatch.Name = "tabBatch"
        Me.tabBatch.Padding = New System.Windows.Forms.Padding(8)
        Me.tabBatch.Size = New System.Drawing.Size(892, 594)
        Me.tabBatch.TabIndex = 3
        Me.tabBatch.Text = "Batch Print CSV"
        Me.tabBatch.UseVisualStyleBackColor = True
        '
        'txtBatchCsv
        '
        Me.txtBatchCsv.AcceptsReturn = True
        Me.txtBatchCsv.AcceptsTab = True
        Me.txtBatchCsv.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtBatchCsv.Font = New System.Drawing.Font("Consolas", 9.0!)
        Me.txtBatchCsv.Location = New System.Drawing.Point(8, 51)
        Me.txtBatchCsv.Multiline = True
        Me.txtBatchCsv.Name = "txtBatchCsv"
        Me.txtBatchCsv.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtBatchCsv.Size = New System.Drawing.Size(876, 535)
        Me.txtBatchCsv.TabIndex = 1
        Me.txtBatchCsv.WordWrap = False
        '
        'panelBatchActions
        '
        Me.panelBatchActions.Controls.Add(Me.btnSaveCsv)
        Me.panelBatchActions.Controls.Add(Me.btnLoadCsv)
        Me.panelBatchActions.Dock = System.Windows.Forms.DockStyle.Top
        Me.panelBatchActions.Location = New System.Drawing.Point(8, 8)
        Me.panelBatchActions.Name = "panelBatchActions"
        Me.panelBatchActions.Size = New System.Drawing.Size(876, 43)
        Me.panelBatchActions.TabIndex = 0
        '
        'btnSaveCsv
        '
        Me.btnSaveCsv.Location = New System.Drawing.Point(139, 8)
        Me.btnSaveCsv.Name = "btnSaveCsv"
        Me.btnSaveCsv.Size = New System.Drawing.Size(120, 28)
        Me.btnSaveCsv.TabIndex = 1
        Me.btnSaveCsv.Text = "Save CSV"
        Me.btnSaveCsv.UseVisualStyleBackColor = True
        '
        'btnLoadCsv
        '
        Me.btnLoadCsv.Location = New System.Drawing.Point(13, 8)
        Me.btnLoadCsv.Name = "btnLoadCsv"
        Me.btnLoadCsv.Size = New System.Drawing.Size(120, 28)
        Me.btnLoadCsv.TabIndex = 0
        Me.btnLoadCsv.Text = "Load CSV"
        Me.btnLoadCsv.UseVisualStyleBackColor = True
        '
        'tabPreflight
        '
        Me.tabPreflight.Controls.Add(Me.txtPreflightReport)
        Me.tabPreflight.Controls.Add(Me.panelPreflightActions)
        Me.tabPreflight.Location = New System.Drawing.Point(4, 22)
        Me.tabPreflight.Name = "tabPreflight"
        Me.tabPreflight.Padding = New System.Windows.Forms.Padding(8)
        Me.tabPreflight.Size = New System.Drawing.Size(892, 594)
        Me.tabPreflight.TabIndex = 4
        Me.tabPreflight.Text = "Preflight QA"
        Me.tabPreflight.UseVisualStyleBackColor = True
        '
        'txtPreflightReport
        '
        Me.txtPreflightReport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPreflightReport.Font = New System.Drawing.Font("Consolas", 9.0!)
        Me.txtPreflightReport.Location = New System.Drawing.Point(8, 51)
        Me.txtPreflightReport.Multiline = True
        Me.txtPreflightReport.Name = "txtPreflightReport"
        Me.txtPreflightReport.ReadOnly = True
        Me.txtPreflightReport.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtPreflightReport.Size = New System.Drawing.Size(876, 535)
        Me.txtPreflightReport.TabIndex = 1
        Me.txtPreflightReport.WordWrap = False
        '
        'panelPreflightActions
        '
        Me.panelPreflightActions.Controls.Add(Me.btnRunPreflight)
        Me.panelPreflightActions.Dock = System.Windows.Forms.DockStyle.Top
        Me.panelPreflightActions.Location = New System.Drawing.Point(8, 8)
        Me.panelPreflightActions.Name = "panelPreflightActions"
        Me.panelPreflightActions.Size = New System.Drawing.Size(876, 43)
        Me.panelPreflightActions.TabIndex = 0
        '
        'btnRunPreflight
        '
        Me.btnRunPreflight.Location = New System.Drawing.Point(13, 8)
        Me.btnRunPreflight.Name = "btnRunPreflight"
        Me.btnRunPreflight.Size = New System.Drawing.Size(140, 28)
        Me.btnRunPreflight.TabIndex = 0
        Me.btnRunPreflight.Text = "Run Preflight QA"
        Me.btnRunPreflight.UseVisualStyleBackColor = True
        '
        'tabItemLookup
        '
        Me.tabItemLookup.Controls.Add(Me.pgSampleData)
        Me.tabItemLookup.Controls.Add(Me.panelItemActions)
        Me.tabItemLookup.Location = New System.Drawing.Point(4, 22)
        Me.tabItemLookup.Name = "tabItemLookup"
        Me.tabItemLookup.Padding = New System.Windows.Forms.Padding(8)
        Me.tabItemLookup.Size = New System.Drawing.Size(892, 594)
        Me.tabItemLookup.TabIndex = 5
        Me.tabItemLookup.Text = "Item Lookup / Sample"
        Me.tabItemLookup.UseVisualStyleBackColor = True
        '
        'pgSampleData
        '
        Me.pgSampleData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pgSampleData.HelpVisible = True
        Me.pgSampleData.Location = New System.Drawing.Point(8, 8)
        Me.pgSampleData.Name = "pgSampleData"
        Me.pgSampleData.Size = New System.Drawing.Size(876, 535)
        Me.pgSampleData.TabIndex = 0
        Me.pgSampleData.ToolbarVisible = True
        '
        'panelItemActions
        '
        Me.panelItemActions.Controls.Add(Me.btnApplySampleData)
        Me.panelItemActions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelItemActions.Location = New System.Drawing.Point(8, 543)
        Me.panelItemActions.Name = "panelItemActions"
        Me.panelItemActions.Size = New System.Drawing.Size(876, 43)
        Me.panelItemActions.TabIndex = 1
        '
        'btnApplySampleData
        '
        Me.btnApplySampleData.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnApplySampleData.Location = New System.Drawing.Point(733, 8)
        Me.btnApplySampleData.Name = "btnApplySampleData"
        Me.btnApplySampleData.Size = New System.Drawing.Size(140, 28)
        Me.btnApplySampleData.TabIndex = 0
        Me.btnApplySampleData.Text = "Apply Sample Data"
        Me.btnApplySampleData.UseVisualStyleBackColor = True
        '
        'tabRecovery
        '
        Me.tabRecovery.Controls.Add(Me.lstRecovery)
        Me.tabRecovery.Controls.Add(Me.panelRecoveryActions)
        Me.tabRecovery.Location = New System.Drawing.Point(4, 22)
        Me.tabRecovery.Name = "tabRecovery"
        Me.tabRecovery.Padding = New System.Windows.Forms.Padding(8)
        Me.tabRecovery.Size = New System.Drawing.Size(892, 594)
        Me.tabRecovery.TabIndex = 6
        Me.tabRecovery.Text = "Recovery"
        Me.tabRecovery.UseVisualStyleBackColor = True
        '
        'lstRecovery
        '
        Me.lstRecovery.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstRecovery.FormattingEnabled = True
        Me.lstRecovery.HorizontalScrollbar = True
        Me.lstRecovery.Location = New System.Drawing.Point(8, 51)
        Me.lstRecovery.Name = "lstRecovery"
        Me.lstRecovery.Size = New System.Drawing.Size(876, 535)
        Me.lstRecovery.TabIndex = 1
        '
        'panelRecoveryActions
        '
        Me.panelRecoveryActions.Controls.Add(Me.btnRestoreSnapshot)
        Me.panelRecoveryActions.Controls.Add(Me.btnRefreshRecovery)
        Me.panelRecoveryActions.Controls.Add(Me.btnSaveSnapshot)
        Me.panelRecoveryActions.Dock = System.Windows.Forms.DockStyle.Top
        Me.panelRecoveryActions.Location = New System.Drawing.Point(8, 8)
        Me.panelRecoveryActions.Name = "panelRecoveryActions"
        Me.panelRecoveryActions.Size = New System.Drawing.Size(876, 43)
        Me.panelRecoveryActions.TabIndex = 0
        '
        'btnRestoreSnapshot
        '
        Me.btnRestoreSnapshot.Location = New System.Drawing.Point(265, 8)
        Me.btnRestoreSnapshot.Name = "btnRestoreSnapshot"
        Me.btnRestoreSnapshot.Size = New System.Drawing.Size(120, 28)
        Me.btnRestoreSnapshot.TabIndex = 2
        Me.btnRestoreSnapshot.Text = "Restore Selected"
        Me.btnRestoreSnapshot.UseVisualStyleBackColor = True
        '
        'btnRefreshRecovery
        '
        Me.btnRefreshRecovery.Location = New System.Drawing.Point(139, 8)
        Me.btnRefreshRecovery.Name = "btnRefreshRecovery"
        Me.btnRefreshRecovery.Size = New System.Drawing.Size(120, 28)
        Me.btnRefreshRecovery.TabIndex = 1
        Me.btnRefreshRecovery.Text = "Refresh"
        Me.btnRefreshRecovery.UseVisualStyleBackColor = True
        '
        'btnSaveSnapshot
        '
        Me.btnSaveSnapshot.Location = New System.Drawing.Point(13, 8)
        Me.btnSaveSnapshot.Name = "btnSaveSnapshot"
        Me.btnSaveSnapshot.Size = New System.Drawing.Size(120, 28)
        Me.btnSaveSnapshot.TabIndex = 0
        Me.btnSaveSnapshot.Text = "Save Snapshot"
        Me.btnSaveSnapshot.UseVisualStyleBackColor = True
        '
        'FrmDesignerTools
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 620)
        Me.Controls.Add(Me.toolsTabs)
        Me.MinimumSize = New System.Drawing.Size(780, 520)
        Me.Name = "FrmDesignerTools"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Designer Tools"
        Me.toolsTabs.ResumeLayout(False)
        Me.tabTemplate.ResumeLayout(False)
        Me.panelTemplateActions.ResumeLayout(False)
        Me.tabBarcode.ResumeLayout(False)
        Me.panelBarcodeActions.ResumeLayout(False)
        Me.tabCalibration.ResumeLayout(False)
        Me.panelCalibrationActions.ResumeLayout(False)
        Me.tabBatch.ResumeLayout(False)
        Me.tabBatch.PerformLayout()
        Me.panelBatchActions.ResumeLayout(False)
        Me.tabPreflight.ResumeLayout(False)
        Me.tabPreflight.PerformLayout()
        Me.panelPreflightActions.ResumeLayout(False)
        Me.tabItemLookup.ResumeLayout(False)
        Me.panelItemActions.ResumeLayout(False)
        Me.tabRecovery.ResumeLayout(False)
        Me.panelRecoveryActions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents toolsTabs As System.Windows.Forms.TabControl
    Friend WithEvents tabTemplate As System.Windows.Forms.TabPage
    Friend WithEvents pgTemplateSettings As System.Windows.Forms.PropertyGrid
    Friend WithEvents panelTemplateActions As System.Windows.Forms.Panel
    Friend WithEvents btnApplyTemplate As System.Windows.Forms.Button
    Friend WithEvents tabBarcode As System.Windows.Forms.TabPage
    Friend WithEvents pgBarcodeSettings As System.Windows.Forms.PropertyGrid
    Friend WithEvents lblBarcodeNote As System.Windows.Forms.Label
    Friend WithEvents panelBarcodeActions As System.Windows.Forms.Panel
    Friend WithEvents btnApplyBarcode As System.Windows.Forms.Button
    Friend WithEvents tabCalibration As System.Windows.Forms.TabPage
    Friend WithEvents pgCalibration As System.Windows.Forms.PropertyGrid
    Friend WithEvents panelCalibrationActions As System.Windows.Forms.Panel
    Friend WithEvents btnSaveCalibration As System.Windows.Forms.Button
    Friend WithEvents tabBatch As System.Windows.Forms.TabPage
    Friend WithEvents txtBatchCsv As System.Windows.Forms.TextBox
    Friend WithEvents panelBatchActions As System.Windows.Forms.Panel
    Friend WithEvents btnSaveCsv As System.Windows.Forms.Button
    Friend WithEvents btnLoadCsv As System.Windows.Forms.Button
    Friend WithEvents tabPreflight As System.Windows.Forms.TabPage
    Friend WithEvents txtPreflightReport As System.Windows.Forms.TextBox
    Friend WithEvents panelPreflightActions As System.Windows.Forms.Panel
    Friend WithEvents btnRunPreflight As System.Windows.Forms.Button
    Friend WithEvents tabItemLookup As System.Windows.Forms.TabPage
    Friend WithEvents pgSampleData As System.Windows.Forms.PropertyGrid
    Friend WithEvents panelItemActions As System.Windows.Forms.Panel
    Friend WithEvents btnApplySampleData As System.Windows.Forms.Button
    Friend WithEvents tabRecovery As System.Windows.Forms.TabPage
    Friend WithEvents lstRecovery As System.Windows.Forms.ListBox
    Friend WithEvents panelRecoveryActions As System.Windows.Forms.Panel
    Friend WithEvents btnRestoreSnapshot As System.Windows.Forms.Button
    Friend WithEvents btnRefreshRecovery As System.Windows.Forms.Button
    Friend WithEvents btnSaveSnapshot As System.Windows.Forms.Button
End Class
End Namespace
