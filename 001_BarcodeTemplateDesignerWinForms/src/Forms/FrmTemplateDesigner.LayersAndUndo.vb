' Provides the template designer form's layer list, undo/redo history, zoom combo, distribute and
' validate commands, and the title bar. Each edit first calls BeginDesignerChange, which pushes a
' serialized copy of the whole template onto the undo stack; it then changes the elements and
' calls AfterTemplateMutated, which refreshes the canvas, property grid, validation list, layer
' list and status. The layer list is rebuilt from the template with each row tagged with its
' element and a rebuild version. Row selection and checkbox changes are posted back through
' BeginInvoke and then applied to the canvas or template. The _updatingLayerList and
' _restoringHistory flags stop programmatic changes from feeding back into the handlers.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Serialization
Imports BarcodeTemplate.Designer.WinForms.Controls

Namespace Forms
Partial Public Class FrmTemplateDesigner
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Spaces three or more unlocked elements so every gap is equal. The first element's start and
    ''' the far edge of the element that starts last stay fixed. Example with widths 10, 10, 10 at X
    ''' 0, 15, 50: rightEdge 60, totalWidth 30, gap (60-0-30)/2 = 15, giving X 0, 25, 50.
    ''' </summary>
    Private Sub DistributeSelectedElements(ByVal horizontal As Boolean)
        Dim selection As List(Of LabelElement) = GetUnlockedSelection()
        ' With two elements both are fixed ends, so nothing moves. With one, the Count - 1 divisor
        ' would be zero.
        If selection.Count < 3 Then Return

        ' The snapshot is taken before any coordinate changes, so one undo restores every moved
        ' element.
        BeginDesignerChange()

        If horizontal Then
            selection = selection.OrderBy(Function(element) element.Xmm).ToList()
            Dim left As Decimal = selection.First().Xmm
            Dim rightEdge As Decimal = selection.Last().Xmm + selection.Last().WidthMm
            Dim totalWidth As Decimal = selection.Sum(Function(element) element.WidthMm)
            ' The gap is negative when the widths add up to more than the span, and the elements
            ' then overlap by equal amounts.
            Dim gap As Decimal = (rightEdge - left - totalWidth) / CDec(selection.Count - 1)
            Dim cursor As Decimal = left

            For Each element As LabelElement In selection
                element.Xmm = cursor
                ' The cursor advances from the computed position and width, so rounding or
                ' clamping one element does not shift the ones after it.
                cursor += element.WidthMm + gap
                RoundElementBounds(element)
                ClampElementToPage(element)
            Next
        Else
            ' Vertical counterpart of the horizontal branch, using Ymm and HeightMm.
            selection = selection.OrderBy(Function(element) element.Ymm).ToList()
            Dim top As Decimal = selection.First().Ymm
            Dim bottomEdge As Decimal = selection.Last().Ymm + selection.Last().HeightMm
            Dim totalHeight As Decimal = selection.Sum(Function(element) element.HeightMm)
            Dim gap As Decimal = (bottomEdge - top - totalHeight) / CDec(selection.Count - 1)
            Dim cursor As Decimal = top

            For Each element As LabelElement In selection
                element.Ymm = cursor
                cursor += element.HeightMm + gap
                RoundElementBounds(element)
                ClampElementToPage(element)
            Next
        End If

        ' Uses the full refresh because the layer list shows positions, and those have changed.
        AfterTemplateMutated()
    End Sub

    ''' <summary>
    ''' Drops null and locked entries, so distribute never moves a locked element and counts only
    ''' the movable ones.
    ''' </summary>
    Private Function GetUnlockedSelection() As List(Of LabelElement)
        Return _canvas.SelectedElements.Where(Function(element) element IsNot Nothing AndAlso Not element.Locked).ToList()
    End Function

    ''' <summary>
    ''' Collects errors and warnings, updates the validation panel, and then shows a summary message
    ''' box.
    ''' </summary>
    Private Sub ValidateTemplate()
        If _template Is Nothing Then Return

        Dim errors As New List(Of String)()
        Dim warnings As New List(Of String)()
        BuildValidationMessages(errors, warnings)
        RefreshValidationList(False)

        Dim sb As New StringBuilder()
        If errors.Count = 0 AndAlso warnings.Count = 0 Then
            sb.AppendLine("Template is valid.")
        Else
            If errors.Count > 0 Then
                sb.AppendLine("Errors:")
                For Each message In errors
                    sb.AppendLine("- " & message)
                Next
                sb.AppendLine()
            End If
            If warnings.Count > 0 Then
                sb.AppendLine("Warnings:")
                For Each message In warnings
                    sb.AppendLine("- " & message)
                Next
            End If
        End If

        ' Picks the icon for the worst severity present: any error gives Error, otherwise any
        ' warning gives Warning, otherwise Information.
        Dim icon As MessageBoxIcon = If(errors.Count > 0, MessageBoxIcon.Error, If(warnings.Count > 0, MessageBoxIcon.Warning, MessageBoxIcon.Information))
        MessageBox.Show(Me, sb.ToString(), "Template validation", MessageBoxButtons.OK, icon)
    End Sub

    ''' <summary>
    ''' Falls back to the runtime type name when the element has a blank name, so layer rows never
    ''' show an empty caption.
    ''' </summary>
    Private Shared Function ElementCaption(ByVal element As LabelElement) As String
        If element Is Nothing Then Return "Element"
        If String.IsNullOrWhiteSpace(element.Name) Then Return element.[GetType]().Name
        Return element.Name
    End Function

    Private Shared Function ElementTypeName(ByVal element As LabelElement) As String
        If TypeOf element Is TextElement Then Return "Text"
        If TypeOf element Is BarcodeElement Then Return "Barcode"
        If TypeOf element Is ImageElement Then Return "Image"
        If TypeOf element Is RectangleElement Then Return "Rectangle"
        If TypeOf element Is LineElement Then Return "Line"
        ' Any type not matched above is labelled generically.
        Return "Element"
    End Function

    ''' <summary>
    ''' Parses entries such as "150%" into a canvas zoom of 1.5. Entries that do not parse, or that
    ''' give zero or less, are ignored.
    ''' </summary>
    Private Sub ApplyZoomComboValue()
        ' Skips the change that UpdateZoomCombo itself causes by setting SelectedItem, so the
        ' canvas is not re-zoomed to a rounded value.
        If _updatingZoomCombo Then Return
        If _zoomCombo.SelectedItem Is Nothing Then Return

        Dim raw As String = Convert.ToString(_zoomCombo.SelectedItem).Replace("%", "")
        Dim value As Single
        If Single.TryParse(raw, value) AndAlso value > 0 Then
            _canvas.Zoom = value / 100.0F
            UpdateStatus()
        End If
    End Sub

    ''' <summary>
    ''' Shows the canvas zoom as a whole percent, e.g. zoom 1.25 gives "125%". A value not already
    ''' in the list is added, so zoom levels set elsewhere can still be selected.
    ''' </summary>
    Private Sub UpdateZoomCombo()
        _updatingZoomCombo = True
        Try
            Dim text As String = CInt(_canvas.Zoom * 100).ToString(CultureInfo.InvariantCulture) & "%"
            If Not _zoomCombo.Items.Contains(text) Then
                _zoomCombo.Items.Add(text)
            End If
            _zoomCombo.SelectedItem = text
        Finally
            _updatingZoomCombo = False
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds every row from _template.Elements and then restores the canvas selection on the new
    ''' rows.
    ''' </summary>
    Private Sub UpdateLayerList()
        If _template Is Nothing OrElse _template.Elements Is Nothing Then Return
        If _layerList Is Nothing OrElse _layerList.IsDisposed OrElse _canvas Is Nothing OrElse _canvas.IsDisposed Then Return

        Dim listViewOpen As Boolean = False
        Dim selectedItems As New List(Of ListViewItem)()
        ' Each rebuild gets a new version number. IsCurrentLayerListItem uses it to ignore events
        ' from rows created by an earlier rebuild.
        _layerListVersion += 1
        Dim layerListVersion As Integer = _layerListVersion

        ' Setting Checked and Selected below raises ItemChecked and SelectedIndexChanged. This
        ' flag makes those handlers return without acting.
        _updatingLayerList = True
        Try
            _layerList.BeginUpdate()
            ' Set only after BeginUpdate succeeds, so the Finally block calls EndUpdate only when
            ' it is paired.
            listViewOpen = True

            Try
                _layerList.SelectedItems.Clear()
            Catch ex As Exception
            End Try

            _layerList.Items.Clear()

            ' Rows run from the last element to the first and are numbered index + 1. With three
            ' elements the rows read "3", "2", "1".
            For index As Integer = _template.Elements.Count - 1 To 0 Step -1
                Dim element As LabelElement = _template.Elements(index)
                If element Is Nothing Then Continue For

                ' The row name holds the element Id, or an empty string when there is none. The
                ' tag pairs the element with this rebuild's version.
                Dim item As New ListViewItem((index + 1).ToString(CultureInfo.InvariantCulture)) With {
                    .Name = If(element.Id, ""),
                    .Tag = New LayerListRowTag(element, layerListVersion),
                    .Checked = element.Visible
                }

                item.SubItems.Add(ElementCaption(element))
                item.SubItems.Add(ElementTypeName(element))
                item.SubItems.Add(FormatMm(element.Xmm))
                item.SubItems.Add(FormatMm(element.Ymm))
                item.SubItems.Add(FormatMm(element.WidthMm))
                item.SubItems.Add(FormatMm(element.HeightMm))
                item.SubItems.Add(If(element.Locked, "Yes", ""))

                _layerList.Items.Add(item)
                If _canvas.IsElementSelected(element) Then
                    selectedItems.Add(item)
                End If
            Next

            ' Selection is applied only after all rows exist, and focus goes to the first selected
            ' row.
            For Each item As ListViewItem In selectedItems
                item.Selected = True
            Next

            If selectedItems.Count > 0 Then
                selectedItems(0).Focused = True
            End If
        Catch ex As ObjectDisposedException
        Catch ex As InvalidOperationException
        Catch ex As ArgumentOutOfRangeException
        Finally
            ' The list may have been disposed during the rebuild, so EndUpdate is attempted only
            ' on a live control. Its own failure is ignored.
            If listViewOpen AndAlso _layerList IsNot Nothing AndAlso Not _layerList.IsDisposed Then
                Try
                    _layerList.EndUpdate()
                Catch ex As Exception
                End Try
            End If
            _updatingLayerList = False
        End Try
    End Sub

    ''' <summary>
    ''' Accepts rows tagged with a LayerListRowTag or directly with a LabelElement. Any other tag
    ''' gives Nothing.
    ''' </summary>
    Private Function GetLayerListItemElement(ByVal item As ListViewItem) As LabelElement
        If item Is Nothing Then Return Nothing

        Dim tag As LayerListRowTag = TryCast(item.Tag, LayerListRowTag)
        If tag IsNot Nothing Then Return tag.Element

        Return TryCast(item.Tag, LabelElement)
    End Function

    ''' <summary>
    ''' True only for a row that still belongs to _layerList and came from the latest rebuild.
    ''' </summary>
    Private Function IsCurrentLayerListItem(ByVal item As ListViewItem) As Boolean
        If item Is Nothing Then Return False
        If item.ListView Is Nothing OrElse Not Object.ReferenceEquals(item.ListView, _layerList) Then Return False
        If item.Index < 0 OrElse Not _layerList.Items.Contains(item) Then Return False

        Dim tag As LayerListRowTag = TryCast(item.Tag, LayerListRowTag)
        Return tag IsNot Nothing AndAlso tag.Version = _layerListVersion
    End Function

    ''' <summary>
    ''' Copies the canvas selection onto the existing rows without rebuilding them. It is used when
    ''' only flags such as visibility changed.
    ''' </summary>
    Private Sub UpdateLayerListSelection()
        If _updatingLayerList OrElse _restoringHistory Then Return
        If _layerList Is Nothing OrElse _layerList.IsDisposed OrElse _canvas Is Nothing OrElse _canvas.IsDisposed Then Return

        _updatingLayerList = True
        Try
            For Each itemObj As Object In _layerList.Items
                Dim item As ListViewItem = TryCast(itemObj, ListViewItem)
                If item Is Nothing Then Continue For

                Dim element As LabelElement = GetLayerListItemElement(item)
                item.Selected = element IsNot Nothing AndAlso _canvas.IsElementSelected(element)
            Next
        Catch ex As ObjectDisposedException
        Catch ex As InvalidOperationException
        Catch ex As ArgumentOutOfRangeException
        Finally
            _updatingLayerList = False
        End Try
    End Sub

    ''' <summary>
    ''' Defers the work to ScheduleLayerSelectionSync instead of syncing inside the ListView event.
    ''' </summary>
    Private Sub LayerListSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _layerList.SelectedIndexChanged
        If _updatingLayerList OrElse _restoringHistory Then Return
        If _layerList Is Nothing OrElse _layerList.IsDisposed Then Return
        If _canvas Is Nothing OrElse _canvas.IsDisposed Then Return
        If _template Is Nothing OrElse _template.Elements Is Nothing Then Return

        ScheduleLayerSelectionSync()
    End Sub

    ''' <summary>
    ''' Combines the burst of SelectedIndexChanged events from one click into a single posted sync.
    ''' _pendingLayerSelectionSync blocks a second post until the first has run.
    ''' </summary>
    Private Sub ScheduleLayerSelectionSync()
        If _pendingLayerSelectionSync Then Return
        _pendingLayerSelectionSync = True
        ' With no window handle there is no message loop to post to, so the sync runs at once.
        If IsDisposed OrElse Not IsHandleCreated Then
            _pendingLayerSelectionSync = False
            SyncCanvasSelectionFromLayerList()
            Return
        End If

        Try
            BeginInvoke(DirectCast(AddressOf SyncCanvasSelectionFromLayerList, MethodInvoker))
        Catch ex As InvalidOperationException
            ' If posting fails, the flag is cleared so later selection changes can still schedule
            ' a sync.
            _pendingLayerSelectionSync = False
        End Try
    End Sub

    Private Sub SyncCanvasSelectionFromLayerList()
        ' Cleared first, so a selection change during this sync can schedule another one.
        _pendingLayerSelectionSync = False
        If _updatingLayerList OrElse _restoringHistory Then Return
        If _layerList Is Nothing OrElse _layerList.IsDisposed Then Return
        If _canvas Is Nothing OrElse _canvas.IsDisposed Then Return
        If _template Is Nothing OrElse _template.Elements Is Nothing Then Return

        Dim selected As New List(Of LabelElement)()
        Try
            For Each itemObj As Object In _layerList.Items
                Dim item As ListViewItem = TryCast(itemObj, ListViewItem)
                If item Is Nothing OrElse Not item.Selected Then Continue For

                Dim element As LabelElement = GetLayerListItemElement(item)
                ' Skips rows whose element has left the template since the last rebuild.
                If element IsNot Nothing AndAlso _template.Elements.Contains(element) Then
                    selected.Add(element)
                End If
            Next
        Catch ex As ObjectDisposedException
            ' If enumerating the rows fails, the canvas selection is left unchanged.
            Return
        Catch ex As InvalidOperationException
            Return
        Catch ex As ArgumentOutOfRangeException
            Return
        End Try

        ' Any UpdateLayerListSelection that the canvas triggers while selecting will return early,
        ' so the list is not rewritten during the sync.
        _updatingLayerList = True
        Try
            _canvas.SelectElements(selected)
        Finally
            _updatingLayerList = False
        End Try
    End Sub

    ''' <summary>
    ''' Handles the visibility checkboxes. Programmatic checks, rows from earlier rebuilds, and
    ''' checks that already match element.Visible are ignored, so no empty undo step is recorded.
    ''' </summary>
    Private Sub LayerListItemChecked(ByVal sender As Object, ByVal e As ItemCheckedEventArgs) Handles _layerList.ItemChecked
        If _updatingLayerList OrElse _restoringHistory Then Return
        If _layerList Is Nothing OrElse _layerList.IsDisposed Then Return
        If e Is Nothing OrElse e.Item Is Nothing Then Return
        If _template Is Nothing OrElse _template.Elements Is Nothing Then Return

        Try
            Dim item As ListViewItem = e.Item
            If Not IsCurrentLayerListItem(item) Then Return

            Dim element As LabelElement = GetLayerListItemElement(item)
            If element Is Nothing Then Return
            If Not _template.Elements.Contains(element) Then Return
            If element.Visible = item.Checked Then Return

            ScheduleLayerVisibilityChange(element, item.Checked)
        Catch ex As ObjectDisposedException
        Catch ex As InvalidOperationException
        Catch ex As ArgumentOutOfRangeException
        End Try
    End Sub

    ''' <summary>
    ''' Posts the change so the template mutation and the list refresh run after the ListView has
    ''' finished raising ItemChecked. The lambda captures the element and the new value.
    ''' </summary>
    Private Sub ScheduleLayerVisibilityChange(ByVal element As LabelElement, ByVal isVisible As Boolean)
        If element Is Nothing Then Return
        If IsDisposed OrElse Not IsHandleCreated Then
            ApplyLayerVisibilityChange(element, isVisible)
            Return
        End If

        Try
            BeginInvoke(DirectCast(Sub() ApplyLayerVisibilityChange(element, isVisible), MethodInvoker))
        Catch ex As InvalidOperationException
        End Try
    End Sub

    ''' <summary>
    ''' Rechecks everything because the posted call may run after an undo or after the element was
    ''' removed.
    ''' </summary>
    Private Sub ApplyLayerVisibilityChange(ByVal element As LabelElement, ByVal isVisible As Boolean)
        If _restoringHistory Then Return
        If _template Is Nothing OrElse _template.Elements Is Nothing Then Return
        If element Is Nothing OrElse Not _template.Elements.Contains(element) Then Return
        If element.Visible = isVisible Then Return

        ' Snapshot first, so undo brings back the old visibility.
        BeginDesignerChange()
        element.Visible = isVisible
        ' Passes False so the rows are not rebuilt, since the checkbox already shows the new
        ' state. Only the row selection is updated.
        AfterTemplateMutated(False)
    End Sub

    ''' <summary>
    ''' Runs the steps after an edit in order: repair the template, clamp elements to the page,
    ''' redraw, refresh the panels, mark the document dirty, update the layer list, then update
    ''' status and UI state.
    ''' </summary>
    Private Sub AfterTemplateMutated(Optional refreshLayerList As Boolean = True)
        EnsureTemplateIntegrity()
        ClampAllElementsToPage()
        _canvas.RefreshTemplateLayout()
        _propertyGrid.Refresh()
        UpdateQuickControls()
        RefreshValidationList(False)
        MarkDirty()
        If refreshLayerList Then
            UpdateLayerList()
        Else
            UpdateLayerListSelection()
        End If
        UpdateStatus()
        UpdateUiState()
    End Sub

    ''' <summary>
    ''' Must be called before a mutation, not after. It does nothing while a snapshot is being
    ''' restored, so the restore adds no history.
    ''' </summary>
    Private Sub BeginDesignerChange()
        If _restoringHistory Then Return
        PushUndoSnapshot(SafeSerializeTemplate())
    End Sub

    Private Sub PushUndoSnapshot(ByVal snapshot As String)
        If _restoringHistory OrElse String.IsNullOrEmpty(snapshot) Then Return

        ' A snapshot equal to the top of the stack is not pushed again, so repeated no-change
        ' edits add one undo step at most.
        If _undoStack.Count = 0 OrElse _undoStack.Peek() <> snapshot Then
            _undoStack.Push(snapshot)
        End If
        ' Any new edit discards redo history.
        _redoStack.Clear()
        UpdateUiState()
    End Sub

    ''' <summary>
    ''' Also clears the pending property-edit snapshot, so a later property change does not push a
    ''' state from the old history.
    ''' </summary>
    Private Sub ResetHistory()
        _undoStack.Clear()
        _redoStack.Clear()
        _pendingPropertyEditSnapshot = ""
    End Sub

    ''' <summary>
    ''' Saves the current state on the redo stack and then restores the popped one. If the current
    ''' state cannot be serialized, the undo still goes ahead but cannot be redone.
    ''' </summary>
    Private Sub UndoTemplateChange()
        If _undoStack.Count = 0 Then Return

        Dim current As String = SafeSerializeTemplate()
        Dim previous As String = _undoStack.Pop()
        If Not String.IsNullOrEmpty(current) Then _redoStack.Push(current)
        RestoreTemplateSnapshot(previous)
    End Sub

    ''' <summary>
    ''' Mirror image of UndoTemplateChange: the current state goes on the undo stack.
    ''' </summary>
    Private Sub RedoTemplateChange()
        If _redoStack.Count = 0 Then Return

        Dim current As String = SafeSerializeTemplate()
        Dim [next] As String = _redoStack.Pop()
        If Not String.IsNullOrEmpty(current) Then _undoStack.Push(current)
        RestoreTemplateSnapshot([next])
    End Sub

    ''' <summary>
    ''' Replaces _template with a deserialized copy and rebinds the canvas, sample data and panels.
    ''' If Deserialize throws, _template keeps its earlier value and the error message is shown.
    ''' </summary>
    Private Sub RestoreTemplateSnapshot(ByVal snapshot As String)
        If String.IsNullOrEmpty(snapshot) Then Return

        Try
            ' Suppresses snapshot pushes and layer-list handlers while controls are rebound.
            _restoringHistory = True
            _template = _serializer.Deserialize(snapshot)
            EnsureTemplateIntegrity()
            _canvas.Template = _template
            _canvas.SampleData = BuildSampleData()
            SetPropertyGridForCurrentSelection()
            UpdateLayerList()
            UpdateQuickControls()
            RefreshValidationList(False)
            ' Dirty is recalculated against the last saved snapshot, so undoing back to the saved
            ' state clears the asterisk.
            _dirty = SafeSerializeTemplate() <> _savedSnapshot
            UpdateTitle()
            UpdateStatus()
            UpdateUiState()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.[Error])
        Finally
            _restoringHistory = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string when there is no template or serialization fails. Callers treat an
    ''' empty string as "no snapshot".
    ''' </summary>
    Private Function SafeSerializeTemplate() As String
        Try
            If _template Is Nothing Then Return ""
            Return _serializer.Serialize(_template)
        Catch
            Return ""
        End Try
    End Function

    Private Sub MarkDirty()
        _dirty = True
        UpdateTitle()
    End Sub

    ''' <summary>
    ''' The title prefers the current file's name, then the template code, then "Untitled", and adds
    ''' "* " when there are unsaved changes. For example, a dirty file at C:\labels\shelf.xml shows
    ''' "* Barcode Template Designer - shelf.xml".
    ''' </summary>
    Private Sub UpdateTitle()
        Dim fileName As String = "Untitled"
        If Not String.IsNullOrWhiteSpace(_currentFileName) Then
            fileName = Path.GetFileName(_currentFileName)
        ElseIf _template IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(_template.TemplateCode) Then
            fileName = _template.TemplateCode
        End If

        Text = $"{If(_dirty, "* ", "")}Barcode Template Designer - {fileName}"
    End Sub

End Class
End Namespace
