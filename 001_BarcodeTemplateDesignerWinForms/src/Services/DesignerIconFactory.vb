' Renders the designer's toolbar and menu icons at runtime as small transparent bitmaps drawn with
' GDI+, one glyph per DesignerIconKind value. Create makes a square bitmap, turns on antialiasing,
' computes an inset drawing rectangle and dispatches on the kind to a private Draw helper. Some
' kinds layer two helpers, such as a page with a plus badge or a disk with a pencil. The helpers
' share the fixed palette below and place shapes by fixed pixel offsets from the inset rectangle
' mixed with fractions of its size, so the proportions shift when size moves away from the default
' of 18. Each helper creates and disposes its own pens and brushes, and FillTriangle supplies
' every arrowhead and pencil tip.
Imports System.Drawing.Drawing2D

Namespace Services
    Public NotInheritable Class DesignerIconFactory
        ''' <summary>
        ''' Palette shared by every helper. Fill is the pale interior painted behind outlined shapes
        ''' before their strokes.
        ''' </summary>
        Private Shared ReadOnly Blue As Color = Color.FromArgb(0, 120, 215)
        Private Shared ReadOnly DarkBlue As Color = Color.FromArgb(25, 73, 118)
        Private Shared ReadOnly Green As Color = Color.FromArgb(0, 153, 102)
        Private Shared ReadOnly Amber As Color = Color.FromArgb(244, 176, 56)
        Private Shared ReadOnly Red As Color = Color.FromArgb(205, 65, 65)
        Private Shared ReadOnly Ink As Color = Color.FromArgb(40, 48, 58)
        Private Shared ReadOnly Muted As Color = Color.FromArgb(118, 130, 145)
        Private Shared ReadOnly Fill As Color = Color.FromArgb(245, 248, 252)

        ''' <summary>
        ''' Private constructor on a NotInheritable class, so the type is used only through its
        ''' Shared members.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Returns a new bitmap that is never disposed here, so the caller owns it. A kind with no
        ''' matching Case falls through the Select with no Case Else and yields a fully transparent
        ''' image. Size must be positive for the Bitmap constructor to succeed.
        ''' </summary>
        Public Shared Function Create(kind As DesignerIconKind, Optional size As Integer = 18) As Bitmap
            Dim bmp As New Bitmap(size, size)
            ' Fixes the DPI metadata so that drawing the image with a DPI-aware DrawImage overload
            ' keeps it at size pixels.
            bmp.SetResolution(96, 96)
            Using g As Graphics = Graphics.FromImage(bmp)
                ' Antialiasing with high-quality pixel offset lets the many half-pixel coordinates
                ' below blend smoothly instead of snapping to whole pixels.
                g.SmoothingMode = SmoothingMode.AntiAlias
                g.PixelOffsetMode = PixelOffsetMode.HighQuality
                ' Cleared to transparent so the area outside the glyph shows whatever control
                ' background the icon sits on.
                g.Clear(Color.Transparent)

                ' Insets the drawing area by 1.5 px on each side so strokes of 1.1 to 2 px centred
                ' on its edges stay inside the bitmap. For size 18 this gives r = (1.5, 1.5, 15,
                ' 15), with the right and bottom edges at 16.5.
                Dim r As New RectangleF(1.5F, 1.5F, size - 3.0F, size - 3.0F)
                Select Case kind
                    Case DesignerIconKind.NewFile
                        DrawPage(g, r, Blue)
                        ' Badge square anchored to the bottom-right corner. For size 18 it is
                        ' (9.5, 9.5, 7, 7), overlapping the lower right of the page.
                        DrawPlus(g, New RectangleF(size - 8.5F, size - 8.5F, 7, 7), Green)
                    Case DesignerIconKind.Open
                        DrawFolder(g, r)
                    Case DesignerIconKind.Save
                        DrawSave(g, r, Blue)
                    Case DesignerIconKind.SaveAs
                        DrawSave(g, r, Blue)
                        ' Pencil overlay in the lower-right corner, (9.5, 10.5, 7, 6) for size 18.
                        ' It is drawn after the disk so it sits on top.
                        DrawPencil(g, New RectangleF(size - 8.5F, size - 7.5F, 7, 6))
                    Case DesignerIconKind.Recovery
                        DrawCircularArrow(g, r, Green)
                    Case DesignerIconKind.Database
                        DrawDatabase(g, r, Blue)
                    Case DesignerIconKind.Search
                        DrawMagnifier(g, r, Blue)
                    Case DesignerIconKind.Settings
                        DrawGear(g, r, Muted)
                    Case DesignerIconKind.Calibration
                        DrawGauge(g, r, Amber)
                    Case DesignerIconKind.Undo
                        DrawTurnArrow(g, r, Blue, True)
                    Case DesignerIconKind.Redo
                        DrawTurnArrow(g, r, Blue, False)
                    Case DesignerIconKind.Text
                        DrawTextGlyph(g, r, "T", Blue, 0.76F)
                    Case DesignerIconKind.Product
                        DrawTag(g, r, Blue)
                    Case DesignerIconKind.Price
                        DrawTextGlyph(g, r, "$", Green, 0.68F)
                    Case DesignerIconKind.Barcode
                        DrawBarcode(g, r, Ink)
                    Case DesignerIconKind.Qr
                        DrawQr(g, r, Ink)
                    Case DesignerIconKind.Image
                        DrawImageGlyph(g, r, Blue)
                    Case DesignerIconKind.Rectangle
                        DrawRectGlyph(g, r, Blue)
                    Case DesignerIconKind.Line
                        DrawLineGlyph(g, r, Blue)
                    Case DesignerIconKind.Border
                        DrawBorderGlyph(g, r, Amber)
                    Case DesignerIconKind.Copy
                        DrawStackedPages(g, r, Blue)
                    Case DesignerIconKind.Paste
                        DrawClipboard(g, r, Blue)
                    Case DesignerIconKind.Duplicate
                        DrawStackedPages(g, r, Green)
                        ' Slightly smaller badge than NewFile's, (10, 10, 6.5, 6.5) at size 18,
                        ' drawn over the front page.
                        DrawPlus(g, New RectangleF(size - 8, size - 8, 6.5F, 6.5F), Green)
                    Case DesignerIconKind.Delete
                        DrawTrash(g, r, Red)
                    Case DesignerIconKind.Backward
                        DrawLayerArrow(g, r, Blue, True)
                    Case DesignerIconKind.Forward
                        DrawLayerArrow(g, r, Blue, False)
                    Case DesignerIconKind.Align
                        DrawAlign(g, r, Blue)
                    Case DesignerIconKind.Distribute
                        DrawDistribute(g, r, Blue)
                    Case DesignerIconKind.Lock
                        DrawLock(g, r, Amber)
                    Case DesignerIconKind.Visible
                        DrawEye(g, r, Blue)
                    Case DesignerIconKind.Grid
                        DrawGrid(g, r, Blue)
                    Case DesignerIconKind.Snap
                        DrawSnap(g, r, Green)
                    Case DesignerIconKind.Validate
                        DrawCheckCircle(g, r, Green)
                    Case DesignerIconKind.Preflight
                        DrawShield(g, r, Green)
                    Case DesignerIconKind.Scanner
                        DrawScanner(g, r, Blue)
                    Case DesignerIconKind.Printer
                        DrawPrinter(g, r, Muted)
                    Case DesignerIconKind.Batch
                        DrawBatch(g, r, Blue)
                    Case DesignerIconKind.Up
                        ' dx and dy only give a direction sign here. A zero dx selects the
                        ' vertical branch of DrawStraightArrow.
                        DrawStraightArrow(g, r, Blue, 0, -1)
                    Case DesignerIconKind.Down
                        DrawStraightArrow(g, r, Blue, 0, 1)
                    Case DesignerIconKind.Top
                        DrawTopBottom(g, r, Blue, True)
                    Case DesignerIconKind.Bottom
                        DrawTopBottom(g, r, Blue, False)
                    Case DesignerIconKind.Rename
                        DrawTextGlyph(g, r, "A", Blue, 0.64F)
                        DrawPencil(g, New RectangleF(size - 8.5F, size - 7.5F, 7, 6))
                End Select
            End Using
            Return bmp
        End Function

        ''' <summary>
        ''' Page outline with the top-right corner cut off diagonally, and a left margin of 2 px.
        ''' The fold is 28% of the width, 4.2 px for r width 15. The two lines after the polygon
        ''' draw the crease as a small right angle under the cut. The fill goes down before the
        ''' outline so the stroke stays visible.
        ''' </summary>
        Private Shared Sub DrawPage(g As Graphics, r As RectangleF, stroke As Color)
            Using b As New SolidBrush(Fill), p As New Pen(stroke, 1.4F)
                Dim fold = r.Width * 0.28F
                Dim pts = {
                    New PointF(r.Left + 2, r.Top),
                    New PointF(r.Right - fold, r.Top),
                    New PointF(r.Right, r.Top + fold),
                    New PointF(r.Right, r.Bottom),
                    New PointF(r.Left + 2, r.Bottom)
                }
                g.FillPolygon(b, pts)
                g.DrawPolygon(p, pts)
                g.DrawLine(p, r.Right - fold, r.Top, r.Right - fold, r.Top + fold)
                g.DrawLine(p, r.Right - fold, r.Top + fold, r.Right, r.Top + fold)
            End Using
        End Sub

        ''' <summary>
        ''' The tab is filled before the body, so the body (from r.Top + 5) paints over the tab's
        ''' lower part. At r 15 the tab spans y 3.5 to 7.4, so only its upper 3 px stay visible.
        ''' Both outlines are stroked last so they remain on top of both fills.
        ''' </summary>
        Private Shared Sub DrawFolder(g As Graphics, r As RectangleF)
            Using tab As New SolidBrush(Color.FromArgb(255, 226, 144)), body As New SolidBrush(Amber), p As New Pen(Color.FromArgb(177, 126, 34), 1.2F)
                Dim tabRect = New RectangleF(r.Left + 1, r.Top + 2, r.Width * 0.42F, r.Height * 0.26F)
                Dim bodyRect = New RectangleF(r.Left + 1, r.Top + 5, r.Width - 2, r.Height - 6)
                g.FillRectangle(tab, tabRect)
                g.FillRectangle(body, bodyRect)
                g.DrawRectangle(p, tabRect.X, tabRect.Y, tabRect.Width, tabRect.Height)
                g.DrawRectangle(p, bodyRect.X, bodyRect.Y, bodyRect.Width, bodyRect.Height)
            End Using
        End Sub

        ''' <summary>
        ''' Disk shape: the whole rect is filled in the given colour and outlined in DarkBlue. Two
        ''' white strips are painted on top: a label 28% of the height tall near the top, and a 3 px
        ''' slot 5 px above the bottom.
        ''' </summary>
        Private Shared Sub DrawSave(g As Graphics, r As RectangleF, color As Color)
            Using disk As New SolidBrush(color), label As New SolidBrush(Color.White), outline As New Pen(DarkBlue, 1.2F)
                g.FillRectangle(disk, r)
                g.DrawRectangle(outline, r.X, r.Y, r.Width, r.Height)
                g.FillRectangle(label, r.Left + 3, r.Top + 2, r.Width - 6, r.Height * 0.28F)
                g.FillRectangle(label, r.Left + 4, r.Bottom - 5, r.Width - 8, 3)
            End Using
        End Sub

        ''' <summary>
        ''' Cylinder: a full ellipse 32% of the height tall forms the lid. Two sides run down from
        ''' the lid's vertical midpoint. Two half arcs give a middle band at 45% of the height and a
        ''' base near the bottom. A start of 0° and a sweep of 180° draws the lower half, because
        ''' GDI+ measures angles clockwise from the positive x axis with y pointing down.
        ''' </summary>
        Private Shared Sub DrawDatabase(g As Graphics, r As RectangleF, color As Color)
            Using fillBrush As New SolidBrush(Color.FromArgb(224, 240, 255)), outline As New Pen(color, 1.5F)
                Dim top = New RectangleF(r.Left + 2, r.Top + 2, r.Width - 4, r.Height * 0.32F)
                g.FillEllipse(fillBrush, top)
                g.DrawEllipse(outline, top)
                g.DrawLine(outline, top.Left, top.Top + top.Height / 2, top.Left, r.Bottom - 4)
                g.DrawLine(outline, top.Right, top.Top + top.Height / 2, top.Right, r.Bottom - 4)
                g.DrawArc(outline, top.Left, r.Bottom - top.Height - 3, top.Width, top.Height, 0, 180)
                g.DrawArc(outline, top.Left, r.Top + r.Height * 0.45F, top.Width, top.Height, 0, 180)
            End Using
        End Sub

        ''' <summary>
        ''' A 2 px amber shaft runs from bottom-left to top-right inside r, then a small dark
        ''' triangle at the top-right end forms the tip.
        ''' </summary>
        Private Shared Sub DrawPencil(g As Graphics, r As RectangleF)
            Using stroke As New Pen(Amber, 2)
                g.DrawLine(stroke, r.Left + 1, r.Bottom - 1, r.Right - 1, r.Top + 1)
            End Using
            FillTriangle(g, Ink, New PointF(r.Right - 2, r.Top), New PointF(r.Right, r.Top + 2.5F), New PointF(r.Right - 3, r.Top + 3))
        End Sub

        ''' <summary>
        ''' Cross through the centre of r, each arm stopping 1 px short of the rect's edges.
        ''' </summary>
        Private Shared Sub DrawPlus(g As Graphics, r As RectangleF, color As Color)
            Using p As New Pen(color, 1.8F)
                g.DrawLine(p, r.Left + r.Width / 2, r.Top + 1, r.Left + r.Width / 2, r.Bottom - 1)
                g.DrawLine(p, r.Left + 1, r.Top + r.Height / 2, r.Right - 1, r.Top + r.Height / 2)
            End Using
        End Sub

        ''' <summary>
        ''' The lens occupies the top-left 55% of r. The handle starts at 62%, just past the lens,
        ''' and runs to 1.5 px from the bottom-right corner.
        ''' </summary>
        Private Shared Sub DrawMagnifier(g As Graphics, r As RectangleF, color As Color)
            Using p As New Pen(color, 1.8F)
                g.DrawEllipse(p, r.Left + 2, r.Top + 2, r.Width * 0.55F, r.Height * 0.55F)
                g.DrawLine(p, r.Left + r.Width * 0.62F, r.Top + r.Height * 0.62F, r.Right - 1.5F, r.Bottom - 1.5F)
            End Using
        End Sub

        ''' <summary>
        ''' Eight spokes at 45° steps (PI/4 radians), each running from 26% to 43% of the size out
        ''' from the centre. With r 15 that is radius 3.9 to 6.45, so the spokes cross the ring
        ''' (radius 4.5) and stick out as teeth. Math.Cos and Math.Sin return Double, hence the CSng
        ''' conversions. A 5 px hub circle finishes the gear.
        ''' </summary>
        Private Shared Sub DrawGear(g As Graphics, r As RectangleF, color As Color)
            Using p As New Pen(color, 1.5F)
                Dim cx = r.Left + r.Width / 2
                Dim cy = r.Top + r.Height / 2
                For i = 0 To 7
                    Dim a = i * Math.PI / 4
                    g.DrawLine(p, cx + CSng(Math.Cos(a) * r.Width * 0.26F), cy + CSng(Math.Sin(a) * r.Height * 0.26F), cx + CSng(Math.Cos(a) * r.Width * 0.43F), cy + CSng(Math.Sin(a) * r.Height * 0.43F))
                Next
                g.DrawEllipse(p, r.Left + 3, r.Top + 3, r.Width - 6, r.Height - 6)
                g.DrawEllipse(p, cx - 2.5F, cy - 2.5F, 5, 5)
            End Using
        End Sub

        ''' <summary>
        ''' The arc starts at 200° and sweeps 140° to 340°. That range lies in the upper half of the
        ''' ellipse, because y points down. The needle runs from the bottom centre toward the upper
        ''' right.
        ''' </summary>
        Private Shared Sub DrawGauge(g As Graphics, r As RectangleF, color As Color)
            Using p As New Pen(color, 1.7F)
                g.DrawArc(p, r.Left + 2, r.Top + 3, r.Width - 4, r.Height - 2, 200, 140)
                g.DrawLine(p, r.Left + r.Width / 2, r.Bottom - 3, r.Right - 4, r.Top + 5)
            End Using
        End Sub

        ''' <summary>
        ''' A 285° sweep starting at 40° leaves a 75° gap in the ring. The arrowhead is a filled
        ''' triangle at fixed offsets near the top-left, drawn after the pen is disposed.
        ''' </summary>
        Private Shared Sub DrawCircularArrow(g As Graphics, r As RectangleF, color As Color)
            Using p As New Pen(color, 1.8F)
                g.DrawArc(p, r.Left + 2.5F, r.Top + 2.5F, r.Width - 5, r.Height - 5, 40, 285)
            End Using
            FillTriangle(g, color, New PointF(r.Left + 4, r.Top + 4), New PointF(r.Left + 8.5F, r.Top + 3), New PointF(r.Left + 6.5F, r.Top + 7))
        End Sub

        ''' <summary>
        ''' Undo and redo share one ellipse but start at different angles (200° and 90°) with the
        ''' same 250° sweep. The arrowheads are mirror images, since redo measures each x offset
        ''' from r.Right instead of r.Left.
        ''' </summary>
        Private Shared Sub DrawTurnArrow(g As Graphics, r As RectangleF, color As Color, left As Boolean)
            Using p As New Pen(color, 1.8F)
                If left Then g.DrawArc(p, r.Left + 3, r.Top + 3, r.Width - 6, r.Height - 4, 200, 250)
                If Not left Then g.DrawArc(p, r.Left + 3, r.Top + 3, r.Width - 6, r.Height - 4, 90, 250)
            End Using
            If left Then FillTriangle(g, color, New PointF(r.Left + 2, r.Top + 7), New PointF(r.Left + 7.5F, r.Top + 4), New PointF(r.Left + 7, r.Top + 10))
            If Not left Then FillTriangle(g, color, New PointF(r.Right - 2, r.Top + 7), New PointF(r.Right - 7.5F, r.Top + 4), New PointF(r.Right - 7, r.Top + 10))
        End Sub

        ''' <summary>
        ''' The font size is in pixels, taken as r.Height times scale. For example, "T" at 0.76 in a
        ''' 15 px rect is 11.4 px. Centring on both axes inside r keeps each glyph in the middle of
        ''' the icon whatever its width.
        ''' </summary>
        Private Shared Sub DrawTextGlyph(g As Graphics, r As RectangleF, text As String, color As Color, scale As Single)
            Using f As New Font("Segoe UI", r.Height * scale, FontStyle.Bold, GraphicsUnit.Pixel), b As New SolidBrush(color), sf As New StringFormat()
                sf.Alignment = StringAlignment.Center
                sf.LineAlignment = StringAlignment.Center
                g.DrawString(text, f, b, r, sf)
            End Using
        End Sub

        ''' <summary>
        ''' Price-tag outline: a five-point polygon pointing right, with its tip at mid-height. A
        ''' 2.4 px hole sits near the left edge.
        ''' </summary>
        Private Shared Sub DrawTag(g As Graphics, r As RectangleF, color As Color)
            Dim pts = {
                New PointF(r.Left + 2, r.Top + 4),
                New PointF(r.Left + r.Width * 0.55F, r.Top + 2),
                New PointF(r.Right - 1, r.Top + r.Height * 0.5F),
                New PointF(r.Left + r.Width * 0.55F, r.Bottom - 2),
                New PointF(r.Left + 2, r.Bottom - 4)
            }
            Using fillBrush As New SolidBrush(Color.FromArgb(224, 240, 255)), p As New Pen(color, 1.4F)
                g.FillPolygon(fillBrush, pts)
                g.DrawPolygon(p, pts)
                g.DrawEllipse(p, r.Left + 4, r.Top + 6, 2.4F, 2.4F)
            End Using
        End Sub

        ''' <summary>
        ''' Bars at indices 0, 3, 6 and 9 are 2 px wide and the others 1 px. Gaps are 1.5 px after
        ''' even indices and 2 px after odd ones. The limit check runs after each bar is painted. At
        ''' size 18, bars land at x 3.5, 7, 10 and 12.5, and x then reaches 16.5, past the limit of
        ''' 14.5, so the loop stops after four of its ten iterations.
        ''' </summary>
        Private Shared Sub DrawBarcode(g As Graphics, r As RectangleF, color As Color)
            Using b As New SolidBrush(color)
                Dim x As Single = r.Left + 2
                For i = 0 To 9
                    Dim w = If(i Mod 3 = 0, 2.0F, 1.0F)
                    g.FillRectangle(b, x, r.Top + 3, w, r.Height - 6)
                    x += w + If(i Mod 2 = 0, 1.5F, 2.0F)
                    If x > r.Right - 2 Then Exit For
                Next
            End Using
        End Sub

        ''' <summary>
        ''' Three finder squares sit in the top-left, top-right and bottom-left corners, each inset
        ''' 1.5 px. The remaining modules use fixed offsets from the top-left, so they fill the
        ''' lower-right area only when r is about 15 px wide.
        ''' </summary>
        Private Shared Sub DrawQr(g As Graphics, r As RectangleF, color As Color)
            Using b As New SolidBrush(color)
                DrawQrFinder(g, b, r.Left + 1.5F, r.Top + 1.5F)
                DrawQrFinder(g, b, r.Right - 6.5F, r.Top + 1.5F)
                DrawQrFinder(g, b, r.Left + 1.5F, r.Bottom - 6.5F)
                g.FillRectangle(b, r.Left + 8, r.Top + 8, 2, 2)
                g.FillRectangle(b, r.Left + 11.5F, r.Top + 10.5F, 2, 2)
                g.FillRectangle(b, r.Left + 8, r.Top + 13, 5.5F, 1.8F)
            End Using
        End Sub

        ''' <summary>
        ''' Each 5 px square is solid, then has a white 2.8 px square punched in, then a 1.2 px
        ''' centre dot. A separate white brush is used because b belongs to the caller and is reused
        ''' for the other finders.
        ''' </summary>
        Private Shared Sub DrawQrFinder(g As Graphics, b As Brush, x As Single, y As Single)
            g.FillRectangle(b, x, y, 5, 5)
            Using inner As New SolidBrush(Color.White)
                g.FillRectangle(inner, x + 1.1F, y + 1.1F, 2.8F, 2.8F)
            End Using
            g.FillRectangle(b, x + 1.9F, y + 1.9F, 1.2F, 1.2F)
        End Sub

        ''' <summary>
        ''' Picture frame with a small sun circle near the top-right. The polyline forms two peaks,
        ''' with the first descent ending near the bottom.
        ''' </summary>
        Private Shared Sub DrawImageGlyph(g As Graphics, r As RectangleF, color As Color)
            Using p As New Pen(color, 1.4F), fillBrush As New SolidBrush(Color.FromArgb(232, 246, 255))
                g.FillRectangle(fillBrush, r.Left + 1.5F, r.Top + 2, r.Width - 3, r.Height - 4)
                g.DrawRectangle(p, r.Left + 1.5F, r.Top + 2, r.Width - 3, r.Height - 4)
                g.DrawEllipse(p, r.Right - 5.5F, r.Top + 4, 2.2F, 2.2F)
                g.DrawLines(p, {New PointF(r.Left + 3.5F, r.Bottom - 4), New PointF(r.Left + 7, r.Top + 8), New PointF(r.Left + 10, r.Bottom - 5), New PointF(r.Right - 3, r.Top + 9)})
            End Using
        End Sub

        ''' <summary>
        ''' Outlined rectangle 4 px narrower and 6 px shorter than r, giving a landscape shape
        ''' inside the square icon.
        ''' </summary>
        Private Shared Sub DrawRectGlyph(g As Graphics, r As RectangleF, color As Color)
            Using p As New Pen(color, 1.8F)
                g.DrawRectangle(p, r.Left + 2, r.Top + 3, r.Width - 4, r.Height - 6)
            End Using
        End Sub

        ''' <summary>
        ''' Single 2 px diagonal from lower-left to upper-right, inset 3 px horizontally and 4 px
        ''' vertically.
        ''' </summary>
        Private Shared Sub DrawLineGlyph(g As Graphics, r As RectangleF, color As Color)
            Using p As New Pen(color, 2)
                g.DrawLine(p, r.Left + 3, r.Bottom - 4, r.Right - 3, r.Top + 4)
            End Using
        End Sub

        ''' <summary>
        ''' Same outline as a rectangle, but the dashed pen distinguishes the border tool from the
        ''' rectangle tool.
        ''' </summary>
        Private Shared Sub DrawBorderGlyph(g As Graphics, r As RectangleF, color As Color)
            Using p As New Pen(color, 1.6F)
                p.DashStyle = DashStyle.Dash
                g.DrawRectangle(p, r.Left + 2, r.Top + 2, r.Width - 4, r.Height - 4)
            End Using
        End Sub

        ''' <summary>
        ''' The back page is drawn first, lower and to the left. The front page's fill then covers
        ''' the overlap, so the back outline does not show through the front page.
        ''' </summary>
        Private Shared Sub DrawStackedPages(g As Graphics, r As RectangleF, color As Color)
            Using p As New Pen(color, 1.3F), fillBrush As New SolidBrush(Fill)
                g.FillRectangle(fillBrush, r.Left + 1.5F, r.Top + 4, r.Width - 5, r.Height - 5.5F)
                g.DrawRectangle(p, r.Left + 1.5F, r.Top + 4, r.Width - 5, r.Height - 5.5F)
                g.FillRectangle(fillBrush, r.Left + 4.5F, r.Top + 1.5F, r.Width - 5, r.Height - 5.5F)
                g.DrawRectangle(p, r.Left + 4.5F, r.Top + 1.5F, r.Width - 5, r.Height - 5.5F)
            End Using
        End Sub

        ''' <summary>
        ''' The board is drawn first, then the clip rectangle straddles its top edge. Two lines of
        ''' differing length suggest text on the board.
        ''' </summary>
        Private Shared Sub DrawClipboard(g As Graphics, r As RectangleF, color As Color)
            Using p As New Pen(color, 1.4F), fillBrush As New SolidBrush(Fill)
                g.FillRectangle(fillBrush, r.Left + 3, r.Top + 3.5F, r.Width - 6, r.Height - 5)
                g.DrawRectangle(p, r.Left + 3, r.Top + 3.5F, r.Width - 6, r.Height - 5)
                g.DrawRectangle(p, r.Left + 6, r.Top + 1.5F, r.Width - 12, 4)
                g.DrawLine(p, r.Left + 5, r.Top + 8, r.Right - 5, r.Top + 8)
                g.DrawLine(p, r.Left + 5, r.Top + 11, r.Right - 6.5F, r.Top + 11)
            End Using
        End Sub

        Private Shared Sub DrawTrash(g As Graphics, r As RectangleF, color As Color)
            Using p As New Pen(color, 1.5F)
                g.DrawLine(p, r.Left + 4, r.Top + 4, r.Right - 4, r.Top + 4)
                g.DrawRectangle(p, r.Left + 5, r.Top + 6, r.Width - 10, r.Height - 8)
                g.DrawLine(p, r.Left + 7, r.Top + 8, r.Left + 7, r.Bottom - 3)
                g.DrawLine(p, r.Right - 7, r.Top + 8, r.Right - 7, r.Bottom - 3)
            End Using
        End Sub

        ''' <summary>
        ''' Two overlapping muted squares represent stacked layers. A coloured arrow pointing left
        ''' (backward) or right (forward) is drawn across them in r shrunk by 1 px per side. The
        ''' early Return keeps the forward arrow from also being drawn.
        ''' </summary>
        Private Shared Sub DrawLayerArrow(g As Graphics, r As RectangleF, color As Color, backward As Boolean)
            Using p As New Pen(Muted, 1.1F)
                g.DrawRectangle(p, r.Left + 2, r.Top + 5, r.Width - 7, r.Height - 7)
                g.DrawRectangle(p, r.Left + 5, r.Top + 2, r.Width - 7, r.Height - 7)
            End Using
            If backward Then
                DrawStraightArrow(g, New RectangleF(r.Left + 1, r.Top + 1, r.Width - 2, r.Height - 2), color, -1, 0)
                Return
            End If
            DrawStraightArrow(g, New RectangleF(r.Left + 1, r.Top + 1, r.Width - 2, r.Height - 2), color, 1, 0)
        End Sub

        ''' <summary>
        ''' A vertical guide at the left, with three lines of different lengths starting 2 px to its
        ''' right, all sharing the same left edge.
        ''' </summary>
        Private Shared Sub DrawAlign(g As Graphics, r As RectangleF, color As Color)
            Using p As New Pen(color, 1.7F)
                g.DrawLine(p, r.Left + 3, r.Top + 3, r.Left + 3, r.Bottom - 3)
                g.DrawLine(p, r.Left + 5, r.Top + 5, r.Right - 3, r.Top + 5)
                g.DrawLine(p, r.Left + 5, r.Top + 9, r.Right - 7, r.Top + 9)
                g.DrawLine(p, r.Left + 5, r.Top + 13, r.Right - 4, r.Top + 13)
            End Using
        End Sub

        ''' <summary>
        ''' Top and bottom guide lines with three 3 px-wide bars between them, placed at the left,
        ''' the centre (offset by -1.5 so the bar is centred) and the right.
        ''' </summary>
        Private Shared Sub DrawDistribute(g As Graphics, r As RectangleF, color As Color)
            Using p As New Pen(color, 1.4F)
                g.DrawLine(p, r.Left + 2, r.Top + 3, r.Right - 2, r.Top + 3)
                g.DrawLine(p, r.Left + 2, r.Bottom - 3, r.Right - 2, r.Bottom - 3)
                g.DrawRectangle(p, r.Left + 4, r.Top + 5, 3, r.Height - 10)
                g.DrawRectangle(p, r.Left + r.Width / 2 - 1.5F, r.Top + 5, 3, r.Height - 10)
                g.DrawRectangle(p, r.Right - 7, r.Top + 5, 3, r.Height - 10)
            End Using
        End Sub

        ''' <summary>
        ''' The shackle arc spans 205° to 335°, the top of its ellipse. The body is filled afterward
        ''' from r.Top + 8, covering the lower part of the shackle's ellipse.
        ''' </summary>
        Private Shared Sub DrawLock(g As Graphics, r As RectangleF, color As Color)
            Using p As New Pen(color, 1.6F), fillBrush As New SolidBrush(Color.FromArgb(255, 246, 221))
                g.DrawArc(p, r.Left + 4, r.Top + 2, r.Width - 8, r.Height - 4, 205, 130)
                g.FillRectangle(fillBrush, r.Left + 3.5F, r.Top + 8, r.Width - 7, r.Height - 8)
                g.DrawRectangle(p, r.Left + 3.5F, r.Top + 8, r.Width - 7, r.Height - 8)
            End Using
        End Sub

        ''' <summary>
        ''' A four-point diamond stands in for the eye outline, with a 4 px filled pupil centred on
        ''' r.
        ''' </summary>
        Private Shared Sub DrawEye(g As Graphics, r As RectangleF, color As Color)
            Using p As New Pen(color, 1.5F), pupil As New SolidBrush(color)
                Dim eye = {
                    New PointF(r.Left + 1.5F, r.Top + r.Height / 2),
                    New PointF(r.Left + r.Width / 2, r.Top + 4),
                    New PointF(r.Right - 1.5F, r.Top + r.Height / 2),
                    New PointF(r.Left + r.Width / 2, r.Bottom - 4)
                }
                g.DrawPolygon(p, eye)
                g.FillEllipse(pupil, r.Left + r.Width / 2 - 2, r.Top + r.Height / 2 - 2, 4, 4)
            End Using
        End Sub

        ''' <summary>
        ''' With i from 0 to 3, four lines are drawn in each direction, evenly spaced across r minus
        ''' a 2 px margin. For r 15 the step is 11/3 ≈ 3.67, giving x = 3.5, 7.17, 10.83 and 14.5.
        ''' </summary>
        Private Shared Sub DrawGrid(g As Graphics, r As RectangleF, color As Color)
            Using p As New Pen(color, 1.1F)
                For i = 0 To 3
                    Dim x = r.Left + 2 + i * ((r.Width - 4) / 3)
                    Dim y = r.Top + 2 + i * ((r.Height - 4) / 3)
                    g.DrawLine(p, x, r.Top + 2, x, r.Bottom - 2)
                    g.DrawLine(p, r.Left + 2, y, r.Right - 2, y)
                Next
            End Using
        End Sub

        ''' <summary>
        ''' The grid is drawn muted as a backdrop first, so the thicker check mark in the given
        ''' colour lands on top.
        ''' </summary>
        Private Shared Sub DrawSnap(g As Graphics, r As RectangleF, color As Color)
            DrawGrid(g, r, Muted)
            Using p As New Pen(color, 2)
                g.DrawLine(p, r.Left + 4, r.Bottom - 5, r.Left + r.Width / 2, r.Bottom - 2.5F)
                g.DrawLine(p, r.Left + r.Width / 2, r.Bottom - 2.5F, r.Right - 3, r.Top + 4)
            End Using
        End Sub

        ''' <summary>
        ''' Circle inset 2 px with a three-point check mark. The bend sits at 43% of the width,
        ''' close to the bottom.
        ''' </summary>
        Private Shared Sub DrawCheckCircle(g As Graphics, r As RectangleF, color As Color)
            Using p As New Pen(color, 1.6F)
                g.DrawEllipse(p, r.Left + 2, r.Top + 2, r.Width - 4, r.Height - 4)
                g.DrawLines(p, {New PointF(r.Left + 5, r.Top + r.Height * 0.55F), New PointF(r.Left + r.Width * 0.43F, r.Bottom - 5), New PointF(r.Right - 4, r.Top + 5)})
            End Using
        End Sub

        ''' <summary>
        ''' Six-point shield tapering to a bottom point, filled pale green and then outlined. A
        ''' check mark slightly different from DrawCheckCircle's is drawn inside.
        ''' </summary>
        Private Shared Sub DrawShield(g As Graphics, r As RectangleF, color As Color)
            Dim pts = {
                New PointF(r.Left + r.Width / 2, r.Top + 1.5F),
                New PointF(r.Right - 2.5F, r.Top + 4),
                New PointF(r.Right - 4, r.Bottom - 4),
                New PointF(r.Left + r.Width / 2, r.Bottom - 1.5F),
                New PointF(r.Left + 2.5F, r.Bottom - 4),
                New PointF(r.Left + 1.5F, r.Top + 4)
            }
            Using fillBrush As New SolidBrush(Color.FromArgb(227, 247, 238)), p As New Pen(color, 1.4F)
                g.FillPolygon(fillBrush, pts)
                g.DrawPolygon(p, pts)
                g.DrawLines(p, {New PointF(r.Left + 5, r.Top + r.Height * 0.55F), New PointF(r.Left + r.Width * 0.45F, r.Bottom - 5), New PointF(r.Right - 4, r.Top + 6)})
            End Using
        End Sub

        ''' <summary>
        ''' Reuses DrawBarcode in a smaller rect, always in Ink regardless of color. At size 18 that
        ''' rect is (3.5, 4.5, 11, 8), where the limit check stops after three bars. The coloured
        ''' line near the bottom is drawn in the given colour.
        ''' </summary>
        Private Shared Sub DrawScanner(g As Graphics, r As RectangleF, color As Color)
            DrawBarcode(g, New RectangleF(r.Left + 2, r.Top + 3, r.Width - 4, r.Height - 7), Ink)
            Using p As New Pen(color, 1.6F)
                g.DrawLine(p, r.Left + 2, r.Bottom - 2.5F, r.Right - 2, r.Bottom - 2.5F)
            End Using
        End Sub

        Private Shared Sub DrawPrinter(g As Graphics, r As RectangleF, color As Color)
            Using p As New Pen(color, 1.4F), fillBrush As New SolidBrush(Fill)
                g.FillRectangle(fillBrush, r.Left + 3, r.Top + 6, r.Width - 6, r.Height - 8)
                g.DrawRectangle(p, r.Left + 3, r.Top + 6, r.Width - 6, r.Height - 8)
                g.DrawRectangle(p, r.Left + 5, r.Top + 1.5F, r.Width - 10, 5)
                g.DrawLine(p, r.Left + 6, r.Bottom - 4, r.Right - 6, r.Bottom - 4)
            End Using
        End Sub

        ''' <summary>
        ''' Three equal sheets are shifted 2 px diagonally each (offsets 0, 2 and 4). Each sheet is
        ''' filled before it is outlined, so each later sheet hides the earlier ones where they
        ''' overlap.
        ''' </summary>
        Private Shared Sub DrawBatch(g As Graphics, r As RectangleF, color As Color)
            Using p As New Pen(color, 1.2F), fillBrush As New SolidBrush(Fill)
                For i = 0 To 2
                    Dim off = i * 2.0F
                    g.FillRectangle(fillBrush, r.Left + 2 + off, r.Top + 2 + off, r.Width - 7, r.Height - 7)
                    g.DrawRectangle(p, r.Left + 2 + off, r.Top + 2 + off, r.Width - 7, r.Height - 7)
                Next
            End Using
        End Sub

        ''' <summary>
        ''' A non-zero dx takes precedence and makes the arrow horizontal, with its sign picking the
        ''' direction. Otherwise dy's sign decides, so dx = 0 with dy = 0 gives an upward arrow. The
        ''' shaft ends 4 px from the tip side, while the head's tip is 2 px in and its base 6 px in,
        ''' so the head overlaps the shaft end.
        ''' </summary>
        Private Shared Sub DrawStraightArrow(g As Graphics, r As RectangleF, color As Color, dx As Integer, dy As Integer)
            Using p As New Pen(color, 1.8F)
                If dx <> 0 Then
                    Dim y = r.Top + r.Height / 2
                    If dx > 0 Then
                        g.DrawLine(p, r.Left + 3, y, r.Right - 4, y)
                        FillTriangle(g, color, New PointF(r.Right - 2, y), New PointF(r.Right - 6, y - 3), New PointF(r.Right - 6, y + 3))
                    Else
                        g.DrawLine(p, r.Right - 3, y, r.Left + 4, y)
                        FillTriangle(g, color, New PointF(r.Left + 2, y), New PointF(r.Left + 6, y - 3), New PointF(r.Left + 6, y + 3))
                    End If
                Else
                    Dim x = r.Left + r.Width / 2
                    If dy > 0 Then
                        g.DrawLine(p, x, r.Top + 3, x, r.Bottom - 4)
                        FillTriangle(g, color, New PointF(x, r.Bottom - 2), New PointF(x - 3, r.Bottom - 6), New PointF(x + 3, r.Bottom - 6))
                    Else
                        g.DrawLine(p, x, r.Bottom - 3, x, r.Top + 4)
                        FillTriangle(g, color, New PointF(x, r.Top + 2), New PointF(x - 3, r.Top + 6), New PointF(x + 3, r.Top + 6))
                    End If
                End If
            End Using
        End Sub

        ''' <summary>
        ''' A muted bar 3 px inside the top or bottom edge, then a vertical arrow across the full
        ''' rect pointing toward that bar.
        ''' </summary>
        Private Shared Sub DrawTopBottom(g As Graphics, r As RectangleF, color As Color, top As Boolean)
            Using p As New Pen(Muted, 1.2F)
                Dim y = If(top, r.Top + 3, r.Bottom - 3)
                g.DrawLine(p, r.Left + 3, y, r.Right - 3, y)
            End Using
            DrawStraightArrow(g, r, color, 0, If(top, -1, 1))
        End Sub

        ''' <summary>
        ''' Allocates and disposes a brush on each call, so callers pass only a colour and need not
        ''' manage brushes.
        ''' </summary>
        Private Shared Sub FillTriangle(g As Graphics, color As Color, p1 As PointF, p2 As PointF, p3 As PointF)
            Using b As New SolidBrush(color)
                g.FillPolygon(b, {p1, p2, p3})
            End Using
        End Sub
    End Class
End Namespace
