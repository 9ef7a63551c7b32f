Imports BarcodeGenerator
Imports BarcodeTemplate.Core.Rendering

Namespace Printing
''' <summary>
''' EPL2: N clears the buffer, q/Q set the label and media, S speed, D density, P prints the
''' copies. Text uses the resident fonts 1-4 with a multiplier; graphics are binary GW data.
''' </summary>
Friend Class EplCommandWriter
    Inherits LabelCommandWriter

    ''' <summary>
    ''' Character cells (width, height) in dots of fonts 1-4 on 203 and on 300 dpi printers.
    ''' </summary>
    Private Shared ReadOnly Cells203 As Size() = {New Size(10, 12), New Size(12, 16), New Size(14, 20), New Size(16, 24)}
    Private Shared ReadOnly Cells300 As Size() = {New Size(14, 20), New Size(18, 28), New Size(22, 36), New Size(26, 44)}

    Public Sub New(raster As ProductionPrintRasterService, profile As PrinterCalibrationProfile)
        MyBase.New(raster, profile)
    End Sub

    Protected Overrides Sub BeginLabel(widthDots As Integer, heightDots As Integer)
        Dim gap As String = Number(UnitConverter.MmToPixels(3D, DpiY))
        Emit("")
        Emit("N")
        Emit("q" & Number(widthDots))
        Select Case Profile.MediaMode.ToUpperInvariant()
            Case "BLACK MARK" : Emit("Q" & Number(heightDots) & ",B" & gap & ",0")
            Case "CONTINUOUS" : Emit("Q" & Number(heightDots) & ",0")
            Case Else : Emit("Q" & Number(heightDots) & "," & gap)
        End Select
        Emit("S" & Number(Math.Min(6, Profile.Speed)))
        Emit("D" & Number(Profile.Darkness \ 2))
        Emit("ZT")
    End Sub

    Protected Overrides Sub EndLabel(copies As Integer)
        Emit("P" & Number(copies))
    End Sub

    Protected Overrides Function TextWidth(text As String, heightDots As Integer) As Integer
        Dim font As Integer, multiplier As Integer
        Dim cell As Size = PickFont(heightDots, font, multiplier)
        Return text.Length * cell.Width * multiplier
    End Function

    ''' <summary>
    ''' One line: the font and multiplier whose cell is the tallest not above the height, placed by
    ''' its width for centre and right alignment.
    ''' </summary>
    Protected Overrides Sub PrintText(box As Rectangle, lines As Integer, heightDots As Integer, align As StringAlignment, text As String)
        Dim font As Integer, multiplier As Integer
        Dim cell As Size = PickFont(heightDots, font, multiplier)
        Dim spare As Integer = Math.Max(0, box.Width - text.Length * cell.Width * multiplier)
        Dim x As Integer = box.X + If(align = StringAlignment.Center, spare \ 2, If(align = StringAlignment.Far, spare, 0))
        Emit("A" & Number(Math.Max(0, x)) & "," & Number(Math.Max(0, box.Y)) & ",0," & Number(font) & "," & Number(multiplier) & "," & Number(multiplier) & ",N," & Quote(text))
    End Sub

    Private Function PickFont(heightDots As Integer, ByRef font As Integer, ByRef multiplier As Integer) As Size
        Dim cells As Size() = If(DpiY >= 280, Cells300, Cells203)
        font = 1
        multiplier = 1
        ' Multipliers outermost, so of two equal heights the larger font is kept.
        For m As Integer = 1 To 6
            For f As Integer = 1 To cells.Length
                If cells(f - 1).Height * m <= heightDots AndAlso cells(f - 1).Height * m > cells(font - 1).Height * multiplier Then
                    font = f
                    multiplier = m
                End If
            Next
        Next
        Return cells(font - 1)
    End Function

    Protected Overrides Function HasBarcode(symbology As BarcodeType) As Boolean
        Return BarcodeKind(symbology) IsNot Nothing
    End Function

    Protected Overrides Sub PrintBarcode(x As Integer, y As Integer, symbology As BarcodeType, value As String, narrow As Integer, barHeight As Integer, textDots As Integer)
        Emit("B" & Number(Math.Max(0, x)) & "," & Number(Math.Max(0, y)) & ",0," & BarcodeKind(symbology) & "," & Number(narrow) & "," & Number(narrow * 3) & "," & Number(barHeight) & "," & If(textDots > 0, "B", "N") & "," & Quote(value))
    End Sub

    Private Shared Function BarcodeKind(symbology As BarcodeType) As String
        Select Case symbology
            Case BarcodeType.Code128 : Return "1"
            Case BarcodeType.Code39 : Return "3"
            Case BarcodeType.Ean13 : Return "E30"
            Case BarcodeType.Ean8 : Return "E80"
            Case BarcodeType.UpcA : Return "UA0"
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' X draws the frame, LO a filled box; EPL has no rounded corners.
    ''' </summary>
    Protected Overrides Function PrintBox(rect As Rectangle, thickness As Integer, filled As Boolean, radiusDots As Integer) As Boolean
        If radiusDots > 0 Then Return False
        If filled Then
            Emit("LO" & Number(Math.Max(0, rect.X)) & "," & Number(Math.Max(0, rect.Y)) & "," & Number(rect.Width) & "," & Number(rect.Height))
        Else
            Emit("X" & Number(Math.Max(0, rect.X)) & "," & Number(Math.Max(0, rect.Y)) & "," & Number(thickness) & "," & Number(rect.Right) & "," & Number(rect.Bottom))
        End If
        Return True
    End Function

    Protected Overrides Sub PrintLine(rect As Rectangle, thickness As Integer)
        If rect.Height = 0 OrElse rect.Width = 0 Then
            Dim width As Integer = If(rect.Height = 0, Math.Max(thickness, rect.Width), thickness)
            Dim height As Integer = If(rect.Height = 0, thickness, Math.Max(thickness, rect.Height))
            Emit("LO" & Number(Math.Max(0, rect.X)) & "," & Number(Math.Max(0, rect.Y)) & "," & Number(width) & "," & Number(height))
        Else
            Emit("LS" & Number(Math.Max(0, rect.X)) & "," & Number(Math.Max(0, rect.Y)) & "," & Number(thickness) & "," & Number(rect.Right) & "," & Number(rect.Bottom))
        End If
    End Sub

    ''' <summary>
    ''' GW takes the rows as binary, a clear bit black, so the dots are inverted.
    ''' </summary>
    Protected Overrides Sub PrintGraphic(x As Integer, y As Integer, bytesPerRow As Integer, rows As Integer, bits As Byte())
        Dim data As Byte() = bits.Select(Function(b) CByte(b Xor &HFF)).ToArray()
        EmitBytes(System.Text.Encoding.ASCII.GetBytes("GW" & Number(Math.Max(0, x)) & "," & Number(Math.Max(0, y)) & "," & Number(bytesPerRow) & "," & Number(rows) & ","))
        EmitBytes(data)
        Emit("")
    End Sub

    Private Shared Function Quote(value As String) As String
        Return """" & value.Replace("\", "\\").Replace("""", "\""") & """"
    End Function
End Class
End Namespace
