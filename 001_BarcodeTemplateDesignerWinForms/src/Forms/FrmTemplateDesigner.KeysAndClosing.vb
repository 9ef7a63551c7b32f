' Keeps the designer's status bar and command Enabled flags in step with the loaded template and
' the canvas selection, asks about unsaved changes when the user closes the form, routes keyboard
' shortcuts, clones elements and pulls element bounds inside the page. UpdateStatus and
' UpdateUiState only read the shared _template, _canvas, undo and redo stacks and clipboard list,
' and write labels and Enabled flags. ProcessCmdKey first lets text-editing shortcuts reach a
' focused text box or combo box, then maps the remaining exact key combinations to designer
' commands. ClampElementToPage fixes size first, then position, then rounds to two decimals, so
' every bound it leaves is already rounded.
Imports System.ComponentModel
Imports System.Globalization
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Designer.WinForms.Controls

Namespace Forms
Partial Public Class FrmTemplateDesigner
    Inherits Form


    ''' <summary>
    ''' Writes two labels: page size, dpi, element count, zoom, grid and snap state, plus a
    ''' selection summary. Without a template or page it writes a placeholder and clears the
    ''' selection label.
    ''' </summary>
    Private Sub UpdateStatus()
        If _template Is Nothing OrElse _template.Page Is Nothing Then
            _lblStatus.Text = "No template loaded"
            _lblSelection.Text = ""
            Return
        End If


        Dim elementCount = 0
        ' A template whose Elements list is Nothing counts as having zero elements rather than
        ' throwing.
        If _template.Elements IsNot Nothing Then elementCount = _template.Elements.Count

        ' "0.##" drops trailing zeros, so 100.50 mm shows as 100.5. CInt rounds the zoom
        ' percentage to the nearest whole number, with ties going to the even number.
        _lblStatus.Text = String.Format(
            CultureInfo.CurrentCulture,
            "{0:0.##} x {1:0.##} mm  |  {2} dpi  |  {3} element(s)  |  Zoom {4}%  |  Grid {5}  |  Snap {6}",
            _template.Page.WidthMm,
            _template.Page.HeightMm,
            _template.Page.Dpi,
            elementCount,
            CInt(_canvas.Zoom * 100.0F),
            If(_canvas.GridVisible, "on", "off"),
            If(_canvas.SnapToGrid, "on", "off"))

        Dim selected = _canvas.SelectedElements
        ' An empty selection is reported as the template itself being selected.
        If selected.Count = 0 Then
            _lblSelection.Text = "Template selected"
        ElseIf selected.Count = 1 Then
            Dim element = selected(0)
            _lblSelection.Text = String.Format(
                CultureInfo.CurrentCulture,
                "Selected: {0}  X={1:0.##} Y={2:0.##} W={3:0.##} H={4:0.##}",
                ElementCaption(element),
                element.Xmm,
                element.Ymm,
                element.WidthMm,
                element.HeightMm)
        Else
            ' For several elements the label shows the union of their boxes, not any single box.
            ' Example: A at X=10 W=5 and B at X=20 W=10 give minX=10 and maxX=30, so Bounds X=10
            ' W=20.
            Dim minX = selected.Min(Function(element) element.Xmm)
            Dim minY = selected.Min(Function(element) element.Ymm)
            Dim maxX = selected.Max(Function(element) element.Xmm + element.WidthMm)
            Dim maxY = selected.Max(Function(element) element.Ymm + element.HeightMm)

            _lblSelection.Text = String.Format(
                CultureInfo.CurrentCulture,
                "Selected: {0} elements  Bounds X={1:0.##} Y={2:0.##} W={3:0.##} H={4:0.##}",
                selected.Count,
                minX,
                minY,
                maxX - minX,
                maxY - minY)
        End If

    End Sub

    ''' <summary>
    ''' Recomputes every command's Enabled flag from the selection count, the undo and redo stacks
    ''' and the internal clipboard list. Call it after anything that changes one of these.
    ''' </summary>
    Private Sub UpdateUiState()
        Dim selectionCount = _canvas.SelectionCount
        ' Align needs two or more selected elements that are also unlocked. A selection of one
        ' unlocked and one locked element leaves align disabled.
        Dim canAlign = selectionCount >= 2 AndAlso GetUnlockedSelection().Count >= 2

        _btnUndo.Enabled = _undoStack.Count > 0
        _btnRedo.Enabled = _redoStack.Count > 0
        _btnCopy.Enabled = selectionCount > 0
        _btnDuplicate.Enabled = selectionCount > 0
        _btnDelete.Enabled = selectionCount > 0
        _btnPaste.Enabled = _clipboardElements.Count > 0
        _btnBackward.Enabled = selectionCount > 0
        _btnForward.Enabled = selectionCount > 0
        _btnToggleLock.Enabled = selectionCount > 0
        _btnToggleVisible.Enabled = selectionCount > 0

        _alignMenu.Enabled = canAlign
        ' Distribute needs at least three unlocked elements, because spacing is only defined
        ' between three or more items.
        _distributeMenu.Enabled = selectionCount >= 3 AndAlso GetUnlockedSelection().Count >= 3

        ' The Nothing checks let this run even when the layer buttons and menu items are absent.
        If _btnLayerUp IsNot Nothing Then _btnLayerUp.Enabled = selectionCount > 0
        If _btnLayerDown IsNot Nothing Then _btnLayerDown.Enabled = selectionCount > 0
        If _btnLayerTop IsNot Nothing Then _btnLayerTop.Enabled = selectionCount > 0
        If _btnLayerBottom IsNot Nothing Then _btnLayerBottom.Enabled = selectionCount > 0
        ' Rename is enabled only for exactly one element, since a single name is edited.
        If _btnLayerRename IsNot Nothing Then _btnLayerRename.Enabled = selectionCount = 1
        If _btnLayerLock IsNot Nothing Then _btnLayerLock.Enabled = selectionCount > 0
        If _btnLayerVisible IsNot Nothing Then _btnLayerVisible.Enabled = selectionCount > 0
        If _btnLayerDelete IsNot Nothing Then _btnLayerDelete.Enabled = selectionCount > 0

        If mnuCanvasCopy IsNot Nothing Then mnuCanvasCopy.Enabled = selectionCount > 0
        If mnuCanvasPaste IsNot Nothing Then mnuCanvasPaste.Enabled = _clipboardElements.Count > 0
        If mnuCanvasDuplicate IsNot Nothing Then mnuCanvasDuplicate.Enabled = selectionCount > 0
        If mnuCanvasDelete IsNot Nothing Then mnuCanvasDelete.Enabled = selectionCount > 0
        If mnuCanvasForward IsNot Nothing Then mnuCanvasForward.Enabled = selectionCount > 0
        If mnuCanvasBackward IsNot Nothing Then mnuCanvasBackward.Enabled = selectionCount > 0
        If mnuCanvasLock IsNot Nothing Then mnuCanvasLock.Enabled = selectionCount > 0
        If mnuCanvasVisible IsNot Nothing Then mnuCanvasVisible.Enabled = selectionCount > 0

        If mnuLayerRename IsNot Nothing Then mnuLayerRename.Enabled = selectionCount = 1
        If mnuLayerUp IsNot Nothing Then mnuLayerUp.Enabled = selectionCount > 0
        If mnuLayerDown IsNot Nothing Then mnuLayerDown.Enabled = selectionCount > 0
        If mnuLayerTop IsNot Nothing Then mnuLayerTop.Enabled = selectionCount > 0
        If mnuLayerBottom IsNot Nothing Then mnuLayerBottom.Enabled = selectionCount > 0
        If mnuLayerLock IsNot Nothing Then mnuLayerLock.Enabled = selectionCount > 0
        If mnuLayerVisible IsNot Nothing Then mnuLayerVisible.Enabled = selectionCount > 0
        If mnuLayerDelete IsNot Nothing Then mnuLayerDelete.Enabled = selectionCount > 0

    End Sub


    ''' <summary>
    ''' Returns True when the caller may go on and discard or replace the current template. A clean
    ''' template passes without a prompt.
    ''' </summary>
    Private Function ConfirmDiscardChanges() As Boolean
        If Not _dirty Then
            Return True
        End If

        Dim result = MessageBox.Show(
            Me,
            "Save changes before continuing?",
            Text,
            MessageBoxButtons.YesNoCancel,
            MessageBoxIcon.Question,
            MessageBoxDefaultButton.Button1)

        If result = DialogResult.Cancel Then
            Return False
        End If

        If result = DialogResult.Yes Then
            ' Yes proceeds only if the save succeeds. When SaveTemplateXml(False) returns False,
            ' the caller stops just as it would on Cancel.
            Return SaveTemplateXml(False)
        End If

        ' No means the changes are discarded and the caller may proceed.
        Return True
    End Function

    ''' <summary>
    ''' The save prompt appears only for a user close. Other close reasons, such as shutdown or
    ''' application exit, skip it but still reach the recovery snapshot and timer teardown.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If e.CloseReason = CloseReason.UserClosing AndAlso Not ConfirmDiscardChanges() Then
            e.Cancel = True
            Return
        End If

        ' Runs before the timer is torn down, and only when the close was not cancelled above.
        SaveAutoRecoverySnapshot(True)

        If _autoSaveTimer IsNot Nothing Then
            _autoSaveTimer.Stop()
            ' The Tick handler is removed before Dispose, so no autosave tick can run while the
            ' form is closing.
            RemoveHandler _autoSaveTimer.Tick, AddressOf AutoSaveTimer_Tick
            _autoSaveTimer.Dispose()
            _autoSaveTimer = Nothing
        End If

        MyBase.OnFormClosing(e)
    End Sub


    ''' <summary>
    ''' Runs before the focused control sees the key. Returning True consumes the key; the base call
    ''' passes it on.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Lets Ctrl+A/C/V/X/Z/Y reach a focused text box or combo box, so editing a property value
        ' does not copy or undo canvas elements.
        If IsTextEditingShortcut(keyData) Then
            Return MyBase.ProcessCmdKey(msg, keyData)
        End If

        ' Cases match keyData exactly. Ctrl+Alt+S, for example, falls to Case Else, and
        ' Ctrl+Shift+S gets its own case as save-as.
        Select Case keyData
            Case Keys.Control Or Keys.N
                NewTemplate()
                Return True

            Case Keys.Control Or Keys.O
                OpenTemplateXml()
                Return True

            Case Keys.Control Or Keys.S
                SaveTemplateXml(False)
                Return True

            Case Keys.Control Or Keys.Shift Or Keys.S
                SaveTemplateXml(True)
                Return True

            Case Keys.Control Or Keys.Shift Or Keys.R
                ShowRecoveryManager()
                Return True

            Case Keys.Control Or Keys.Z
                UndoTemplateChange()
                Return True

            ' Ctrl+Y and Ctrl+Shift+Z both redo.
            Case Keys.Control Or Keys.Y, Keys.Control Or Keys.Shift Or Keys.Z
                RedoTemplateChange()
                Return True

            Case Keys.Control Or Keys.C
                CopySelectedElements()
                Return True

            Case Keys.Control Or Keys.V
                PasteClipboardElements()
                Return True

            Case Keys.Control Or Keys.D
                DuplicateSelectedElements()
                Return True

            Case Keys.Control Or Keys.A
                _canvas.SelectAllElements()
                Return True

            ' Delete has no Ctrl modifier, so IsTextEditingShortcut does not cover it. A separate
            ' focus check lets Delete edit text in a text box instead of deleting elements.
            Case Keys.Delete
                Dim focused = FindFocusedControl(Me)
                If TypeOf focused Is TextBoxBase OrElse TypeOf focused Is ComboBox Then Return MyBase.ProcessCmdKey(msg, keyData)
                DeleteSelectedElements()
                Return True

            Case Else
                Return MyBase.ProcessCmdKey(msg, keyData)
        End Select
    End Function

    ''' <summary>
    ''' Modifiers are masked off the key code, so Ctrl+Shift+Z also counts as a text-editing
    ''' shortcut. It returns True only when such a key meets a focused text box or combo box.
    ''' </summary>
    Private Function IsTextEditingShortcut(keyData As Keys) As Boolean
        Dim keyCode = keyData And Keys.KeyCode
        Dim ctrlDown = (keyData And Keys.Control) = Keys.Control

        Dim isShortcut = ctrlDown AndAlso (keyCode = Keys.A OrElse
                                           keyCode = Keys.C OrElse
                                           keyCode = Keys.V OrElse
                                           keyCode = Keys.X OrElse
                                           keyCode = Keys.Z OrElse
                                           keyCode = Keys.Y)

        If Not isShortcut Then Return False

        Dim focused = FindFocusedControl(Me)
        Return TypeOf focused Is TextBoxBase OrElse TypeOf focused Is ComboBox
    End Function

    ''' <summary>
    ''' Follows the ContainsFocus chain down from parent to the innermost control that has focus. It
    ''' returns Nothing when no control in the tree has focus.
    ''' </summary>
    Private Shared Function FindFocusedControl(parent As Control) As Control
        If parent Is Nothing Then Return Nothing
        If parent.Focused Then Return parent

        For Each child As Control In parent.Controls
            If child.ContainsFocus Then
                ' Only the first child that contains focus is followed, since focus lies on a
                ' single path through the tree.
                Return FindFocusedControl(child)
            End If
        Next

        Return Nothing
    End Function


    ''' <summary>
    ''' Builds a new element of the same concrete type by copying each type's properties one by one.
    ''' A new property on an element type must be added here too, or copies silently lose it. A
    ''' Nothing source returns Nothing, and an unlisted type throws.
    ''' </summary>
    Private Function CloneElement(source As LabelElement, offsetMm As Decimal, makeUniqueName As Boolean) As LabelElement
        If source Is Nothing Then Return Nothing

        Dim clone As LabelElement

        If TypeOf source Is TextElement Then
            Dim textSource = CType(source, TextElement)
            clone = New TextElement With {
                .TextExpression = textSource.TextExpression,
                .FontName = textSource.FontName,
                .FontSizePt = textSource.FontSizePt,
                .AutoFitMode = textSource.AutoFitMode,
                .MinFontSizePt = textSource.MinFontSizePt,
                .MaxFontSizePt = textSource.MaxFontSizePt,
                .Bold = textSource.Bold,
                .Italic = textSource.Italic,
                .Underline = textSource.Underline,
                .TextAlign = textSource.TextAlign,
                .ForeColor = textSource.ForeColor,
                .RightToLeft = textSource.RightToLeft
            }
        ElseIf TypeOf source Is BarcodeElement Then
            Dim barcodeSource = CType(source, BarcodeElement)
            clone = New BarcodeElement With {
                .ValueExpression = barcodeSource.ValueExpression,
                .AutoDetectMode = barcodeSource.AutoDetectMode,
                .Symbology = barcodeSource.Symbology,
                .VisualStyle = barcodeSource.VisualStyle,
                .ShowText = barcodeSource.ShowText,
                .QuietZonePixels = barcodeSource.QuietZonePixels,
                .AutoCheckDigit = barcodeSource.AutoCheckDigit,
                .FontName = barcodeSource.FontName,
                .FontSize = barcodeSource.FontSize
            }
        ElseIf TypeOf source Is ImageElement Then
            Dim imageSource = CType(source, ImageElement)
            clone = New ImageElement With {
                .ImageFilePath = imageSource.ImageFilePath,
                .ImageBase64 = imageSource.ImageBase64,
                .KeepAspectRatio = imageSource.KeepAspectRatio,
                .FitMode = imageSource.FitMode,
                .PrintMode = imageSource.PrintMode,
                .InterpolationQuality = imageSource.InterpolationQuality,
                .MonochromeMode = imageSource.MonochromeMode,
                .Threshold = imageSource.Threshold,
                .Brightness = imageSource.Brightness,
                .Contrast = imageSource.Contrast,
                .Gamma = imageSource.Gamma,
                .Invert = imageSource.Invert,
                .CropLeftPercent = imageSource.CropLeftPercent,
                .CropTopPercent = imageSource.CropTopPercent,
                .CropRightPercent = imageSource.CropRightPercent,
                .CropBottomPercent = imageSource.CropBottomPercent
            }
        ElseIf TypeOf source Is RectangleElement Then
            Dim rectangleSource = CType(source, RectangleElement)
            clone = New RectangleElement With {
                .BorderThicknessDots = rectangleSource.BorderThicknessDots,
                .BorderLineStyle = rectangleSource.BorderLineStyle,
                .BorderColor = rectangleSource.BorderColor,
                .FillColor = rectangleSource.FillColor,
                .CornerRadiusMm = rectangleSource.CornerRadiusMm
            }
        ElseIf TypeOf source Is LineElement Then
            Dim lineSource = CType(source, LineElement)
            clone = New LineElement With {
                .ThicknessDots = lineSource.ThicknessDots,
                .LineStyle = lineSource.LineStyle,
                .LineColor = lineSource.LineColor
            }
        Else
            Throw New NotSupportedException("Unsupported element type: " & source.GetType().FullName)
        End If

        ' Each clone gets a fresh id, formatted as 32 hex digits with no hyphens, so it never
        ' shares an id with its source.
        clone.Id = Guid.NewGuid().ToString("N")
        ' With makeUniqueName, a blank source name starts from the element type name and a named
        ' source starts from "Name Copy". Both then pass through MakeUniqueElementName. Otherwise
        ' the name is kept unchanged.
        clone.Name = If(makeUniqueName, MakeUniqueElementName(If(String.IsNullOrWhiteSpace(source.Name), ElementTypeName(source), source.Name & " Copy")), source.Name)
        ' The same offset moves both axes. Example: offset 2 moves (10, 5) to (12, 7). The result
        ' is not clamped here, so a clone can land past the page edge.
        clone.Xmm = source.Xmm + offsetMm
        clone.Ymm = source.Ymm + offsetMm
        clone.WidthMm = source.WidthMm
        clone.HeightMm = source.HeightMm
        clone.Rotation = source.Rotation
        clone.Visible = source.Visible
        clone.Locked = source.Locked

        Return clone
    End Function

    ''' <summary>
    ''' Applies ClampElementToPage to every element. A missing template or element list is a no-op.
    ''' </summary>
    Private Sub ClampAllElementsToPage()
        If _template Is Nothing OrElse _template.Elements Is Nothing Then Return

        For Each element In _template.Elements
            ClampElementToPage(element)
        Next
    End Sub

    ''' <summary>
    ''' Forces an element's size and position inside the page, then rounds its bounds. Negative page
    ''' sizes are treated as zero.
    ''' </summary>
    Private Sub ClampElementToPage(element As LabelElement)
        If element Is Nothing OrElse _template Is Nothing OrElse _template.Page Is Nothing Then Return

        Dim pageWidth = Math.Max(0D, _template.Page.WidthMm)
        Dim pageHeight = Math.Max(0D, _template.Page.HeightMm)

        ' A line may have zero extent on one axis, so it can be horizontal or vertical. If both
        ' extents are zero, its width becomes 1 mm, or the page width if the page is narrower.
        If TypeOf element Is LineElement Then
            element.WidthMm = Math.Max(0D, Math.Min(pageWidth, element.WidthMm))
            element.HeightMm = Math.Max(0D, Math.Min(pageHeight, element.HeightMm))
            If element.WidthMm = 0D AndAlso element.HeightMm = 0D Then
                element.WidthMm = Math.Min(pageWidth, 1D)
            End If
        Else
            ' Other elements keep at least 0.5 mm on each axis and never exceed the page.
            element.WidthMm = Math.Max(0.5D, Math.Min(pageWidth, element.WidthMm))
            element.HeightMm = Math.Max(0.5D, Math.Min(pageHeight, element.HeightMm))
        End If

        If element.Xmm < 0 Then element.Xmm = 0
        If element.Ymm < 0 Then element.Ymm = 0

        ' After sizing, an element that overhangs is pushed back. Example: page width 100 with
        ' X=95 and W=10 gives X=90.
        If element.Xmm + Math.Max(0D, element.WidthMm) > pageWidth Then
            element.Xmm = Math.Max(0D, pageWidth - Math.Max(0D, element.WidthMm))
        End If

        If element.Ymm + Math.Max(0D, element.HeightMm) > pageHeight Then
            element.Ymm = Math.Max(0D, pageHeight - Math.Max(0D, element.HeightMm))
        End If

        ' Rounding comes last, so the stored bounds always have at most two decimals.
        RoundElementBounds(element)
    End Sub

    Private Shared Sub RoundElementBounds(element As LabelElement)
        If element Is Nothing Then Return
        element.Xmm = RoundMm(element.Xmm)
        element.Ymm = RoundMm(element.Ymm)
        element.WidthMm = RoundMm(element.WidthMm)
        element.HeightMm = RoundMm(element.HeightMm)
    End Sub

    Private Shared Function RoundMm(value As Decimal) As Decimal
        ' AwayFromZero rounds 1.005 to 1.01 rather than the banker's 1.00. Decimal keeps the value
        ' exact.
        Return Math.Round(value, 2, MidpointRounding.AwayFromZero)
    End Function

    Private Shared Function FormatMm(value As Decimal) As String
        ' Formats with up to two decimals in the current culture, so 12.5 may show as "12.5" or
        ' "12,5".
        Return value.ToString("0.##", CultureInfo.CurrentCulture)
    End Function

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
