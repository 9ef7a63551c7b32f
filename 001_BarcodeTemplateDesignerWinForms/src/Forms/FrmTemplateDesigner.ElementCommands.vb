' Commands of the template designer form that add preset label elements and then rename, delete,
' reorder, copy, paste, duplicate, lock, hide and align them. Each command that changes the
' template calls BeginDesignerChange before it touches _template.Elements and
' AfterTemplateMutated(True) afterwards, while the early-return paths skip both calls. The order
' of _template.Elements is the layer order: index 0 is the back and the end of the list is the
' front. Element names are kept unique without regard to case by adding a numeric suffix, and
' commands that move or create elements reselect them on _canvas.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.IO
Imports BarcodeGenerator
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Services
Imports BarcodeTemplate.Data.SqlServer.Configuration
Imports BarcodeTemplate.Designer.WinForms.Abstractions
Imports BarcodeTemplate.Designer.WinForms.Controls
Imports BarcodeTemplate.Designer.WinForms.Rendering

Namespace Forms
    Partial Public Class FrmTemplateDesigner
        Inherits Form

#Region "Add / delete elements"

        ''' <summary>
        ''' Preset sizes and positions are in millimetres; AddElement still passes each preset
        ''' through ClampElementToPage before it is inserted.
        ''' </summary>
        Private Sub AddPriceElement()
            Dim element As New TextElement With {
                .Name = "Price",
                .TextExpression = "{Currency} {Price}",
                .Xmm = 2,
                .Ymm = 21,
                .WidthMm = 46,
                .HeightMm = 7,
                .FontName = "Arial",
                .FontSizePt = 16,
                .Bold = True,
                .TextAlign = ContentAlignment.MiddleCenter
                }

            AddElement(element)
        End Sub

        Private Sub AddBarcodeElement()
            Dim element As New BarcodeElement With {
                .Name = "Barcode",
                .ValueExpression = "{Barcode}",
                .Symbology = BarcodeType.Code128,
                .Xmm = 5,
                .Ymm = 8,
                .WidthMm = 40,
                .HeightMm = 14,
                .ShowText = True
                }

            AddElement(element)
        End Sub

        ''' <summary>
        ''' Uses the same value expression as the barcode preset, but in a square 18 x 18 mm box
        ''' with no caption text and an explicit quiet zone.
        ''' </summary>
        Private Sub AddQrCodeElement()
            Dim element As New BarcodeElement With {
                .Name = "QR Code",
                .ValueExpression = "{Barcode}",
                .Symbology = BarcodeType.QRCode,
                .Xmm = 2,
                .Ymm = 8,
                .WidthMm = 18,
                .HeightMm = 18,
                .ShowText = False,
                .QuietZonePixels = 4
                }

            AddElement(element)
        End Sub

        ''' <summary>
        ''' If the dialog is cancelled, the method returns before any file is read. The file's bytes
        ''' are embedded as Base64 next to the path, so the element carries its own copy of the
        ''' image data.
        ''' </summary>
        Private Sub AddImageElement()
            Using dialog As New OpenFileDialog With {
                .Filter = "Image files (*.png;*.jpg;*.jpeg;*.bmp;*.gif)|*.png;*.jpg;*.jpeg;*.bmp;*.gif|All files (*.*)|*.*"
                }

                If dialog.ShowDialog(Me) <> DialogResult.OK Then
                    Return
                End If

                Try
                    Dim element As New ImageElement With {
                        .Name = Path.GetFileNameWithoutExtension(dialog.FileName),
                        .ImageBase64 = Convert.ToBase64String(File.ReadAllBytes(dialog.FileName)),
                        .ImageFilePath = dialog.FileName,
                        .Xmm = 2,
                        .Ymm = 2,
                        .WidthMm = 15,
                        .HeightMm = 15,
                        .KeepAspectRatio = True
                        }

                    AddElement(element)

                Catch ex As Exception
                    ' A read failure such as a missing or locked file is raised before AddElement
                    ' runs, so only the message is shown and no element or designer change is
                    ' created.
                    MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End Using
        End Sub

        Private Sub AddRectangleElement()
            Dim element As New RectangleElement With {
                .Name = "Rectangle",
                .Xmm = 1,
                .Ymm = 1,
                .WidthMm = 20,
                .HeightMm = 10,
                .BorderThicknessDots = 1
                }

            AddElement(element)
        End Sub

#End Region
        ''' <summary>
        ''' Falls back to a 50 x 30 mm page when there is no template or page. The border is inset
        ''' 0.5 mm on each side, so its size is the page size minus 1 mm: a 50 x 30 page gives a 49
        ''' x 29 rectangle at (0.5, 0.5). Math.Max keeps at least 1 mm for pages of 2 mm or less.
        ''' </summary>
        Private Sub AddBorderElement()
            Dim pageWidthMm As Decimal = 50D
            Dim pageHeightMm As Decimal = 30D

            If _template IsNot Nothing AndAlso _template.Page IsNot Nothing Then
                pageWidthMm = _template.Page.WidthMm
                pageHeightMm = _template.Page.HeightMm
            End If

            Dim element As New RectangleElement With {
                .Name = "Border",
                .Xmm = 0.5D,
                .Ymm = 0.5D,
                .WidthMm = Math.Max(1D, pageWidthMm - 1D),
                .HeightMm = Math.Max(1D, pageHeightMm - 1D),
                .BorderThicknessDots = 1,
                .BorderColor = "#000000",
                .FillColor = "",
                .Locked = True
                }

            ' The border is locked and passed with sendToBack, so it goes to index 0 below every
            ' existing element.
            AddElement(element, True)
        End Sub
        ''' <summary>
        ''' A height of zero makes this a horizontal 25 mm line.
        ''' </summary>
        Private Sub AddLineElement()
            Dim element As New LineElement With {
                .Name = "Line",
                .Xmm = 2,
                .Ymm = 2,
                .WidthMm = 25,
                .HeightMm = 0,
                .ThicknessDots = 1
                }

            AddElement(element)
        End Sub

#Region "Add / delete elements"

        ''' <summary>
        ''' Shared insertion path for every Add command. A blank name is replaced by the element's
        ''' type name and then made unique, so adding a second preset barcode gives it the name
        ''' "Barcode 2". The new element becomes the canvas selection.
        ''' </summary>
        Private Sub AddElement(
            element As LabelElement,
            Optional sendToBack As Boolean = False)

            If element Is Nothing Then
                Return
            End If

            If _template.Elements Is Nothing Then
                _template.Elements = New List(Of LabelElement)()
            End If

            BeginDesignerChange()

            element.Name = MakeUniqueElementName(
                If(String.IsNullOrWhiteSpace(element.Name),
                   ElementTypeName(element),
                   element.Name))

            ClampElementToPage(element)

            If sendToBack Then
                _template.Elements.Insert(0, element)
            Else
                _template.Elements.Add(element)
            End If

            _canvas.SelectedElement = element

            AfterTemplateMutated(True)
        End Sub

        ''' <summary>
        ''' Returns the first free name, either the trimmed base or the base plus a suffix counting
        ''' from 2. The check ignores case, so with "Price" and "price 2" present the result is
        ''' "Price 3". A blank base becomes "Element". With no element list, the base is returned
        ''' untrimmed.
        ''' </summary>
        Private Function MakeUniqueElementName(baseName As String) As String
            If _template Is Nothing OrElse _template.Elements Is Nothing Then
                Return baseName
            End If

            Dim trimmedName As String =
                If(String.IsNullOrWhiteSpace(baseName),
                   "Element",
                   baseName.Trim())

            Dim candidate As String = trimmedName
            Dim i As Integer = 2

            While ElementNameExists(candidate)
                candidate = trimmedName & " " & i.ToString(Globalization.CultureInfo.InvariantCulture)
                i += 1
            End While

            Return candidate
        End Function

        ''' <summary>
        ''' Works like MakeUniqueElementName, but the element being renamed is skipped. An element
        ''' can therefore keep its own name or change only its case ("Logo" to "LOGO") without
        ''' getting a suffix.
        ''' </summary>
        Private Function MakeUniqueElementNameForElement(
            baseName As String,
            currentElement As LabelElement) As String

            If _template Is Nothing OrElse _template.Elements Is Nothing Then
                Return baseName
            End If

            Dim trimmedName As String =
                If(String.IsNullOrWhiteSpace(baseName),
                   "Element",
                   baseName.Trim())

            Dim candidate As String = trimmedName
            Dim i As Integer = 2

            While ElementNameExists(candidate, currentElement)
                candidate = trimmedName & " " & i.ToString(Globalization.CultureInfo.InvariantCulture)
                i += 1
            End While

            Return candidate
        End Function

        ''' <summary>
        ''' Checks by reference identity, so only that exact instance is excluded, even if another
        ''' element has the same name. Null entries are ignored.
        ''' </summary>
        Private Function ElementNameExists(
            name As String,
            excludeElement As LabelElement) As Boolean

            If _template Is Nothing OrElse _template.Elements Is Nothing Then
                Return False
            End If

            For Each element As LabelElement In _template.Elements
                If element Is Nothing Then Continue For

                If ReferenceEquals(element, excludeElement) Then
                    Continue For
                End If

                If String.Equals(
                    element.Name,
                    name,
                    StringComparison.OrdinalIgnoreCase) Then

                    Return True
                End If
            Next

            Return False
        End Function

        Private Function ElementNameExists(name As String) As Boolean
            If _template Is Nothing OrElse _template.Elements Is Nothing Then
                Return False
            End If

            For Each element As LabelElement In _template.Elements
                If element Is Nothing Then Continue For

                If String.Equals(
                    element.Name,
                    name,
                    StringComparison.OrdinalIgnoreCase) Then

                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Makes one pass in list order: the first holder of a name keeps it and later duplicates
        ''' get suffixes. Each candidate is checked only against names used earlier in the pass, so
        ''' ["A", "A", "A 2"] becomes ["A", "A 2", "A 2 2"]. Trimming a name also counts as a
        ''' change. The method opens no designer change itself and only reports whether anything was
        ''' renamed.
        ''' </summary>
        Private Function EnsureUniqueElementNames() As Boolean
            If _template Is Nothing OrElse _template.Elements Is Nothing Then
                Return False
            End If

            Dim changed As Boolean = False
            Dim usedNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

            For Each element As LabelElement In _template.Elements
                If element Is Nothing Then Continue For

                Dim baseName As String =
                    If(String.IsNullOrWhiteSpace(element.Name),
                       ElementTypeName(element),
                       element.Name.Trim())

                Dim candidate As String = baseName
                Dim i As Integer = 2

                While usedNames.Contains(candidate)
                    candidate = baseName & " " & i.ToString(Globalization.CultureInfo.InvariantCulture)
                    i += 1
                End While

                If element.Name <> candidate Then
                    element.Name = candidate
                    changed = True
                End If

                usedNames.Add(candidate)
            Next

            Return changed
        End Function

        ''' <summary>
        ''' Removes every selected element, locked ones included; entries that are no longer in the
        ''' list are ignored by Remove. The selection is cleared afterwards so the canvas keeps no
        ''' reference to removed elements.
        ''' </summary>
        Private Sub DeleteSelectedElements()
            Dim selected As List(Of LabelElement) = _canvas.SelectedElements
            If selected.Count = 0 Then
                Return
            End If

            If _template.Elements Is Nothing Then
                Return
            End If

            BeginDesignerChange()

            For Each element As LabelElement In selected
                _template.Elements.Remove(element)
            Next

            _canvas.ClearSelection()

            AfterTemplateMutated(True)
        End Sub

#End Region

#Region "Move layer"

        ''' <summary>
        ''' Only the sign of offset matters: each selected element moves one position, toward index
        ''' 0 (back) for negative values or toward the end (front) for positive ones. An element
        ''' swaps only with a neighbour that is not selected, so a contiguous block moves together.
        ''' For [A,B,C,D] with {C,D} selected and a negative offset, the result is [A,C,D,B].
        ''' </summary>
        Private Sub MoveSelectedElements(offset As Integer)
            Dim selected As List(Of LabelElement) = _canvas.SelectedElements
            If selected.Count = 0 OrElse _template.Elements Is Nothing Then Return

            BeginDesignerChange()
            Dim changed As Boolean = False

            If offset < 0 Then
                ' The scan runs upward for backward moves, so a selected element that has just
                ' moved down is checked again as the left neighbour of the next one and carries it
                ' along.
                For i As Integer = 1 To _template.Elements.Count - 1
                    If selected.Contains(_template.Elements(i)) AndAlso
               Not selected.Contains(_template.Elements(i - 1)) Then

                        Dim temp As LabelElement = _template.Elements(i - 1)
                        _template.Elements(i - 1) = _template.Elements(i)
                        _template.Elements(i) = temp
                        changed = True
                    End If
                Next
            ElseIf offset > 0 Then
                ' The scan runs downward for forward moves, for the same reason: a block at the
                ' front end stays in place and a block behind a free slot shifts up as a unit.
                For i As Integer = _template.Elements.Count - 2 To 0 Step -1
                    If selected.Contains(_template.Elements(i)) AndAlso
               Not selected.Contains(_template.Elements(i + 1)) Then

                        Dim temp As LabelElement = _template.Elements(i + 1)
                        _template.Elements(i + 1) = _template.Elements(i)
                        _template.Elements(i) = temp
                        changed = True
                    End If
                Next
            End If

            ' When nothing could move, because the block was already at the edge, no mutation is
            ' reported and only the UI state is refreshed.
            If changed Then
                _canvas.SelectElements(selected)
                AfterTemplateMutated(True)
            Else
                UpdateUiState()
            End If
        End Sub

        ''' <summary>
        ''' Takes the selected elements in their current layer order, which drops any that are not
        ''' in the template. They are then moved as one block to the end (front) or to index 0
        ''' (back), keeping their relative order. For [A,B,C,D] with {D,B} selected, toFront gives
        ''' [A,C,B,D].
        ''' </summary>
        Private Sub MoveSelectedElementsToEdge(toFront As Boolean)
            Dim selected As List(Of LabelElement) = _canvas.SelectedElements
            If selected.Count = 0 OrElse _template Is Nothing OrElse _template.Elements Is Nothing Then Return

            Dim selectedElementsInTemplateOrder As List(Of LabelElement) =
            _template.Elements.Where(Function(element) selected.Contains(element)).ToList()

            If selectedElementsInTemplateOrder.Count = 0 Then Return

            BeginDesignerChange()

            For Each element As LabelElement In selectedElementsInTemplateOrder
                _template.Elements.Remove(element)
            Next

            If toFront Then
                _template.Elements.AddRange(selectedElementsInTemplateOrder)
            Else
                _template.Elements.InsertRange(0, selectedElementsInTemplateOrder)
            End If

            _canvas.SelectElements(selectedElementsInTemplateOrder)
            AfterTemplateMutated(True)
        End Sub

        ''' <summary>
        ''' Works only when exactly one element is selected. VB's InputBox returns an empty string
        ''' on cancel, so the whitespace check treats cancel the same as a blank entry. A name that
        ''' ends up unchanged returns before any designer change is started.
        ''' </summary>
        Private Sub RenameSelectedLayer()
            If _canvas Is Nothing OrElse
               _canvas.SelectedElements.Count <> 1 Then
                Return
            End If

            Dim element As LabelElement = _canvas.SelectedElements(0)

            If element Is Nothing Then
                Return
            End If

            Dim newName As String = InputBox(
                "Layer name:",
                "Rename Layer",
                ElementCaption(element))

            If newName Is Nothing Then
                Return
            End If

            newName = newName.Trim()

            If String.IsNullOrWhiteSpace(newName) Then
                Return
            End If

            Dim uniqueName As String =
                MakeUniqueElementNameForElement(newName, element)

            If element.Name = uniqueName Then
                Return
            End If

            BeginDesignerChange()

            element.Name = uniqueName

            AfterTemplateMutated(True)
        End Sub

#End Region

#Region "Copy / paste / duplicate"

        ''' <summary>
        ''' The clipboard is a list held by the form, not the system clipboard. It stores clones
        ''' with no offset rather than the selected instances themselves. An empty selection clears
        ''' it.
        ''' </summary>
        Private Sub CopySelectedElements()
            _clipboardElements.Clear()

            For Each element As LabelElement In _canvas.SelectedElements
                _clipboardElements.Add(CloneElement(element, 0D, False))
            Next

            UpdateUiState()
        End Sub

        ''' <summary>
        ''' Each paste clones the stored elements again with a 2 mm offset, so repeated pastes add
        ''' new objects and leave the clipboard contents unchanged. The pasted clones are appended
        ''' at the front and become the selection.
        ''' </summary>
        Private Sub PasteClipboardElements()
            If _clipboardElements.Count = 0 OrElse _template Is Nothing Then
                Return
            End If

            If _template.Elements Is Nothing Then
                _template.Elements = New List(Of LabelElement)()
            End If

            BeginDesignerChange()

            Dim pasted As New List(Of LabelElement)()

            For Each source As LabelElement In _clipboardElements
                Dim clone As LabelElement = CloneElement(source, 2D, True)

                ClampElementToPage(clone)

                _template.Elements.Add(clone)
                pasted.Add(clone)
            Next

            _canvas.SelectElements(pasted)

            AfterTemplateMutated(True)
        End Sub

        ''' <summary>
        ''' Follows the same clone, clamp and append steps as paste, but takes its sources directly
        ''' from the current selection and leaves the clipboard unchanged.
        ''' </summary>
        Private Sub DuplicateSelectedElements()
            Dim selected As List(Of LabelElement) = _canvas.SelectedElements

            If selected.Count = 0 OrElse _template Is Nothing Then
                Return
            End If

            If _template.Elements Is Nothing Then
                _template.Elements = New List(Of LabelElement)()
            End If

            BeginDesignerChange()

            Dim duplicated As New List(Of LabelElement)()

            For Each source As LabelElement In selected
                Dim clone As LabelElement = CloneElement(source, 2D, True)

                ClampElementToPage(clone)

                _template.Elements.Add(clone)
                duplicated.Add(clone)
            Next

            _canvas.SelectElements(duplicated)

            AfterTemplateMutated(True)
        End Sub

#End Region

#Region "Lock / hide"

        ''' <summary>
        ''' Locks every selected element if any of them is unlocked, and unlocks them all only when
        ''' all are already locked. A mixed selection therefore becomes fully locked.
        ''' </summary>
        Private Sub ToggleSelectedLocked()
            Dim selected As List(Of LabelElement) = _canvas.SelectedElements

            If selected.Count = 0 Then
                Return
            End If

            Dim makeLocked As Boolean = selected.Any(
                Function(element) element IsNot Nothing AndAlso Not element.Locked)

            BeginDesignerChange()

            For Each element As LabelElement In selected
                If element Is Nothing Then Continue For

                element.Locked = makeLocked
            Next

            AfterTemplateMutated(True)
        End Sub

        ''' <summary>
        ''' Uses the same any-hidden rule as locking: one hidden element makes the whole selection
        ''' visible, and the whole selection is hidden only when all of it is visible.
        ''' </summary>
        Private Sub ToggleSelectedVisible()
            Dim selected As List(Of LabelElement) = _canvas.SelectedElements

            If selected.Count = 0 Then
                Return
            End If

            Dim makeVisible As Boolean = selected.Any(
                Function(element) element IsNot Nothing AndAlso Not element.Visible)

            BeginDesignerChange()

            For Each element As LabelElement In selected
                If element Is Nothing Then Continue For

                element.Visible = makeVisible
            Next

            AfterTemplateMutated(True)
        End Sub

#End Region

#Region "Align / arrange"

        ''' <summary>
        ''' Acts only on unlocked selected elements and needs at least two of them. The bounding box
        ''' is computed once from the starting positions, before any element moves.
        ''' </summary>
        Private Sub AlignSelectedElements(command As ArrangeCommand)
            Dim elements As List(Of LabelElement) = GetUnlockedSelection()

            If elements.Count < 2 Then
                Return
            End If

            BeginDesignerChange()

            Dim leftMm As Decimal = elements.Min(
                Function(element) element.Xmm)

            Dim topMm As Decimal = elements.Min(
                Function(element) element.Ymm)

            Dim rightMm As Decimal = elements.Max(
                Function(element) element.Xmm + element.WidthMm)

            Dim bottomMm As Decimal = elements.Max(
                Function(element) element.Ymm + element.HeightMm)

            ' Example: elements at X=2 with width 10 and at X=20 with width 6 give left 2, right
            ' 26 and centre 14. Horizontal centring then moves them to X=9 and X=11.
            Dim centreX As Decimal = (leftMm + rightMm) / 2D
            Dim centreY As Decimal = (topMm + bottomMm) / 2D

            ' The size reference is the canvas's primary selected element, which may be a locked
            ' element outside the aligned list. When there is none, the first unlocked element is
            ' used.
            Dim reference As LabelElement =
                If(_canvas.SelectedElement, elements(0))

            For Each element As LabelElement In elements
                Select Case command
                    Case ArrangeCommand.AlignLeft
                        element.Xmm = leftMm

                    Case ArrangeCommand.AlignRight
                        element.Xmm = rightMm - element.WidthMm

                    Case ArrangeCommand.AlignTop
                        element.Ymm = topMm

                    Case ArrangeCommand.AlignBottom
                        element.Ymm = bottomMm - element.HeightMm

                    Case ArrangeCommand.AlignHorizontalCenter
                        element.Xmm = centreX - element.WidthMm / 2D

                    Case ArrangeCommand.AlignVerticalCenter
                        element.Ymm = centreY - element.HeightMm / 2D

                    Case ArrangeCommand.SameWidth
                        element.WidthMm = reference.WidthMm

                    Case ArrangeCommand.SameHeight
                        element.HeightMm = reference.HeightMm
                End Select

                ' Rounding and then clamping run per element after each command, so an element
                ' pushed past the page edge can end slightly away from the aligned value.
                RoundElementBounds(element)
                ClampElementToPage(element)
            Next

            AfterTemplateMutated(True)
        End Sub

#End Region

    End Class

End Namespace
