' Builds a single-page PDF that draws a barcode as filled rectangles. Render assembles four
' objects as strings (catalog, page tree, page and content stream) and writes them after the
' header while recording each byte offset. It then appends the cross-reference table and a trailer
' that point back to those offsets. BuildContent produces the drawing operators: one rectangle per
' run of dark modules for linear codes and one square per dark module for matrix codes, centered
' inside the margins in the foreground colour.
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports System.Text

Friend NotInheritable Class PdfRenderer
    Private Sub New()
    End Sub

    Public Shared Function Render(result As BarcodeResult, options As BarcodeOptions) As Byte()
        If result Is Nothing Then Throw New ArgumentNullException(NameOf(result))
        If options Is Nothing Then options = New BarcodeOptions()

        ' Width and height become the MediaBox size in PDF units and are clamped to at least 1.
        Dim width = Math.Max(1, options.Width)
        Dim height = Math.Max(1, options.Height)
        Dim content = BuildContent(result, options, width, height)

        Dim objects = New List(Of String)()
        objects.Add("<< /Type /Catalog /Pages 2 0 R >>")
        objects.Add("<< /Type /Pages /Kids [3 0 R] /Count 1 >>")
        ' Page dictionary (index 2)
        objects.Add($"<< /Type /Page /Parent 2 0 R /MediaBox [0 0 {width.ToString(CultureInfo.InvariantCulture)} {height.ToString(CultureInfo.InvariantCulture)}] /Contents 4 0 R >>")
        ' Content stream (index 3)
        Dim contentBytes = Encoding.ASCII.GetBytes(content)
        ' /Length counts only the content bytes, not the newlines placed around them after stream
        ' and before endstream.
        objects.Add($"<< /Length {contentBytes.Length} >>" & vbLf & "stream" & vbLf & content & vbLf & "endstream")

        Using stream = New System.IO.MemoryStream()
            Dim header = Encoding.ASCII.GetBytes("%PDF-1.4" & vbLf & "% BarcodeGenerator" & vbLf)
            stream.Write(header, 0, header.Length)

            Dim offsets = New List(Of Long)()
            ' offsets(0) is a placeholder for object 0, the free entry, so offsets(i) lines up
            ' with object number i.
            offsets.Add(0L)
            For i = 0 To objects.Count - 1
                ' The offset is taken before writing so that it points at the "N 0 obj" line,
                ' which is what each xref entry records.
                offsets.Add(stream.Position)
                Dim objectBytes = Encoding.ASCII.GetBytes($"{i + 1} 0 obj" & vbLf & objects(i) & vbLf & "endobj" & vbLf)
                stream.Write(objectBytes, 0, objectBytes.Length)
            Next

            Dim xrefPosition = stream.Position

            ' Build xref table
            Dim xref = New StringBuilder()
            xref.AppendLine("xref")
            xref.AppendLine($"0 {objects.Count + 1}")
            xref.AppendLine("0000000000 65535 f ")
            For i = 1 To offsets.Count - 1
                xref.AppendLine(offsets(i).ToString("0000000000", CultureInfo.InvariantCulture) & " 00000 n ")
            Next

            ' Build trailer
            xref.AppendLine("trailer")
            xref.AppendLine($"<< /Size {objects.Count + 1} /Root 1 0 R >>")
            xref.AppendLine("startxref")
            xref.AppendLine(xrefPosition.ToString(CultureInfo.InvariantCulture))
            xref.AppendLine("%%EOF")

            Dim xrefBytes = Encoding.ASCII.GetBytes(xref.ToString())
            stream.Write(xrefBytes, 0, xrefBytes.Length)

            Return stream.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' The q/Q pair keeps the fill colour set by rg inside this stream. Coordinates have their
    ''' origin at the bottom-left of the page.
    ''' </summary>
    Private Shared Function BuildContent(result As BarcodeResult, options As BarcodeOptions, width As Integer, height As Integer) As String
        Dim content = New StringBuilder()
        content.AppendLine("q")

        Dim color = HexToRgb01(options.ForeColor)
        content.AppendLine($"{color.Item1} {color.Item2} {color.Item3} rg")

        If result.Kind = BarcodeContentKind.Linear1D Then
            Dim barCount = result.LinearModules.Count
            If barCount = 0 Then Throw New InvalidOperationException("Barcode encoder returned no modules.")

            Dim drawableWidth = Math.Max(1, width - (2 * options.Margin))
            Dim textHeight = If(options.ShowText AndAlso options.TextPosition <> TextPosition.None, options.FontSize + 8, 0)
            Dim drawableHeight = Math.Max(1, height - (2 * options.Margin) - textHeight)
            ' Because the origin is at the bottom, the reserved text height lifts the bars only
            ' when the text sits below them.
            Dim yOffset = options.Margin + If(options.TextPosition = TextPosition.Bottom, textHeight, 0)
            ' Integer division fixes a whole-unit module width, and the leftover is split to
            ' center the bars. For example, 280 units for 95 modules gives width 2, uses 190 units
            ' and shifts the bars 45 units right.
            Dim moduleWidth = Math.Max(1, drawableWidth \ barCount)
            Dim actualBarcodeWidth = barCount * moduleWidth
            Dim xOffset = options.Margin + Math.Max(0, (drawableWidth - actualBarcodeWidth) \ 2)

            Dim i = 0
            While i < barCount
                ' Consecutive dark modules merge into one rectangle, so a run of three draws a
                ' single fill three modules wide.
                If result.LinearModules(i) Then
                    Dim start = i
                    While i < barCount AndAlso result.LinearModules(i)
                        i += 1
                    End While

                    Dim drawWidth = (i - start) * moduleWidth
                    content.AppendLine(Rect(xOffset + (start * moduleWidth), yOffset, drawWidth, drawableHeight))
                Else
                    i += 1
                End If
            End While
        Else
            Dim rows = result.Matrix.GetLength(0)
            Dim cols = result.Matrix.GetLength(1)
            Dim drawableWidth = Math.Max(1, width - (2 * options.Margin))
            Dim drawableHeight = Math.Max(1, height - (2 * options.Margin))
            Dim moduleSize = Math.Max(1, Math.Min(drawableWidth \ cols, drawableHeight \ rows))
            Dim actualMatrixWidth = cols * moduleSize
            Dim actualMatrixHeight = rows * moduleSize
            Dim xOffset = options.Margin + Math.Max(0, (drawableWidth - actualMatrixWidth) \ 2)
            Dim yOffset = options.Margin + Math.Max(0, (drawableHeight - actualMatrixHeight) \ 2)

            For row = 0 To rows - 1
                For col = 0 To cols - 1
                    If result.Matrix(row, col) Then
                        ' Matrix row 0 is the top row, so the row index is flipped to put it
                        ' highest on the page.
                        Dim pdfY = yOffset + ((rows - 1 - row) * moduleSize)
                        content.AppendLine(Rect(xOffset + (col * moduleSize), pdfY, moduleSize, moduleSize))
                    End If
                Next
            Next
        End If

        content.AppendLine("Q")
        Return content.ToString()
    End Function

    Private Shared Function Rect(x As Integer, y As Integer, w As Integer, h As Integer) As String
        Return $"{x.ToString(CultureInfo.InvariantCulture)} {y.ToString(CultureInfo.InvariantCulture)} {w.ToString(CultureInfo.InvariantCulture)} {h.ToString(CultureInfo.InvariantCulture)} re f"
    End Function

    ''' <summary>
    ''' Converts #RGB or #RRGGBB into three 0-1 strings for the rg operator; for example, "#F80"
    ''' expands to FF8800 and yields 1, 0.533 and 0. A null input means black, and any other length
    ''' or a parse failure leaves the unparsed components at 0.
    ''' </summary>
    Private Shared Function HexToRgb01(hex As String) As Tuple(Of String, String, String)
        Dim r = 0
        Dim g = 0
        Dim b = 0
        Try
            Dim normalized = If(hex Is Nothing, "#000000", hex.Trim())
            If normalized.StartsWith("#", StringComparison.Ordinal) Then normalized = normalized.Substring(1)
            If normalized.Length = 3 Then normalized = New String(normalized(0), 2) & New String(normalized(1), 2) & New String(normalized(2), 2)
            If normalized.Length = 6 Then
                r = Integer.Parse(normalized.Substring(0, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture)
                g = Integer.Parse(normalized.Substring(2, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture)
                b = Integer.Parse(normalized.Substring(4, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture)
            End If
        Catch
        End Try

        Return Tuple.Create((r / 255.0).ToString("0.###", CultureInfo.InvariantCulture), (g / 255.0).ToString("0.###", CultureInfo.InvariantCulture), (b / 255.0).ToString("0.###", CultureInfo.InvariantCulture))
    End Function
End Class
