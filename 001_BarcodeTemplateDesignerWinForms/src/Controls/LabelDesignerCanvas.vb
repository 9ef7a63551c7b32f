' Provides an interactive WinForms design surface for a label template: on each paint it renders
' the whole page to a bitmap through the label renderer, scales it by the zoom factor, and draws a
' millimetre grid, element outlines, names and resize handles over it. Mouse and keyboard input go
' through hit testing, which either changes the selection or starts a move or resize. A drag
' snapshots each affected element's bounds and recomputes positions from that snapshot plus the
' mouse offset on every move. Element geometry stays in millimetres and is converted to screen
' pixels through the page DPI, the zoom factor and the scroll-adjusted page origin. The host
' learns of edits only through events: EditStarting before a drag or nudge, ElementChanged after
' geometry changes, SelectedElementChanged for selection, and DeleteSelectedRequested for Delete,
' which the canvas raises without removing anything itself.
Imports System.Drawing.Drawing2D
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Rendering

Namespace Controls
Public Class LabelDesignerCanvas
    Inherits UserControl

    ''' <summary>
    ''' Screen-pixel margin between the control's top-left corner and the page; it is used by both
    ''' the page origin and the scroll area, so changing it shifts both together.
    ''' </summary>
    Private Const CanvasPadding As Integer = 24
    ''' <summary>
    ''' Side length in pixels of each square resize handle, centred on a corner or edge midpoint of
    ''' the primary element.
    ''' </summary>
    Private Const ResizeHandleSize As Integer = 7
    ''' <summary>
    ''' Smallest pixel distance from a line or an unfilled rectangle border that still counts as a
    ''' hit, so thin strokes stay clickable at low zoom.
    ''' </summary>
    Private Const MinimumHitTolerancePixels As Integer = 6

    ''' <summary>
    ''' Smallest width or height a resize may leave on a non-line element; lines are allowed a zero
    ''' extent on one axis.
    ''' </summary>
    Private Const MinimumElementSizeMm As Decimal = 0.5D

    ''' <summary>
    ''' The renderer produces a fresh page bitmap on every paint; OnPaint disposes it after drawing.
    ''' </summary>
    Private ReadOnly _renderer As ILabelRenderer = New BitmapLabelRenderer()
    ''' <summary>
    ''' Ordered selection, with index 0 as the primary element that SelectedElement returns, that
    ''' gets resize handles and that is drawn in blue.
    ''' </summary>
    Private ReadOnly _selectedElements As New List(Of LabelElement)()
    ''' <summary>
    ''' Snapshot of element bounds taken when a drag starts; every mouse move recomputes positions
    ''' from these values, so rounding and snapping never accumulate across moves.
    ''' </summary>
    Private ReadOnly _dragStartBounds As New List(Of ElementBoundsState)()

    Private _template As LabelTemplate
    Private _sampleData As LabelData = New LabelData()
    Private _dragging As Boolean
    Private _dragMode As DesignerDragMode = DesignerDragMode.None
    Private _dragStartMouse As Point
    Private _zoom As Single = 2.0F
    Private _gridVisible As Boolean = True
    Private _snapToGrid As Boolean = True
    Private _gridSizeMm As Decimal = 1D
    Private _showElementNames As Boolean = True
    ''' <summary>
    ''' While set, NotifyElementChanged only records a pending change, so a group move raises a
    ''' single ElementChanged from EndBatchUpdate.
    ''' </summary>
    Private _batchingChanges As Boolean
    Private _pendingBatchedChange As Boolean

    ''' <summary>
    ''' Raised whenever the selection list changes, including when it is emptied by loading another
    ''' template.
    ''' </summary>
    Public Event SelectedElementChanged As EventHandler
    Public Event ElementChanged As EventHandler
    Public Event DeleteSelectedRequested As EventHandler
    ''' <summary>
    ''' Raised before a drag begins or before an arrow-key nudge, while no element has been changed
    ''' yet.
    ''' </summary>
    Public Event EditStarting As EventHandler
    Public Event ZoomChanged As EventHandler

    Public Sub New()
        ' Double buffering avoids flicker, because each paint redraws the full page bitmap and all
        ' overlays.
        DoubleBuffered = True
        BackColor = Color.FromArgb(240, 240, 240)
        AutoScroll = True
        TabStop = True
        ' Selectable lets the control take focus and receive key presses; ResizeRedraw repaints
        ' the whole control on resize.
        SetStyle(ControlStyles.Selectable Or ControlStyles.ResizeRedraw, True)

        UpdateAutoScrollArea()
    End Sub

    Public Property Template As LabelTemplate
        Get
            Return _template
        End Get
        Set(value As LabelTemplate)
            ' Selected elements belong to the old template, so the selection is cleared, which
            ' raises SelectedElementChanged only if something had been selected.
            _template = value
            ClearSelectionInternal(raiseChanged:=True)
            UpdateAutoScrollArea()
            Invalidate()
        End Set
    End Property

    Public Property SampleData As LabelData
        Get
            Return _sampleData
        End Get
        Set(value As LabelData)
            ' A null value is replaced by an empty LabelData, so the renderer always receives a
            ' data object.
            _sampleData = If(value, New LabelData())
            Invalidate()
        End Set
    End Property

    Public Property SelectedElement As LabelElement
        Get
            Return If(_selectedElements.Count = 0, Nothing, _selectedElements(0))
        End Get
        Set(value As LabelElement)
            SelectSingleElement(value)
        End Set
    End Property

    Public ReadOnly Property SelectedElements As List(Of LabelElement)
        Get
            ' Returns a copy, so callers cannot add or remove items from the canvas's selection
            ' list directly.
            Return New List(Of LabelElement)(_selectedElements)
        End Get
    End Property

    Public ReadOnly Property SelectionCount As Integer
        Get
            Return _selectedElements.Count
        End Get
    End Property

    Public Property Zoom As Single
        Get
            Return _zoom
        End Get
        Set(value As Single)
            ' Clamps zoom to the range 0.25 to 8. For example, a requested 10 becomes 8.
            Dim clamped As Single = value
            If clamped < 0.25F Then clamped = 0.25F
            If clamped > 8.0F Then clamped = 8.0F

            ' Changes smaller than 0.001 are ignored, so setting almost the same value raises no
            ' ZoomChanged and triggers no repaint.
            If Math.Abs(_zoom - clamped) > 0.001F Then
                _zoom = clamped
                ' The scroll area depends on the zoom, so it must be recomputed before the
                ' repaint.
                UpdateAutoScrollArea()
                RaiseEvent ZoomChanged(Me, EventArgs.Empty)
                Invalidate()
            End If
        End Set
    End Property

    Public Property GridVisible As Boolean
        Get
            Return _gridVisible
        End Get
        Set(value As Boolean)
            If _gridVisible <> value Then
                _gridVisible = value
                Invalidate()
            End If
        End Set
    End Property

    Public Property SnapToGrid As Boolean
        Get
            Return _snapToGrid
        End Get
        Set(value As Boolean)
            ' No repaint is needed, because snapping only affects later drags and not what is
            ' drawn.
            _snapToGrid = value
        End Set
    End Property

    Public Property GridSizeMm As Decimal
        Get
            Return _gridSizeMm
        End Get
        Set(value As Decimal)
            ' Zero or negative sizes fall back to 1 mm, which keeps SnapMm and the grid loops from
            ' dividing by zero or never ending.
            If value <= 0D Then value = 1D
            If _gridSizeMm <> value Then
                _gridSizeMm = value
                Invalidate()
            End If
        End Set
    End Property

    Public Property ShowElementNames As Boolean
        Get
            Return _showElementNames
        End Get
        Set(value As Boolean)
            If _showElementNames <> value Then
                _showElementNames = value
                Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Called after the template's elements or page were changed elsewhere: it drops selected
    ''' elements that are no longer in the template, then resizes the scroll area and repaints.
    ''' </summary>
    Public Sub RefreshTemplateLayout()
        RemoveMissingSelectedElements()
        UpdateAutoScrollArea()
        Invalidate()
    End Sub

    Public Function IsElementSelected(element As LabelElement) As Boolean
        Return element IsNot Nothing AndAlso _selectedElements.Contains(element)
    End Function

    Public Sub ClearSelection()
        ClearSelectionInternal(raiseChanged:=True)
    End Sub

    Public Sub SelectSingleElement(element As LabelElement)
        ' An element that is not part of the current template is treated as Nothing, which clears
        ' the selection.
        If element IsNot Nothing AndAlso Not ElementBelongsToTemplate(element) Then
            element = Nothing
        End If

        ' Returns early if the element is already the only selection, so repeated calls raise no
        ' duplicate events.
        If _selectedElements.Count = 1 AndAlso ReferenceEquals(_selectedElements(0), element) Then
            Return
        End If

        _selectedElements.Clear()
        If element IsNot Nothing Then
            _selectedElements.Add(element)
        End If

        RaiseSelectionChanged()
    End Sub

    ''' <summary>
    ''' Builds the new selection in input order, skipping nulls, elements from other templates and
    ''' duplicates, so the first valid element becomes primary.
    ''' </summary>
    Public Sub SelectElements(elements As IEnumerable(Of LabelElement))
        Dim newSelection As New List(Of LabelElement)()

        If elements IsNot Nothing Then
            For Each element As LabelElement In elements
                If element Is Nothing Then Continue For
                If Not ElementBelongsToTemplate(element) Then Continue For
                If newSelection.Contains(element) Then Continue For

                newSelection.Add(element)
            Next
        End If

        ' SameSelection also compares order, so reordering the same elements still counts as a
        ' change, because it changes the primary element.
        If SameSelection(newSelection) Then
            Return
        End If

        _selectedElements.Clear()
        _selectedElements.AddRange(newSelection)
        RaiseSelectionChanged()
    End Sub

    Public Sub SelectAllElements()
        If _template Is Nothing OrElse _template.Elements Is Nothing Then
            ClearSelection()
            Return
        End If

        ' Selects only visible elements, because hidden ones cannot be drawn, hit or moved.
        SelectElements(_template.Elements.Where(Function(element) element IsNot Nothing AndAlso element.Visible))
    End Sub

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        UpdateAutoScrollArea()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)

        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
        ' Nearest-neighbour scaling keeps the rendered pixels as hard-edged blocks when zoomed,
        ' instead of blurring them.
        e.Graphics.InterpolationMode = InterpolationMode.NearestNeighbor
        e.Graphics.PixelOffsetMode = PixelOffsetMode.Half

        If _template Is Nothing Then
            TextRenderer.DrawText(e.Graphics, "No template loaded.", Font, New Point(20, 20), Color.Black)
            Return
        End If

        Try
            ' The page is rendered afresh on each paint at its own pixel size; GetPageRectangle
            ' then scales it by the zoom.
            Using pageBitmap As Bitmap = _renderer.Render(_template, _sampleData)
                Dim target As Rectangle = GetPageRectangle(pageBitmap.Width, pageBitmap.Height)
                ' The shadow and border are drawn before the bitmap, so the page image covers all
                ' but the offset edge of the shadow.
                DrawPageChrome(e.Graphics, target)
                e.Graphics.DrawImage(pageBitmap, target)

                ' The grid and the outlines are drawn after the page image, so they appear on top
                ' of the rendered content.
                DrawGrid(e.Graphics, target)
                DrawElementOutlines(e.Graphics)
            End Using
        Catch ex As Exception
            ' A render exception is shown as red text instead of escaping OnPaint, so the designer
            ' stays usable while a template is invalid.
            TextRenderer.DrawText(e.Graphics, ex.Message, Font, New Rectangle(20, 20, Width - 40, Height - 40), Color.Red)
        End Try
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)

        If e.Button <> MouseButtons.Left Then Return
        If _template Is Nothing OrElse _template.Elements Is Nothing Then Return

        ' Takes focus so that the arrow keys, Delete and Ctrl+A reach OnKeyDown afterwards.
        Focus()

        ' Resize handles are tested before elements, because a handle can sit over a neighbouring
        ' element or just outside the primary element's own rectangle.
        Dim handleHit As DesignerDragMode = HitTestHandle(e.Location)
        If handleHit <> DesignerDragMode.None AndAlso SelectedElement IsNot Nothing AndAlso Not SelectedElement.Locked Then
            BeginDrag(handleHit, e.Location, SelectedElement)
            Return
        End If

        Dim hit As LabelElement = HitTest(e.Location)
        ' Either Ctrl or Shift makes a click toggle the element in or out of the selection,
        ' instead of replacing the selection.
        Dim additiveSelection As Boolean = (Control.ModifierKeys And Keys.Control) = Keys.Control OrElse
                                           (Control.ModifierKeys And Keys.Shift) = Keys.Shift

        If hit Is Nothing Then
            ' A plain click on empty canvas clears the selection; a modified click there leaves it
            ' alone.
            If Not additiveSelection Then
                ClearSelection()
            End If

            Return
        End If

        If additiveSelection Then
            ToggleElementSelection(hit)
            Return
        End If

        ' Clicking an element that is already selected keeps the whole selection, so the following
        ' drag moves the group rather than only that element.
        If Not IsElementSelected(hit) Then
            SelectSingleElement(hit)
        End If

        If Not hit.Locked Then
            BeginDrag(DesignerDragMode.Move, e.Location, hit)
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)

        ' A drag runs only if BeginDrag captured at least one element; otherwise the mouse only
        ' updates the hover cursor.
        If _dragging AndAlso _dragStartBounds.Count > 0 AndAlso _template IsNot Nothing Then
            ApplyDrag(e.Location)
            Return
        End If

        UpdateHoverCursor(e.Location)
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        MyBase.OnMouseUp(e)

        If _dragging Then
            _dragging = False
            _dragMode = DesignerDragMode.None
            ' Clearing the snapshot ends the drag; the element positions it produced remain.
            _dragStartBounds.Clear()
            Cursor = Cursors.Default
            UpdateHoverCursor(e.Location)
        End If
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        MyBase.OnMouseLeave(e)
        ' During a drag the drag cursor is kept even if the pointer leaves the control.
        If Not _dragging Then
            Cursor = Cursors.Default
        End If
    End Sub

    Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
        ' Ctrl plus wheel zooms in 10 percent steps instead of scrolling. For example, zoom 2.0
        ' goes to 2.2 and then back to 1.98, not to exactly 2.0.
        If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
            If e.Delta > 0 Then
                Zoom *= 1.1F
            ElseIf e.Delta < 0 Then
                Zoom *= 0.9F
            End If
        Else
            MyBase.OnMouseWheel(e)
        End If
    End Sub

    Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
        ' Arrow keys and Delete are normally used by the form for focus navigation; marking them
        ' as input keys makes OnKeyDown receive them.
        Select Case keyData And Keys.KeyCode
            Case Keys.Left, Keys.Up, Keys.Right, Keys.Down, Keys.Delete
                Return True
            Case Else
                Return MyBase.IsInputKey(keyData)
        End Select
    End Function

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        MyBase.OnKeyDown(e)

        If e.Control AndAlso e.KeyCode = Keys.A Then
            SelectAllElements()
            e.Handled = True
            Return
        End If

        If SelectionCount = 0 Then Return

        If e.KeyCode = Keys.Delete Then
            ' The canvas only asks for deletion; the host is expected to remove the elements and
            ' then call RefreshTemplateLayout.
            RaiseEvent DeleteSelectedRequested(Me, EventArgs.Empty)
            e.Handled = True
            Return
        End If

        ' Hidden and locked selected elements stay selected but are not moved.
        Dim movable As List(Of LabelElement) = _selectedElements.
            Where(Function(element) element IsNot Nothing AndAlso element.Visible AndAlso Not element.Locked).
            ToList()

        If movable.Count = 0 Then Return

        ' Shift moves by 5 mm, Ctrl by 0.1 mm, and a plain arrow by one grid step of at least 0.1
        ' mm. Shift wins when both Shift and Ctrl are held.
        Dim [step] As Decimal
        If e.Shift Then
            [step] = 5D
        ElseIf e.Control Then
            [step] = 0.1D
        Else
            [step] = Math.Max(0.1D, GridSizeMm)
        End If

        Dim dx As Decimal = 0D
        Dim dy As Decimal = 0D
        Select Case e.KeyCode
            Case Keys.Left
                dx = -[step]
            Case Keys.Right
                dx = [step]
            Case Keys.Up
                dy = -[step]
            Case Keys.Down
                dy = [step]
            Case Else
                Return
        End Select

        RaiseEvent EditStarting(Me, EventArgs.Empty)
        ' Keyboard nudges never snap, so Ctrl plus an arrow can place an element between grid
        ' lines.
        MoveElementsBy(movable, dx, dy, snap:=False)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Captures the starting bounds of everything the drag will change and the mouse position, then
    ''' switches into drag mode. Nothing is captured, and no EditStarting is raised, when every
    ''' candidate is hidden or locked.
    ''' </summary>
    Private Sub BeginDrag(mode As DesignerDragMode, mouseLocation As Point, element As LabelElement)
        _dragStartBounds.Clear()

        If mode = DesignerDragMode.Move Then
            ' Moving an element that belongs to the selection drags the whole selection; an
            ' element outside it is dragged alone.
            Dim elementsToMove As IEnumerable(Of LabelElement) =
                If(IsElementSelected(element), _selectedElements, New LabelElement() {element})

            For Each candidate As LabelElement In elementsToMove
                If candidate Is Nothing Then Continue For
                If Not candidate.Visible OrElse candidate.Locked Then Continue For

                _dragStartBounds.Add(CreateBoundsState(candidate))
            Next
        ElseIf element IsNot Nothing AndAlso Not element.Locked Then
            _dragStartBounds.Add(CreateBoundsState(element))
        End If

        If _dragStartBounds.Count = 0 Then Return

        RaiseEvent EditStarting(Me, EventArgs.Empty)

        _dragging = True
        _dragMode = mode
        _dragStartMouse = mouseLocation
        Cursor = CursorForDragMode(mode)
    End Sub

    ''' <summary>
    ''' Converts the total mouse offset since the drag started into millimetres and applies it to
    ''' the snapshot bounds, so each move recomputes the full displacement rather than adding
    ''' increments.
    ''' </summary>
    Private Sub ApplyDrag(mouseLocation As Point)
        Dim dpi As Integer = Math.Max(1, _template.Page.Dpi)
        Dim rawDxMm As Decimal = ScreenPixelsToMm(mouseLocation.X - _dragStartMouse.X, dpi)
        Dim rawDyMm As Decimal = ScreenPixelsToMm(mouseLocation.Y - _dragStartMouse.Y, dpi)

        If _dragMode = DesignerDragMode.Move Then
            ApplyGroupMoveFromDrag(rawDxMm, rawDyMm, snap:=True)
            Return
        End If

        ' For a resize, handles on the north or west side move that edge and keep the opposite
        ' edge fixed by deriving the size from it. Handles on the south or east side change only
        ' the size.
        Dim start As ElementBoundsState = _dragStartBounds(0)
        Dim x As Decimal = start.Xmm
        Dim y As Decimal = start.Ymm
        Dim newWidth As Decimal = start.WidthMm
        Dim newHeight As Decimal = start.HeightMm

        Dim rightEdge As Decimal = start.Xmm + start.WidthMm
        Dim bottomEdge As Decimal = start.Ymm + start.HeightMm

        Select Case _dragMode
            Case DesignerDragMode.ResizeNorthWest
                x = start.Xmm + rawDxMm
                y = start.Ymm + rawDyMm
                newWidth = rightEdge - x
                newHeight = bottomEdge - y
            Case DesignerDragMode.ResizeNorth
                y = start.Ymm + rawDyMm
                newHeight = bottomEdge - y
            Case DesignerDragMode.ResizeNorthEast
                y = start.Ymm + rawDyMm
                newWidth = start.WidthMm + rawDxMm
                newHeight = bottomEdge - y
            Case DesignerDragMode.ResizeEast
                newWidth = start.WidthMm + rawDxMm
            Case DesignerDragMode.ResizeSouthEast
                newWidth = start.WidthMm + rawDxMm
                newHeight = start.HeightMm + rawDyMm
            Case DesignerDragMode.ResizeSouth
                newHeight = start.HeightMm + rawDyMm
            Case DesignerDragMode.ResizeSouthWest
                x = start.Xmm + rawDxMm
                ' Example: starting at X 10 with width 20 (right edge 30), dragging the west
                ' handle 25 mm right gives x 35 and width -5. ApplyElementBounds then raises the
                ' width to 0.5 mm, so the element does not flip over its fixed edge.
                newWidth = rightEdge - x
                newHeight = start.HeightMm + rawDyMm
            Case DesignerDragMode.ResizeWest
                x = start.Xmm + rawDxMm
                newWidth = rightEdge - x
        End Select

        ApplyElementBounds(start.Element, x, y, newWidth, newHeight, snap:=True)
    End Sub

    ''' <summary>
    ''' Takes a fresh snapshot of the given elements, skipping null, hidden and locked ones, and
    ''' shifts them all by the same offset.
    ''' </summary>
    Private Sub MoveElementsBy(elements As IEnumerable(Of LabelElement), dxMm As Decimal, dyMm As Decimal, snap As Boolean)
        Dim states As New List(Of ElementBoundsState)()
        For Each element As LabelElement In elements
            If element Is Nothing OrElse Not element.Visible OrElse element.Locked Then Continue For
            states.Add(CreateBoundsState(element))
        Next

        ApplyGroupMove(states, dxMm, dyMm, snap)
    End Sub

    Private Sub ApplyGroupMoveFromDrag(dxMm As Decimal, dyMm As Decimal, snap As Boolean)
        ApplyGroupMove(_dragStartBounds, dxMm, dyMm, snap)
    End Sub

    ''' <summary>
    ''' Moves a group rigidly: snapping and clamping change one shared offset, so the elements keep
    ''' their distances to each other.
    ''' </summary>
    Private Sub ApplyGroupMove(states As IList(Of ElementBoundsState), dxMm As Decimal, dyMm As Decimal, snap As Boolean)
        If states Is Nothing OrElse states.Count = 0 Then Return

        If snap AndAlso SnapToGrid Then
            ' Snapping aligns the group's leftmost and topmost coordinates to the grid. Example
            ' with a 1 mm grid: minX 2.3 and dx 1.4 gives SnapMm(3.7) = 4, so dx becomes 1.7.
            Dim minX As Decimal = states.Min(Function(item) item.Xmm)
            Dim minY As Decimal = states.Min(Function(item) item.Ymm)
            dxMm = SnapMm(minX + dxMm) - minX
            dyMm = SnapMm(minY + dyMm) - minY
        End If

        ' Without a page, the limits stay at the Decimal extremes, so only the clamp at zero on
        ' the left and top applies.
        Dim pageWidth As Decimal = Decimal.MaxValue
        Dim pageHeight As Decimal = Decimal.MaxValue

        If _template IsNot Nothing AndAlso _template.Page IsNot Nothing Then
            pageWidth = Math.Max(0D, _template.Page.WidthMm)
            pageHeight = Math.Max(0D, _template.Page.HeightMm)
        End If

        Dim minDeltaX As Decimal = Decimal.MinValue
        Dim maxDeltaX As Decimal = Decimal.MaxValue
        Dim minDeltaY As Decimal = Decimal.MinValue
        Dim maxDeltaY As Decimal = Decimal.MaxValue

        ' The allowed offset is the tightest limit over all elements. Example on a 40 mm page:
        ' elements at X 2 width 10 and X 30 width 5 give a range of -2 to 5, so a requested +8
        ' becomes +5.
        For Each start As ElementBoundsState In states
            minDeltaX = Math.Max(minDeltaX, -start.Xmm)
            maxDeltaX = Math.Min(maxDeltaX, pageWidth - (start.Xmm + Math.Max(0D, start.WidthMm)))
            minDeltaY = Math.Max(minDeltaY, -start.Ymm)
            maxDeltaY = Math.Min(maxDeltaY, pageHeight - (start.Ymm + Math.Max(0D, start.HeightMm)))
        Next

        dxMm = Math.Min(maxDeltaX, Math.Max(minDeltaX, dxMm))
        dyMm = Math.Min(maxDeltaY, Math.Max(minDeltaY, dyMm))

        Dim changed As Boolean = False

        ' The Finally block clears the batching flag even if an element setter throws, so later
        ' notifications are not swallowed.
        BeginBatchUpdate()
        Try
            For Each start As ElementBoundsState In states
                ' Each element keeps its own snapshot position plus the shared offset, rounded to
                ' 0.01 mm. An element is only marked changed when its rounded position differs.
                Dim nextX As Decimal = RoundMm(start.Xmm + dxMm)
                Dim nextY As Decimal = RoundMm(start.Ymm + dyMm)

                If start.Element.Xmm <> nextX OrElse start.Element.Ymm <> nextY Then
                    start.Element.Xmm = nextX
                    start.Element.Ymm = nextY
                    changed = True
                End If
            Next
        Finally
            EndBatchUpdate(changed)
        End Try
    End Sub

    ''' <summary>
    ''' Snaps, limits and rounds the requested bounds, then writes them to the element only if they
    ''' differ from its current ones. It returns whether anything changed and raises ElementChanged
    ''' in that case.
    ''' </summary>
    Private Function ApplyElementBounds(element As LabelElement,
                                       x As Decimal,
                                       y As Decimal,
                                       newWidth As Decimal,
                                       newHeight As Decimal,
                                       snap As Boolean) As Boolean
        If element Is Nothing Then Return False

        If snap AndAlso SnapToGrid Then
            x = SnapMm(x)
            y = SnapMm(y)
            newWidth = SnapMm(newWidth)
            newHeight = SnapMm(newHeight)
        End If

        ' Lines may collapse to zero on one axis, giving a horizontal or vertical line; other
        ' elements keep at least 0.5 mm.
        Dim minWidth As Decimal = If(TypeOf element Is LineElement, 0D, MinimumElementSizeMm)
        Dim minHeight As Decimal = If(TypeOf element Is LineElement, 0D, MinimumElementSizeMm)

        newWidth = Math.Max(minWidth, newWidth)
        newHeight = Math.Max(minHeight, newHeight)

        ' A line with both extents zero would be invisible and hard to hit, so it gets a width of
        ' one grid step, or 0.5 mm if that is larger.
        If TypeOf element Is LineElement AndAlso newWidth = 0D AndAlso newHeight = 0D Then
            newWidth = Math.Max(GridSizeMm, MinimumElementSizeMm)
        End If

        If _template IsNot Nothing AndAlso _template.Page IsNot Nothing Then
            Dim pageWidth As Decimal = Math.Max(0D, _template.Page.WidthMm)
            Dim pageHeight As Decimal = Math.Max(0D, _template.Page.HeightMm)

            ' An origin past the left or top page edge is moved to 0, and the size shrinks by the
            ' overshoot, so the right or bottom edge stays where it was.
            If x < 0D Then
                newWidth += x
                x = 0D
            End If

            If y < 0D Then
                newHeight += y
                y = 0D
            End If

            If x > pageWidth Then x = pageWidth
            If y > pageHeight Then y = pageHeight

            If x + newWidth > pageWidth Then newWidth = pageWidth - x
            If y + newHeight > pageHeight Then newHeight = pageHeight - y
        End If

        ' The minimum size is applied again because the page clipping above can shrink the size
        ' below it. The second page pass then caps the size at the page and moves the origin back
        ' inside. Example on a 50 mm page: x 49.8, width 0.1 becomes width 0.5, is clipped to 0.2,
        ' raised to 0.5 again, and ends as x 49.5.
        newWidth = Math.Max(minWidth, newWidth)
        newHeight = Math.Max(minHeight, newHeight)

        If _template IsNot Nothing AndAlso _template.Page IsNot Nothing Then
            Dim pageWidth As Decimal = Math.Max(0D, _template.Page.WidthMm)
            Dim pageHeight As Decimal = Math.Max(0D, _template.Page.HeightMm)

            If newWidth > pageWidth Then newWidth = pageWidth
            If newHeight > pageHeight Then newHeight = pageHeight

            If x + newWidth > pageWidth Then x = Math.Max(0D, pageWidth - newWidth)
            If y + newHeight > pageHeight Then y = Math.Max(0D, pageHeight - newHeight)
        End If

        ' Values are rounded to two decimals only after all limits are applied, so the comparison
        ' below sees the final stored values.
        x = RoundMm(Math.Max(0D, x))
        y = RoundMm(Math.Max(0D, y))
        newWidth = RoundMm(newWidth)
        newHeight = RoundMm(newHeight)

        If element.Xmm <> x OrElse element.Ymm <> y OrElse element.WidthMm <> newWidth OrElse element.HeightMm <> newHeight Then
            element.Xmm = x
            element.Ymm = y
            element.WidthMm = newWidth
            element.HeightMm = newHeight
            NotifyElementChanged()
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Opens a batch: pending changes start cleared, so only notifications made inside this batch
    ''' count.
    ''' </summary>
    Private Sub BeginBatchUpdate()
        _batchingChanges = True
        _pendingBatchedChange = False
    End Sub

    ''' <summary>
    ''' Closes the batch and raises ElementChanged once if the caller reports a change or a
    ''' notification arrived during the batch.
    ''' </summary>
    Private Sub EndBatchUpdate(changed As Boolean)
        _batchingChanges = False

        If changed OrElse _pendingBatchedChange Then
            NotifyElementChanged()
        End If

        _pendingBatchedChange = False
    End Sub

    ''' <summary>
    ''' Inside a batch the change is only recorded; otherwise the event fires and the control
    ''' repaints right away.
    ''' </summary>
    Private Sub NotifyElementChanged()
        If _batchingChanges Then
            _pendingBatchedChange = True
            Return
        End If

        RaiseEvent ElementChanged(Me, EventArgs.Empty)
        Invalidate()
    End Sub

    Private Sub DrawPageChrome(g As Graphics, target As Rectangle)
        Dim shadow As Rectangle = target
        ' The shadow is the page rectangle shifted 4 pixels right and down with a semi-transparent
        ' black fill.
        shadow.Offset(4, 4)

        Using shadowBrush As New SolidBrush(Color.FromArgb(50, Color.Black))
            g.FillRectangle(shadowBrush, shadow)
        End Using

        Using borderPen As New Pen(Color.FromArgb(160, 160, 160))
            g.DrawRectangle(borderPen, target)
        End Using
    End Sub

    ''' <summary>
    ''' Draws grid lines from one grid step inward, stopping before the page size, so no line is
    ''' drawn on the page edges, where the border already sits. Example: a 1 mm grid on a 50 mm wide
    ''' page gives 49 vertical lines.
    ''' </summary>
    Private Sub DrawGrid(g As Graphics, target As Rectangle)
        If Not GridVisible OrElse _template Is Nothing OrElse _template.Page Is Nothing OrElse GridSizeMm <= 0D Then
            Return
        End If

        Dim dpi As Integer = Math.Max(1, _template.Page.Dpi)

        Using gridPen As New Pen(Color.FromArgb(45, 30, 144, 255))
            Dim x As Decimal = GridSizeMm
            While x < _template.Page.WidthMm
                ' Each line's position is its millimetre offset converted through the page DPI and
                ' scaled by the zoom, measured from the page rectangle's left or top.
                Dim px As Integer = target.Left + CInt(Math.Round(UnitConverter.MmToPixels(x, dpi) * Zoom))
                g.DrawLine(gridPen, px, target.Top, px, target.Bottom)
                x += GridSizeMm
            End While

            Dim y As Decimal = GridSizeMm
            While y < _template.Page.HeightMm
                Dim py As Integer = target.Top + CInt(Math.Round(UnitConverter.MmToPixels(y, dpi) * Zoom))
                g.DrawLine(gridPen, target.Left, py, target.Right, py)
                y += GridSizeMm
            End While
        End Using
    End Sub

    ''' <summary>
    ''' Outlines every visible element in list order. Colour and style mark its state, the primary
    ''' selection also gets resize handles, and with more than one selected element a dotted box
    ''' surrounds the union of all selected ones.
    ''' </summary>
    Private Sub DrawElementOutlines(g As Graphics)
        If _template Is Nothing OrElse _template.Elements Is Nothing Then Return

        Dim groupBounds As Rectangle = Rectangle.Empty

        For Each element As LabelElement In _template.Elements
            If element Is Nothing OrElse Not element.Visible Then Continue For

            Dim rect As Rectangle = GetScaledElementRect(element)
            Dim selected As Boolean = IsElementSelected(element)
            Dim primary As Boolean = ReferenceEquals(element, SelectedElement)

            ' Blue marks the primary element, purple any other selected element, orange a locked
            ' unselected one and gray the rest. Selected elements get a solid 2-pixel pen, all
            ' others a dashed 1-pixel pen.
            Dim outlineColor As Color =
                If(primary, Color.DodgerBlue,
                If(selected, Color.MediumPurple,
                If(element.Locked, Color.DarkOrange, Color.Gray)))

            Using outlinePen As New Pen(outlineColor, If(selected, 2.0F, 1.0F))
                outlinePen.DashStyle = If(selected, DashStyle.Solid, DashStyle.Dash)
                g.DrawRectangle(outlinePen, rect)
            End Using

            If selected Then
                ' The first selected rectangle starts the union, because a union with
                ' Rectangle.Empty would also take in the point (0,0).
                If groupBounds = Rectangle.Empty Then
                    groupBounds = rect
                Else
                    groupBounds = Rectangle.Union(groupBounds, rect)
                End If
            End If

            If ShowElementNames AndAlso Not String.IsNullOrWhiteSpace(element.Name) Then
                ' The name is drawn inside the outline's top-left corner in a box 16 pixels tall
                ' and at least 20 pixels wide, and is cut off with an ellipsis if it is longer.
                Dim nameRect As New Rectangle(rect.Left + 2, rect.Top + 2, Math.Max(20, rect.Width - 4), 16)
                TextRenderer.DrawText(g, element.Name, Font, nameRect, outlineColor, TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPadding)
            End If

            ' Locked primary elements get no handles, which matches HitTestHandle refusing to
            ' resize them.
            If primary AndAlso Not element.Locked Then
                DrawResizeHandles(g, rect)
            End If
        Next

        If SelectionCount > 1 AndAlso groupBounds <> Rectangle.Empty Then
            Using groupPen As New Pen(Color.DodgerBlue, 1.0F)
                groupPen.DashStyle = DashStyle.Dot
                groupBounds.Inflate(4, 4)
                g.DrawRectangle(groupPen, groupBounds)
            End Using
        End If
    End Sub

    Private Sub DrawResizeHandles(g As Graphics, r As Rectangle)
        Using handleBrush As New SolidBrush(Color.White),
              handlePen As New Pen(Color.DodgerBlue)

            For Each handleRect As Rectangle In GetHandleRects(r)
                g.FillRectangle(handleBrush, handleRect)
                g.DrawRectangle(handlePen, handleRect)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Walks the element list from the end, so where elements overlap, the one later in the list is
    ''' hit first. Hidden elements are never hit.
    ''' </summary>
    Private Function HitTest(screenPoint As Point) As LabelElement
        If _template Is Nothing OrElse _template.Elements Is Nothing Then
            Return Nothing
        End If

        For index As Integer = _template.Elements.Count - 1 To 0 Step -1
            Dim element As LabelElement = _template.Elements(index)
            If element Is Nothing Then Continue For
            If Not element.Visible Then Continue For
            If ElementContainsPoint(element, screenPoint) Then
                Return element
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Hit shapes differ by element type: lines use distance to the line, rectangles with no fill
    ''' colour only respond on their border band, and everything else uses its full scaled
    ''' rectangle.
    ''' </summary>
    Private Function ElementContainsPoint(element As LabelElement, screenPoint As Point) As Boolean
        If element Is Nothing Then Return False

        Dim r As Rectangle = GetScaledElementRect(element)
        ' GetScaledElementRect returns Rectangle.Empty when there is no page; that is treated as a
        ' miss.
        If r.IsEmpty Then Return False

        If TypeOf element Is LineElement Then
            Return LineContainsPoint(DirectCast(element, LineElement), r, screenPoint)
        End If

        If TypeOf element Is RectangleElement Then
            Dim rect = DirectCast(element, RectangleElement)
            ' A rectangle without a fill colour can be clicked through its empty interior to reach
            ' elements behind it.
            If String.IsNullOrWhiteSpace(rect.FillColor) Then
                Return RectangleBorderContainsPoint(rect, r, screenPoint)
            End If
        End If

        Return r.Contains(screenPoint)
    End Function

    ''' <summary>
    ''' Treats a band of the given tolerance on both sides of the border as hittable. The tolerance
    ''' is the border thickness times the zoom (zoom counted as at least 1), but never less than 6
    ''' pixels. Example: 5 dots at zoom 2 gives a 10-pixel band.
    ''' </summary>
    Private Function RectangleBorderContainsPoint(element As RectangleElement, r As Rectangle, screenPoint As Point) As Boolean
        Dim borderThickness As Double = CDbl(Math.Max(1, element.BorderThicknessDots)) * CDbl(Math.Max(1.0F, Zoom))
        Dim tolerance As Integer = Math.Max(MinimumHitTolerancePixels, CInt(Math.Round(borderThickness)))

        Dim outer As Rectangle = r
        outer.Inflate(tolerance, tolerance)
        If Not outer.Contains(screenPoint) Then Return False

        Dim inner As Rectangle = r
        inner.Inflate(-tolerance, -tolerance)
        ' When the rectangle is narrower or shorter than twice the tolerance, the inner area
        ' collapses, and the whole rectangle counts as a hit.
        If inner.Width <= 0 OrElse inner.Height <= 0 Then
            Return r.Contains(screenPoint)
        End If

        Return Not inner.Contains(screenPoint)
    End Function

    ''' <summary>
    ''' Tests distance to the diagonal from the top-left to the bottom-right of the line's scaled
    ''' bounds, using a tolerance of the thickness times the zoom, but at least 6 pixels. If that
    ''' misses, the bounds grown by the tolerance (rounded up) are tested instead.
    ''' </summary>
    Private Function LineContainsPoint(element As LineElement, r As Rectangle, screenPoint As Point) As Boolean
        Dim tolerance As Double = Math.Max(CDbl(MinimumHitTolerancePixels), CDbl(Math.Max(1, element.ThicknessDots)) * CDbl(Math.Max(1.0F, Zoom)))

        Dim x1 As Double = r.Left
        Dim y1 As Double = r.Top
        Dim x2 As Double = r.Right
        Dim y2 As Double = r.Bottom

        If DistanceToSegment(screenPoint.X, screenPoint.Y, x1, y1, x2, y2) <= tolerance Then
            Return True
        End If

        Dim inflated As Rectangle = r
        inflated.Inflate(CInt(Math.Ceiling(tolerance)), CInt(Math.Ceiling(tolerance)))
        Return inflated.Contains(screenPoint)
    End Function

    ''' <summary>
    ''' Returns the distance from a point to a line segment by projecting the point onto the segment
    ''' and clamping the projection to the segment's ends. Example: segment (0,0)-(10,0) and point
    ''' (15,3) give t 1.5, clamped to 1, so the distance is about 5.83.
    ''' </summary>
    Private Shared Function DistanceToSegment(px As Double, py As Double, x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
        Dim dx As Double = x2 - x1
        Dim dy As Double = y2 - y1

        ' A segment of near-zero length has no direction, so the distance to its start point is
        ' used, which also avoids dividing by zero.
        If Math.Abs(dx) < 0.0001 AndAlso Math.Abs(dy) < 0.0001 Then
            Return Math.Sqrt((px - x1) * (px - x1) + (py - y1) * (py - y1))
        End If

        Dim t As Double = ((px - x1) * dx + (py - y1) * dy) / (dx * dx + dy * dy)
        t = Math.Max(0.0, Math.Min(1.0, t))

        Dim closestX As Double = x1 + t * dx
        Dim closestY As Double = y1 + t * dy

        Return Math.Sqrt((px - closestX) * (px - closestX) + (py - closestY) * (py - closestY))
    End Function

    ''' <summary>
    ''' Only the primary element has handles, and a hidden or locked primary has none. Handles are
    ''' tested corner and edge in a fixed order, and the first match wins where small rectangles
    ''' make handles overlap.
    ''' </summary>
    Private Function HitTestHandle(screenPoint As Point) As DesignerDragMode
        If SelectedElement Is Nothing OrElse Not SelectedElement.Visible OrElse SelectedElement.Locked Then
            Return DesignerDragMode.None
        End If

        Dim r As Rectangle = GetScaledElementRect(SelectedElement)

        If GetHandleRect(r.Left, r.Top).Contains(screenPoint) Then
            Return DesignerDragMode.ResizeNorthWest
        End If
        If GetHandleRect(r.Left + r.Width \ 2, r.Top).Contains(screenPoint) Then
            Return DesignerDragMode.ResizeNorth
        End If
        If GetHandleRect(r.Right, r.Top).Contains(screenPoint) Then
            Return DesignerDragMode.ResizeNorthEast
        End If
        If GetHandleRect(r.Right, r.Top + r.Height \ 2).Contains(screenPoint) Then
            Return DesignerDragMode.ResizeEast
        End If
        If GetHandleRect(r.Right, r.Bottom).Contains(screenPoint) Then
            Return DesignerDragMode.ResizeSouthEast
        End If
        If GetHandleRect(r.Left + r.Width \ 2, r.Bottom).Contains(screenPoint) Then
            Return DesignerDragMode.ResizeSouth
        End If
        If GetHandleRect(r.Left, r.Bottom).Contains(screenPoint) Then
            Return DesignerDragMode.ResizeSouthWest
        End If
        If GetHandleRect(r.Left, r.Top + r.Height \ 2).Contains(screenPoint) Then
            Return DesignerDragMode.ResizeWest
        End If

        Return DesignerDragMode.None
    End Function

    ''' <summary>
    ''' Returns the eight handle squares in the same order that HitTestHandle tests them: clockwise
    ''' from the top-left corner.
    ''' </summary>
    Private Function GetHandleRects(r As Rectangle) As IEnumerable(Of Rectangle)
        Return {
            GetHandleRect(r.Left, r.Top),
            GetHandleRect(r.Left + r.Width \ 2, r.Top),
            GetHandleRect(r.Right, r.Top),
            GetHandleRect(r.Right, r.Top + r.Height \ 2),
            GetHandleRect(r.Right, r.Bottom),
            GetHandleRect(r.Left + r.Width \ 2, r.Bottom),
            GetHandleRect(r.Left, r.Bottom),
            GetHandleRect(r.Left, r.Top + r.Height \ 2)
        }
    End Function

    Private Shared Function GetHandleRect(centerX As Integer, centerY As Integer) As Rectangle
        ' Centres a 7-pixel square on the point: integer division gives 3, so the square covers
        ' the centre plus or minus 3 pixels.
        Return New Rectangle(centerX - (ResizeHandleSize \ 2), centerY - (ResizeHandleSize \ 2), ResizeHandleSize, ResizeHandleSize)
    End Function

    ''' <summary>
    ''' Shows a resize cursor over a handle, a move cursor over an unlocked element and the default
    ''' cursor elsewhere, using the same hit tests as OnMouseDown.
    ''' </summary>
    Private Sub UpdateHoverCursor(screenPoint As Point)
        Dim handleMode As DesignerDragMode = HitTestHandle(screenPoint)
        If handleMode <> DesignerDragMode.None Then
            Cursor = CursorForDragMode(handleMode)
            Return
        End If

        Dim element As LabelElement = HitTest(screenPoint)
        If element IsNot Nothing AndAlso Not element.Locked Then
            Cursor = Cursors.SizeAll
        Else
            Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Opposite corners share a diagonal cursor, and opposite edges share a vertical or horizontal
    ''' one.
    ''' </summary>
    Private Shared Function CursorForDragMode(mode As DesignerDragMode) As Cursor
        Select Case mode
            Case DesignerDragMode.Move
                Return Cursors.SizeAll
            Case DesignerDragMode.ResizeNorthWest, DesignerDragMode.ResizeSouthEast
                Return Cursors.SizeNWSE
            Case DesignerDragMode.ResizeNorthEast, DesignerDragMode.ResizeSouthWest
                Return Cursors.SizeNESW
            Case DesignerDragMode.ResizeNorth, DesignerDragMode.ResizeSouth
                Return Cursors.SizeNS
            Case DesignerDragMode.ResizeEast, DesignerDragMode.ResizeWest
                Return Cursors.SizeWE
            Case Else
                Return Cursors.Default
        End Select
    End Function

    Private Function GetPageOrigin() As Point
        ' AutoScrollPosition is negative once the control is scrolled, so adding it shifts the
        ' page up and left with the scroll.
        Return New Point(CanvasPadding + AutoScrollPosition.X, CanvasPadding + AutoScrollPosition.Y)
    End Function

    Private Function GetPageRectangle(bitmapWidth As Integer, bitmapHeight As Integer) As Rectangle
        Dim origin As Point = GetPageOrigin()
        ' The rendered bitmap's pixel size times the zoom gives the drawn page size; CInt rounds
        ' it to whole pixels.
        Return New Rectangle(origin.X, origin.Y, CInt(bitmapWidth * Zoom), CInt(bitmapHeight * Zoom))
    End Function

    ''' <summary>
    ''' Maps an element's millimetre bounds to screen pixels: it converts them to bitmap pixels at
    ''' the page DPI, scales them by the zoom and adds the page origin. Width and height are at
    ''' least 1 pixel, so zero-extent lines still have a drawable and testable rectangle.
    ''' </summary>
    Private Function GetScaledElementRect(element As LabelElement) As Rectangle
        If _template Is Nothing OrElse _template.Page Is Nothing Then Return Rectangle.Empty

        Dim dpi As Integer = Math.Max(1, _template.Page.Dpi)
        Dim origin As Point = GetPageOrigin()
        Dim rect As Rectangle = UnitConverter.MmRectToPixelRect(element.Xmm, element.Ymm,
                                                                element.WidthMm, element.HeightMm,
                                                                dpi)
        Return New Rectangle(
            origin.X + CInt(rect.X * Zoom),
            origin.Y + CInt(rect.Y * Zoom),
            Math.Max(1, CInt(rect.Width * Zoom)),
            Math.Max(1, CInt(rect.Height * Zoom)))
    End Function

    ''' <summary>
    ''' Sets the scrollable size to the zoomed page plus the padding on both sides and 8 more
    ''' pixels. Without a page there is nothing to scroll.
    ''' </summary>
    Private Sub UpdateAutoScrollArea()
        If _template Is Nothing OrElse _template.Page Is Nothing Then
            AutoScrollMinSize = Size.Empty
            Return
        End If

        Dim dpi As Integer = Math.Max(1, _template.Page.Dpi)
        Dim scrollWidth As Integer = CInt(UnitConverter.MmToPixels(_template.Page.WidthMm, dpi) * Zoom) + (CanvasPadding * 2) + 8
        Dim scrollHeight As Integer = CInt(UnitConverter.MmToPixels(_template.Page.HeightMm, dpi) * Zoom) + (CanvasPadding * 2) + 8
        AutoScrollMinSize = New Size(Math.Max(0, scrollWidth), Math.Max(0, scrollHeight))
    End Sub

    Private Function ScreenPixelsToMm(pixelDelta As Integer, dpi As Integer) As Decimal
        ' Divides by the zoom to get bitmap pixels, then by the DPI and times 25.4 to get
        ' millimetres. Example: 40 screen pixels at zoom 2 and 254 DPI give 2 mm. The zoom floor
        ' of 0.01 keeps the division defined.
        Return CDec(CDbl(pixelDelta) / CDbl(Math.Max(0.01F, Zoom)) / Math.Max(1, dpi) * 25.4)
    End Function

    Private Function SnapMm(value As Decimal) As Decimal
        If GridSizeMm <= 0D Then Return value
        ' Rounds to the nearest grid multiple, with halves rounding away from zero. Example: a 0.5
        ' mm grid turns 1.3 into 1.5 and 1.25 into 1.5.
        Return Math.Round(value / GridSizeMm, 0, MidpointRounding.AwayFromZero) * GridSizeMm
    End Function

    Private Shared Function RoundMm(value As Decimal) As Decimal
        ' Stores millimetres with two decimals, with halves rounding away from zero. Example:
        ' 12.345 becomes 12.35.
        Return Math.Round(value, 2, MidpointRounding.AwayFromZero)
    End Function

    Private Function CreateBoundsState(element As LabelElement) As ElementBoundsState
        Return New ElementBoundsState With {
            .Element = element,
            .Xmm = element.Xmm,
            .Ymm = element.Ymm,
            .WidthMm = element.WidthMm,
            .HeightMm = element.HeightMm
        }
    End Function

    ''' <summary>
    ''' A newly added element is inserted at index 0, so it becomes the primary element. Removing
    ''' the primary element makes the next one primary.
    ''' </summary>
    Private Sub ToggleElementSelection(element As LabelElement)
        If element Is Nothing OrElse Not ElementBelongsToTemplate(element) Then Return

        If _selectedElements.Contains(element) Then
            _selectedElements.Remove(element)
        Else
            _selectedElements.Insert(0, element)
        End If

        RaiseSelectionChanged()
    End Sub

    Private Sub ClearSelectionInternal(raiseChanged As Boolean)
        ' Returns early when nothing is selected, so no selection event is raised for an empty
        ' selection.
        If _selectedElements.Count = 0 Then
            Return
        End If

        _selectedElements.Clear()

        If raiseChanged Then
            RaiseSelectionChanged()
        End If
    End Sub

    Private Sub RemoveMissingSelectedElements()
        If _selectedElements.Count = 0 Then Return

        Dim removed As Boolean = False

        ' Walks backwards so that RemoveAt does not shift elements that have not been checked yet.
        ' The event is raised once, however many elements were removed.
        For index As Integer = _selectedElements.Count - 1 To 0 Step -1
            If Not ElementBelongsToTemplate(_selectedElements(index)) Then
                _selectedElements.RemoveAt(index)
                removed = True
            End If
        Next

        If removed Then
            RaiseSelectionChanged()
        End If
    End Sub

    ''' <summary>
    ''' Membership is tested with the template's Elements.Contains. The selection methods use this
    ''' test to reject elements that are not in the current template.
    ''' </summary>
    Private Function ElementBelongsToTemplate(element As LabelElement) As Boolean
        Return element IsNot Nothing AndAlso
               _template IsNot Nothing AndAlso
               _template.Elements IsNot Nothing AndAlso
               _template.Elements.Contains(element)
    End Function

    ''' <summary>
    ''' Compares the two lists position by position with ReferenceEquals, so the same elements in a
    ''' different order count as a different selection.
    ''' </summary>
    Private Function SameSelection(newSelection As IList(Of LabelElement)) As Boolean
        If newSelection Is Nothing Then
            Return _selectedElements.Count = 0
        End If

        If newSelection.Count <> _selectedElements.Count Then
            Return False
        End If

        For index As Integer = 0 To newSelection.Count - 1
            If Not ReferenceEquals(newSelection(index), _selectedElements(index)) Then
                Return False
            End If
        Next

        Return True
    End Function

    Private Sub RaiseSelectionChanged()
        RaiseEvent SelectedElementChanged(Me, EventArgs.Empty)
        Invalidate()
    End Sub

    ''' <summary>
    ''' Bounds of one element captured before a drag or nudge. Moves and resizes are computed from
    ''' these values, not from the element's live properties.
    ''' </summary>
    Private Class ElementBoundsState
        Public Property Element As LabelElement
        Public Property Xmm As Decimal
        Public Property Ymm As Decimal
        Public Property WidthMm As Decimal
        Public Property HeightMm As Decimal
    End Class

    ''' <summary>
    ''' The drag in progress: None when idle, Move for dragging elements, or one of eight handles
    ''' named by the compass side or corner they change.
    ''' </summary>
    Private Enum DesignerDragMode
        None
        Move
        ResizeNorthWest
        ResizeNorth
        ResizeNorthEast
        ResizeEast
        ResizeSouthEast
        ResizeSouth
        ResizeSouthWest
        ResizeWest
    End Enum
End Class
End Namespace
