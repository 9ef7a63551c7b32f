' Styles the designer's buttons and panels, sizes its two split containers, and runs the file,
' SQL, dialog and auto-recovery commands of the template designer form. Every command that
' replaces the template (new, open, browser, recovery) asks ConfirmDiscardChanges first, then
' hands the template to BindTemplate, which pushes it into the canvas, property grid and side
' panels. Dirty tracking rests on the shared _template, _dirty and _savedSnapshot fields. Undo
' rests on serialized template text: edits capture a "before" string, and PushUndoSnapshot
' receives it once the change is known. Sample data shown on the canvas is always rebuilt from the
' sample text boxes layered over _currentSampleData.
Option Explicit On

Imports System.Data
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports System.Drawing.Printing
Imports System.IO
Imports System.Linq
Imports System.Windows.Forms
Imports BarcodeGenerator
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Printing
Imports BarcodeTemplate.Core.Samples
Imports BarcodeTemplate.Core.Serialization
Imports BarcodeTemplate.Core.Validation
Imports BarcodeTemplate.Designer.WinForms.Diagnostics
Imports BarcodeTemplate.Designer.WinForms.Services
Imports BarcodeTemplate.Data.SqlServer

Namespace Forms
Partial Public Class FrmTemplateDesigner
    Inherits Form


    ''' <summary>
    ''' Sets a 16-pixel icon to the left of centred text, then applies the shared secondary look;
    ''' StyleSecondaryButton leaves the image, alignment and padding alone, so the two steps do not
    ''' conflict.
    ''' </summary>
    Private Shared Sub ApplyButtonIcon(button As Button, kind As DesignerIconKind)
        If button Is Nothing Then Return
        button.Image = DesignerIconFactory.Create(kind, 16)
        button.ImageAlign = ContentAlignment.MiddleLeft
        button.TextAlign = ContentAlignment.MiddleCenter
        button.TextImageRelation = TextImageRelation.ImageBeforeText
        button.Padding = New Padding(8, 0, 8, 0)
        StyleSecondaryButton(button)
    End Sub

    ''' <summary>
    ''' Gives the toolbox its colours and title, then styles each tool button with its matching icon
    ''' kind.
    ''' </summary>
    Private Sub StyleToolbox()
        toolboxPanel.BackColor = Color.FromArgb(248, 250, 253)
        toolboxPanel.Padding = New Padding(10)
        lblToolboxTitle.Font = New Font("Segoe UI Semibold", 9.0!, FontStyle.Bold, GraphicsUnit.Point)
        lblToolboxTitle.ForeColor = Color.FromArgb(37, 46, 58)
        lblToolboxTitle.Text = "Tools"

        StyleToolboxButton(_btnToolText, DesignerIconKind.Text)
        StyleToolboxButton(_btnToolProductName, DesignerIconKind.Product)
        StyleToolboxButton(_btnToolPrice, DesignerIconKind.Price)
        StyleToolboxButton(_btnToolBarcode, DesignerIconKind.Barcode)
        StyleToolboxButton(_btnToolQr, DesignerIconKind.Qr)
        StyleToolboxButton(_btnToolImage, DesignerIconKind.Image)
        StyleToolboxButton(_btnToolRectangle, DesignerIconKind.Rectangle)
        StyleToolboxButton(_btnToolLine, DesignerIconKind.Line)
        StyleToolboxButton(_btnToolBorder, DesignerIconKind.Border)
    End Sub

    ''' <summary>
    ''' Toolbox buttons use a larger 20-pixel icon and left-aligned text, and a bottom margin of 6
    ''' to space the stacked tool list.
    ''' </summary>
    Private Shared Sub StyleToolboxButton(button As Button, kind As DesignerIconKind)
        If button Is Nothing Then Return
        button.UseVisualStyleBackColor = False
        button.BackColor = Color.White
        button.ForeColor = Color.FromArgb(32, 41, 54)
        button.FlatStyle = FlatStyle.Flat
        button.FlatAppearance.BorderColor = Color.FromArgb(204, 213, 224)
        button.FlatAppearance.MouseOverBackColor = Color.FromArgb(232, 242, 255)
        button.FlatAppearance.MouseDownBackColor = Color.FromArgb(213, 232, 255)
        button.Font = New Font("Segoe UI", 9.0!, FontStyle.Regular, GraphicsUnit.Point)
        button.Image = DesignerIconFactory.Create(kind, 20)
        button.ImageAlign = ContentAlignment.MiddleLeft
        button.TextAlign = ContentAlignment.MiddleLeft
        button.TextImageRelation = TextImageRelation.ImageBeforeText
        button.Padding = New Padding(10, 0, 8, 0)
        button.Margin = New Padding(0, 0, 0, 6)
    End Sub

    ''' <summary>
    ''' Styles the side tabs and quick-edit panel and gives the four quick-panel action buttons the
    ''' secondary look.
    ''' </summary>
    Private Sub StyleQuickPanels()
        tabsSide.Font = New Font("Segoe UI", 9.0!, FontStyle.Regular, GraphicsUnit.Point)
        tabsSide.Padding = New Point(14, 5)
        quickPanel.Padding = New Padding(14, 16, 14, 14)
        quickScrollPanel.BackColor = Color.White
        lblQuickTitle.Font = New Font("Segoe UI Semibold", 9.0!, FontStyle.Bold, GraphicsUnit.Point)
        lblQuickTitle.ForeColor = Color.FromArgb(37, 46, 58)
        StyleSecondaryButton(_btnQuickBindBrowse)
        StyleSecondaryButton(_btnRunValidation)
        StyleSecondaryButton(_btnApplyPreset)
        StyleSecondaryButton(_btnApplySamplePreset)
    End Sub

    ''' <summary>
    ''' A flat white button with a light border and blue hover and pressed colours, used for all
    ''' secondary actions.
    ''' </summary>
    Private Shared Sub StyleSecondaryButton(button As Button)
        If button Is Nothing Then Return
        button.UseVisualStyleBackColor = False
        button.BackColor = Color.White
        button.ForeColor = Color.FromArgb(32, 41, 54)
        button.FlatStyle = FlatStyle.Flat
        button.FlatAppearance.BorderColor = Color.FromArgb(202, 211, 222)
        button.FlatAppearance.MouseOverBackColor = Color.FromArgb(232, 242, 255)
        button.FlatAppearance.MouseDownBackColor = Color.FromArgb(213, 232, 255)
        button.Font = New Font("Segoe UI", 9.0!, FontStyle.Regular, GraphicsUnit.Point)
    End Sub

    ''' <summary>
    ''' Configures both split containers first, then sizes the toolbox split inside the workspace
    ''' and then the main split; when the flag is False, each split keeps its current splitter
    ''' position and has it only clamped into the new limits.
    ''' </summary>
    Private Sub ApplyDesignerSplitLayout(preferSidePanelWidth As Boolean)
        ConfigureDesignerSplitContainers()
        ApplyToolboxSplitLayout(splitWorkspace, preferSidePanelWidth)
        ApplySafeSplitLayout(splitMain, preferSidePanelWidth)
    End Sub


    ''' <summary>
    ''' Minimums scale with width: from 650 pixels up, the toolbox is at least 150 and the workspace
    ''' at least 320, otherwise 80 and 120. If the two minimums do not fit, the toolbox gets at most
    ''' a third and the workspace the rest. For example, available 150 gives 80 + 120 &gt; 150, so
    ''' the toolbox minimum becomes max(40, min(80, 50)) = 50 and the workspace minimum becomes 100.
    ''' </summary>
    Private Shared Sub ApplyToolboxSplitLayout(split As SplitContainer, preferToolboxWidth As Boolean)
        If split Is Nothing OrElse split.IsDisposed Then Return

        Dim available As Integer = split.ClientSize.Width - split.SplitterWidth
        If available <= 0 Then Return

        Dim toolboxMin As Integer = If(available >= 650, 150, 80)
        Dim workspaceMin As Integer = If(available >= 650, 320, 120)

        If toolboxMin + workspaceMin > available Then
            toolboxMin = Math.Max(40, Math.Min(toolboxMin, available \ 3))
            workspaceMin = Math.Max(40, available - toolboxMin)
        End If

        ' The preferred toolbox width is a seventh of the space, bounded below by the minimum and
        ' above by 190: available 1000 gives 142, raised to 150; available 2000 gives 285, capped
        ' at 190.
        Dim desired As Integer = If(preferToolboxWidth, Math.Min(190, Math.Max(toolboxMin, available \ 7)), split.SplitterDistance)
        desired = Math.Max(toolboxMin, Math.Min(desired, available - workspaceMin))

        ' Both minimums are zeroed before the distance is set so the old minimums cannot reject
        ' the new position; the real minimums are applied only after the splitter has moved.
        Try
            split.Panel1MinSize = 0
            split.Panel2MinSize = 0
            split.SplitterDistance = desired
            split.Panel1MinSize = toolboxMin
            split.Panel2MinSize = workspaceMin
        Catch
            ' Rebuilding split containers on Windows can briefly receive extreme widths.
        End Try
    End Sub

    ''' <summary>
    ''' Sizes the main split between the design area on the left and the tool panel on the right.
    ''' Below 80 pixels of width it only clears the minimums and leaves the splitter where it is.
    ''' </summary>
    Private Shared Sub ApplySafeSplitLayout(split As SplitContainer, preferToolPanelWidth As Boolean)
        If split Is Nothing OrElse split.IsDisposed Then Return

        Dim available As Integer = split.ClientSize.Width - split.SplitterWidth
        If available <= 0 Then Return

        If available < 80 Then
            Try
                split.Panel1MinSize = 0
                split.Panel2MinSize = 0
            Catch
            End Try
            Return
        End If

        Dim leftMin As Integer
        Dim rightMin As Integer
        ' Width bands pick the minimums; when they overflow, the right panel gets at most half and
        ' the left the rest. For example, available 100 gives 60 + 60 > 100, so rightMin = max(25,
        ' min(60, 50)) = 50 and leftMin = 50.
        If available >= 900 Then
            leftMin = 480
            rightMin = 330
        ElseIf available >= 650 Then
            leftMin = 360
            rightMin = 260
        ElseIf available >= 420 Then
            leftMin = 220
            rightMin = 160
        Else
            leftMin = 60
            rightMin = 60
        End If
        If leftMin + rightMin > available Then
            rightMin = Math.Max(25, Math.Min(rightMin, available \ 2))
            leftMin = Math.Max(25, available - rightMin)
        End If

        ' The preferred right panel is a third of the width, at least rightMin and at most 390.
        ' Available 1200 gives min(390, 400) = 390, so the splitter goes to 810. Available 500
        ' gives 166, so the splitter goes to 334, inside [220, 340].
        Dim desiredRight As Integer = Math.Min(390, Math.Max(rightMin, available \ 3))
        Dim desired As Integer = If(preferToolPanelWidth, available - desiredRight, split.SplitterDistance)
        desired = Math.Max(leftMin, Math.Min(desired, available - rightMin))

        ' Same order as the toolbox split: zero the minimums, move the splitter, then apply the
        ' minimums; any exception from SplitContainer is ignored, leaving the layout as it was.
        Try
            split.Panel1MinSize = 0
            split.Panel2MinSize = 0
            split.SplitterDistance = desired
            split.Panel1MinSize = leftMin
            split.Panel2MinSize = rightMin
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The early return keeps a repeated call from starting a second timer and adding a second Tick
    ''' handler. The interval is 120000 ms, so an automatic snapshot is attempted every two minutes.
    ''' </summary>
    Private Sub InitializeAutoRecovery()
        If _autoSaveTimer IsNot Nothing Then Return

        _autoSaveTimer = New Timer()
        _autoSaveTimer.Interval = 120000
        AddHandler _autoSaveTimer.Tick, AddressOf AutoSaveTimer_Tick
        _autoSaveTimer.Start()

        Try
            ' Checking for existing snapshots only changes the recovery button's tooltip; a
            ' failure here is logged and never stops the designer from starting.
            If _btnRecovery IsNot Nothing AndAlso DesignerAutoRecovery.HasRecoverableSnapshots() Then
                _btnRecovery.ToolTipText = "Open auto-recovery and backup snapshots - recoverable snapshots found"
            End If
        Catch ex As Exception
            DesignerLogger.LogException(ex, "Initialize auto recovery")
        End Try
    End Sub

    Private Sub AutoSaveTimer_Tick(sender As Object, e As EventArgs)
        SaveAutoRecoverySnapshot(False)
    End Sub

    ''' <summary>
    ''' With force False, nothing is written when the template is clean, cannot be serialized, or
    ''' serializes to exactly the text last auto-saved. The force flag bypasses the dirty and
    ''' unchanged checks, but not the null-template and empty-text checks.
    ''' </summary>
    Private Sub SaveAutoRecoverySnapshot(force As Boolean)
        If _template Is Nothing Then Return

        If Not force AndAlso Not _dirty Then Return

        Dim snapshot As String = SafeSerializeTemplate()
        If String.IsNullOrEmpty(snapshot) Then Return

        If Not force AndAlso String.Equals(snapshot, _lastAutoRecoverySnapshot, StringComparison.Ordinal) Then Return

        Try
            DesignerAutoRecovery.SaveAutoSnapshot(_template, _serializer, _currentFileName)
            ' The last snapshot is recorded only after a successful save, so a save that throws is
            ' retried on the next tick instead of being treated as done.
            _lastAutoRecoverySnapshot = snapshot
        Catch ex As Exception
            DesignerLogger.LogException(ex, "Save auto-recovery snapshot")
        End Try
    End Sub

    ''' <summary>
    ''' snapshotKind labels why the snapshot was taken; the save commands pass "saved" and
    ''' "saved-sql". Errors are logged, never shown, so a save does not fail because its recovery
    ''' copy could not be written.
    ''' </summary>
    Private Sub SaveManualRecoverySnapshot(snapshotKind As String)
        If _template Is Nothing Then Return
        Try
            DesignerAutoRecovery.SaveManualSnapshot(_template, _serializer, _currentFileName, snapshotKind)
        Catch ex As Exception
            DesignerLogger.LogException(ex, "Save manual recovery snapshot")
        End Try
    End Sub

    ''' <summary>
    ''' With markAsDirty False the bound template becomes the clean baseline: its serialized text is
    ''' stored as _savedSnapshot and undo history is cleared, so undo cannot step back into the
    ''' template that was shown before.
    ''' </summary>
    Private Sub BindTemplate(markAsDirty As Boolean)
        EnsureTemplateIntegrity()
        _canvas.Template = _template
        _canvas.SampleData = BuildSampleData()
        SetPropertyGridForCurrentSelection()
        UpdateZoomCombo()
        UpdateLayerList()
        UpdateQuickControls()
        RefreshValidationList(False)
        If markAsDirty Then
            MarkDirty()
        Else
            _savedSnapshot = SafeSerializeTemplate()
            _dirty = False
            ResetHistory()
            UpdateTitle()
        End If

        UpdateStatus()
        UpdateUiState()
    End Sub

    ''' <summary>
    ''' Fills in a missing template, page or element list, so later code can read them without null
    ''' checks, then gives every element a unique name.
    ''' </summary>
    Private Sub EnsureTemplateIntegrity()
        If _template Is Nothing Then _template = New LabelTemplate()
        If _template.Page Is Nothing Then _template.Page = New LabelPage()
        If _template.Elements Is Nothing Then _template.Elements = New List(Of LabelElement)()
        EnsureUniqueElementNames()
    End Sub

    ''' <summary>
    ''' Each text field takes its value from the sample text box when that box has text, then from
    ''' _currentSampleData, then from a built-in default. A stored price of 0 becomes 1.5 before the
    ''' price box is read.
    ''' </summary>
    Private Function BuildSampleData() As LabelData
        Dim source = If(_currentSampleData, New LabelData())
        Dim price As Decimal = source.Price
        If price = 0D Then
            price = 1.5D
        End If

        ' Text is parsed in the current culture first, then the invariant culture. Currency
        ' symbols are accepted, group separators are not, so "1.500" is 1.5 in every culture. If
        ' both parses fail, TryParse leaves price at 0.
        If _txtSamplePrice IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(_txtSamplePrice.Text) Then
            If Not Decimal.TryParse(_txtSamplePrice.Text, NumberStyles.Any And Not NumberStyles.AllowThousands, CultureInfo.CurrentCulture, price) Then
                Decimal.TryParse(_txtSamplePrice.Text, NumberStyles.Any And Not NumberStyles.AllowThousands, CultureInfo.InvariantCulture, price)
            End If
        End If

        Dim data As New LabelData() With {
            .Barcode = If(String.IsNullOrWhiteSpace(_txtSampleBarcode.Text), If(String.IsNullOrWhiteSpace(source.Barcode), "123456789012", source.Barcode), _txtSampleBarcode.Text),
            .ItemCode = If(source.ItemCode, ""),
            .ProductName = If(String.IsNullOrWhiteSpace(_txtSampleProduct.Text), If(String.IsNullOrWhiteSpace(source.ProductName), "Sample Product", source.ProductName), _txtSampleProduct.Text),
            .ProductNameAr = If(source.ProductNameAr, ""),
            .CompanyName = If(source.CompanyName, ""),
            .Price = price,
            .Currency = If(String.IsNullOrWhiteSpace(_txtSampleCurrency.Text), If(String.IsNullOrWhiteSpace(source.Currency), "BD", source.Currency), _txtSampleCurrency.Text),
            .Quantity = If(source.Quantity <= 0D, 1D, source.Quantity),
            .Weight = source.Weight,
            .BatchNo = If(source.BatchNo, ""),
            .ProDate = source.ProDate,
            .ExpDate = source.ExpDate
        }
        ' Extra values are copied one by one through the indexer, so the new object gets the
        ' source's entries without sharing the source's collection.
        If source.Extra IsNot Nothing Then
            For Each pair In source.Extra
                data.Extra(pair.Key) = pair.Value
            Next
        End If
        Return data
    End Function

    ''' <summary>
    ''' Returns while _updatingSampleControls is set, so filling several sample boxes in code does
    ''' not rebuild the sample data once per box.
    ''' </summary>
    Private Sub ApplySampleDataFromControls()
        If _updatingSampleControls OrElse _canvas Is Nothing Then Return
        _canvas.SampleData = BuildSampleData()
        UpdateStatus()
    End Sub

    ''' <summary>
    ''' A new selection changes what the property grid edits and clears any pending edit snapshot
    ''' through SetPropertyGridForCurrentSelection; it marks nothing dirty.
    ''' </summary>
    Private Sub CanvasSelectedElementChanged(sender As Object, e As EventArgs) Handles _canvas.SelectedElementChanged
        SetPropertyGridForCurrentSelection()
        UpdateQuickControls()
        UpdateLayerListSelection()
        UpdateStatus()
        UpdateUiState()
    End Sub

    ''' <summary>
    ''' A move or resize made on the canvas is an edit, so the grid is refreshed and the template is
    ''' marked dirty.
    ''' </summary>
    Private Sub CanvasElementChanged(sender As Object, e As EventArgs) Handles _canvas.ElementChanged
        _propertyGrid.Refresh()
        UpdateQuickControls()
        MarkDirty()
        UpdateLayerList()
        UpdateStatus()
        UpdateUiState()
    End Sub

    ''' <summary>
    ''' No selection edits the template itself, one element edits that element, and several elements
    ''' are edited together through SelectedObjects. The other property is cleared first so the grid
    ''' shows only one of the two.
    ''' </summary>
    Private Sub SetPropertyGridForCurrentSelection()
        Dim selected = _canvas.SelectedElements
        If selected.Count = 0 Then
            _propertyGrid.SelectedObjects = Nothing
            _propertyGrid.SelectedObject = _template
        ElseIf selected.Count = 1 Then
            _propertyGrid.SelectedObjects = Nothing
            _propertyGrid.SelectedObject = selected(0)
        Else
            _propertyGrid.SelectedObject = Nothing
            _propertyGrid.SelectedObjects = selected.Select(Function(element) CObj(element)).ToArray()
        End If
        ' Clearing the pending snapshot makes the next property edit capture fresh "before" text
        ' for the new selection.
        _pendingPropertyEditSnapshot = ""
    End Sub

    ''' <summary>
    ''' Captures the template text before a property edit, only once per edit and never while
    ''' history is being restored, so replaying undo does not create a new undo step.
    ''' </summary>
    Private Sub PreparePropertyGridEdit()
        If _restoringHistory Then Return
        If Not String.IsNullOrEmpty(_pendingPropertyEditSnapshot) Then Return
        _pendingPropertyEditSnapshot = SafeSerializeTemplate()
    End Sub

    ''' <summary>
    ''' Uses the snapshot captured before the edit as the undo step when there is one, and falls
    ''' back to BeginDesignerChange otherwise. Names are made unique and elements clamped to the
    ''' page before the canvas lays itself out again.
    ''' </summary>
    Private Sub PropertyGridValueChanged(sender As Object, e As PropertyValueChangedEventArgs) Handles _propertyGrid.PropertyValueChanged
        If Not String.IsNullOrEmpty(_pendingPropertyEditSnapshot) Then
            PushUndoSnapshot(_pendingPropertyEditSnapshot)
        Else
            BeginDesignerChange()
        End If
        _pendingPropertyEditSnapshot = ""
        EnsureUniqueElementNames()
        ClampAllElementsToPage()
        _canvas.RefreshTemplateLayout()
        _propertyGrid.Refresh()
        UpdateQuickControls()
        MarkDirty()
        UpdateLayerList()
        UpdateStatus()
        UpdateUiState()
    End Sub

    ''' <summary>
    ''' The new template is the retail 50x30 sample, and the file name is cleared so the first save
    ''' asks where to write.
    ''' </summary>
    Private Sub NewTemplate()
        If Not ConfirmDiscardChanges() Then Return
        _template = SampleTemplateFactory.CreateRetail50x30()
        _currentFileName = ""
        BindTemplate(False)
    End Sub

    Private Sub OpenTemplateXml()
        If Not ConfirmDiscardChanges() Then Return
        Using dialog As New OpenFileDialog()
            dialog.Filter = "Template XML (*.xml)|*.xml|All files (*.*)|*.*"
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            Try
                ' If reading or deserializing throws, _template and _currentFileName keep their
                ' old values and only the error message is shown.
                _template = _serializer.Deserialize(File.ReadAllText(dialog.FileName))
                _currentFileName = dialog.FileName
                BindTemplate(False)
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Returns True only when the template was written. Plain save goes to SQL when SQL saving is
    ''' enabled, while forcePrompt (Save As) always writes a file and asks for a path.
    ''' </summary>
    Private Function SaveTemplateXml(forcePrompt As Boolean) As Boolean
        Try
            If _sqlSaveEnabled AndAlso Not forcePrompt Then
                Return SaveTemplateToSql()
            End If

            Dim fileName = _currentFileName
            ' A dialog is shown for Save As or when the template has never been saved to a file;
            ' cancelling returns False before anything is written.
            If forcePrompt OrElse String.IsNullOrWhiteSpace(fileName) Then
                Using dialog As New SaveFileDialog()
                    dialog.Filter = "Template XML (*.xml)|*.xml|All files (*.*)|*.*"
                    dialog.FileName = SuggestedFileName()
                    If dialog.ShowDialog(Me) <> DialogResult.OK Then Return False
                    fileName = dialog.FileName
                End Using
            End If

            EnsureTemplateIntegrity()
            ' Any existing file at the target path is backed up before it is overwritten.
            DesignerAutoRecovery.BackupExistingTemplateFile(fileName)
            File.WriteAllText(fileName, _serializer.Serialize(_template))
            _currentFileName = fileName
            SaveManualRecoverySnapshot("saved")
            ' The baseline is taken after the write, so the title and dirty state match what is
            ' now on disk.
            _savedSnapshot = SafeSerializeTemplate()
            _dirty = False
            UpdateTitle()
            UpdateStatus()
            UpdateUiState()
            Return True
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Needs a connection string and a template code. If the code is empty, the user is asked for
    ''' one, and an empty answer cancels the save with False. An empty English name takes the code.
    ''' The current file name is left as it was.
    ''' </summary>
    Private Function SaveTemplateToSql() As Boolean
        Try
            If String.IsNullOrWhiteSpace(_sqlConnectionString) Then
                Throw New InvalidOperationException("SQL connection string is required.")
            End If

            EnsureTemplateIntegrity()
            If String.IsNullOrWhiteSpace(_template.TemplateCode) Then
                Dim code = InputBox("Enter template code for SQL save:", Text, "RETAIL_50X30")
                If String.IsNullOrWhiteSpace(code) Then Return False
                _template.TemplateCode = code.Trim()
            End If
            If String.IsNullOrWhiteSpace(_template.TemplateNameEn) Then
                _template.TemplateNameEn = _template.TemplateCode
            End If

            ' Saves under the configured company code and printer mode, then records a recovery
            ' snapshot and marks the template clean just as a file save does.
            Dim repository As New TemplateRepository(New ConnectionFactory(_sqlConnectionString), Nothing)
            repository.Save(_sqlCompanyCode, _template, _sqlPrinterMode)
            SaveManualRecoverySnapshot("saved-sql")
            _savedSnapshot = SafeSerializeTemplate()
            _dirty = False
            UpdateTitle()
            UpdateStatus()
            UpdateUiState()
            Return True
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A template with code "RETAIL_50X30" suggests "RETAIL_50X30.xml"; without a code the
    ''' suggestion is "template.xml".
    ''' </summary>
    Private Function SuggestedFileName() As String
        If _template IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(_template.TemplateCode) Then
            Return _template.TemplateCode & ".xml"
        End If
        Return "template.xml"
    End Function

    ''' <summary>
    ''' Discarding is confirmed only after the user has picked a template in the list. If the list
    ''' itself saved the current template, the designer is marked clean without binding again.
    ''' </summary>
    Private Sub ShowTemplateBrowser()
        Using dialog As New FrmTemplateList(_template)
            If dialog.ShowDialog(Me) = DialogResult.OK AndAlso dialog.SelectedTemplate IsNot Nothing Then
                If Not ConfirmDiscardChanges() Then Return
                _template = dialog.SelectedTemplate
                _currentFileName = ""
                BindTemplate(False)
            ElseIf dialog.CurrentTemplateSaved Then
                _savedSnapshot = SafeSerializeTemplate()
                _dirty = False
                UpdateTitle()
                UpdateStatus()
                UpdateUiState()
            End If
        End Using
    End Sub

    Private Sub ShowItemLookup()
        Using dialog As New FrmItemLookup(_template, BuildSampleData())
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            ApplyLookupDataToSample(dialog.SelectedData)
        End Using
    End Sub

    ''' <summary>
    ''' A null lookup result changes nothing. The product box gets ProductNameAr when ProductName is
    ''' blank, and the currency box gets "BD" when no currency is given.
    ''' </summary>
    Private Sub ApplyLookupDataToSample(data As LabelData)
        If data Is Nothing Then Return
        _currentSampleData = data
        _updatingSampleControls = True
        Try
            _txtSampleBarcode.Text = If(data.Barcode, "")
            _txtSampleProduct.Text = If(String.IsNullOrWhiteSpace(data.ProductName), If(data.ProductNameAr, ""), data.ProductName)
            ' The price is written with three decimals in the current culture.
            _txtSamplePrice.Text = data.Price.ToString("0.000", CultureInfo.CurrentCulture)
            _txtSampleCurrency.Text = If(String.IsNullOrWhiteSpace(data.Currency), "BD", data.Currency)
        Finally
            _updatingSampleControls = False
        End Try
        ' BuildSampleData reads the boxes back, so a price written as "1.500" under an en-US
        ' culture parses back to 1.5.
        If _canvas IsNot Nothing Then _canvas.SampleData = BuildSampleData()
        If tabsSide IsNot Nothing AndAlso tabSampleData IsNot Nothing Then tabsSide.SelectedTab = tabSampleData
        RefreshValidationList(False)
        UpdateStatus()
    End Sub

    ''' <summary>
    ''' The dialog edits _template directly, so a change is detected by comparing its serialized
    ''' text before and after. The "before" text becomes the undo step; a cancelled dialog or an
    ''' unchanged template records nothing.
    ''' </summary>
    Private Sub ShowTemplateSettings()
        If _template Is Nothing Then Return
        Dim before = SafeSerializeTemplate()
        Using dialog As New FrmTemplateSettings(_template)
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
        End Using
        Dim after = SafeSerializeTemplate()
        If after <> before Then
            PushUndoSnapshot(before)
            AfterTemplateMutated(True)
            UpdateTitle()
        End If
    End Sub

    ''' <summary>
    ''' Acts only on a single selection. A single non-barcode element sends the user to the Advanced
    ''' tab and its property grid; a barcode element opens its own settings dialog, with the same
    ''' before/after undo handling as the template settings.
    ''' </summary>
    Private Sub ShowBarcodeSettingsForSelectedElement()
        If _canvas Is Nothing OrElse _canvas.SelectedElements.Count <> 1 Then Return
        Dim barcodeElement = TryCast(_canvas.SelectedElements(0), BarcodeElement)
        If barcodeElement Is Nothing Then
            If tabsSide IsNot Nothing AndAlso tabAdvanced IsNot Nothing Then tabsSide.SelectedTab = tabAdvanced
            If _propertyGrid IsNot Nothing Then _propertyGrid.Focus()
            Return
        End If

        Dim before = SafeSerializeTemplate()
        Using dialog As New FrmBarcodeSettings(barcodeElement)
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
        End Using
        Dim after = SafeSerializeTemplate()
        If after <> before Then
            PushUndoSnapshot(before)
            AfterTemplateMutated(True)
        End If
    End Sub

    Private Sub ShowPrinterCalibration()
        Using dialog As New FrmPrinterCalibration(_template)
            dialog.ShowDialog(Me)
        End Using
    End Sub

    Private Sub ShowPrinterDiagnostics()
        Using dialog As New FrmPrinterDiagnostics(_template)
            dialog.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' BindTemplate(False) makes the recovered template the clean baseline, so _savedSnapshot is
    ''' then cleared and the template is marked dirty. A recovered template therefore counts as
    ''' unsaved until the user saves it.
    ''' </summary>
    Private Sub ShowRecoveryManager()
        Using dialog As New FrmRecoveryManager()
            If dialog.ShowDialog(Me) <> DialogResult.OK OrElse dialog.SelectedTemplate Is Nothing Then Return
            If Not ConfirmDiscardChanges() Then Return
            _template = dialog.SelectedTemplate
            _currentFileName = ""
            BindTemplate(False)
            _savedSnapshot = ""
            MarkDirty()
            UpdateUiState()
            MessageBox.Show(Me, "Recovered template loaded. Review it, then save it to XML or SQL.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Using
    End Sub

    ''' <summary>
    ''' A 30 x 5 mm text box at (2, 2) mm that shows the {ProductName} field in 8 pt Tahoma.
    ''' </summary>
    Private Sub AddTextElement()
        AddElement(New TextElement() With {
            .Name = "Text",
            .TextExpression = "{ProductName}",
            .Xmm = 2D,
            .Ymm = 2D,
            .WidthMm = 30D,
            .HeightMm = 5D,
            .FontName = "Tahoma",
            .FontSizePt = 8.0F,
            .TextAlign = ContentAlignment.MiddleLeft
        }, False)
    End Sub

    ''' <summary>
    ''' A 46 x 7 mm bold, centred, right-to-left product name whose 10 pt font shrinks to fit,
    ''' between 5 and 16 pt.
    ''' </summary>
    Private Sub AddProductNameElement()
        AddElement(New TextElement() With {
            .Name = "Product Name",
            .TextExpression = "{ProductName}",
            .Xmm = 2D,
            .Ymm = 2D,
            .WidthMm = 46D,
            .HeightMm = 7D,
            .FontName = "Tahoma",
            .FontSizePt = 10.0F,
            .AutoFitMode = TextAutoFitMode.ShrinkToFit,
            .MinFontSizePt = 5.0F,
            .MaxFontSizePt = 16.0F,
            .Bold = True,
            .TextAlign = ContentAlignment.MiddleCenter,
            .RightToLeft = True
        }, False)
    End Sub

End Class
End Namespace
