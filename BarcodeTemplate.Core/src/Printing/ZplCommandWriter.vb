Imports BarcodeGenerator

Namespace Printing
''' <summary>
''' ZPL II: one ^XA ... ^XZ format with the profile's media, speed and darkness, ^PQ copies.
''' Text uses the scalable font 0 in a ^FB block; graphics are ^GFA hex.
''' </summary>
Friend Class ZplCommandWriter
    Inherits LabelCommandWriter

    Public Sub New(raster As ProductionPrintRasterService, profile As PrinterCalibrationProfile)
        MyBase.New(raster, profile)
    End Sub

    Protected Overrides Sub BeginLabel(widthDots As Integer, heightDots As Integer)
        Emit("^XA")
        ' MediaMode is compared in upper case. "BLACK MARK" selects mark sensing (^MNM),
        ' "CONTINUOUS" turns sensing off (^MNN), and any other value, including an empty one, uses
        ' gap/notch sensing (^MNY).
        Select Case Profile.MediaMode.ToUpperInvariant()
            Case "BLACK MARK" : Emit("^MNM")
            Case "CONTINUOUS" : Emit("^MNN")
            Case Else : Emit("^MNY")
        End Select
        Emit("^PW" & widthDots.ToString(CultureInfo.InvariantCulture))
        Emit("^LL" & heightDots.ToString(CultureInfo.InvariantCulture))
        Emit("^LH0,0")
        Emit("^PR" & Profile.Speed.ToString(CultureInfo.InvariantCulture))
        ' ~SD takes a two-digit darkness, so the "00" format pads a value such as 5 to "05".
        Emit("~SD" & Profile.Darkness.ToString("00", CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' ^PQ makes the printer repeat the one format copies times, so the label data is sent only
    ''' once.
    ''' </summary>
    Protected Overrides Sub EndLabel(copies As Integer)
        Emit("^PQ" & copies.ToString(CultureInfo.InvariantCulture))
        Emit("^XZ")
    End Sub

    ''' <summary>
    ''' Font 0 at width 0 keeps its proportions: about 0.55 of the height per character.
    ''' </summary>
    Protected Overrides Function TextWidth(text As String, heightDots As Integer) As Integer
        ' Example: 10 characters at 30 dots give 10 × 30 × 0.55 = 165 dots, and Ceiling rounds any
        ' fraction up.
        Return CInt(Math.Ceiling(text.Length * heightDots * 0.55))
    End Function

    Protected Overrides Sub PrintText(box As Rectangle, lines As Integer, heightDots As Integer, align As StringAlignment, text As String)
        Dim justify As String = If(align = StringAlignment.Center, "C", If(align = StringAlignment.Far, "R", "L"))
        ' ^A0N is font 0, upright, height heightDots, width 0. ^FB sets the block width, the
        ' maximum number of lines, line spacing 0, the justification and hanging indent 0. ^FH
        ' lets the escaped data in ^FD pass through intact.
        Emit(FieldOrigin(box.X, box.Y) & "^A0N," & Number(heightDots) & ",0^FB" & Number(Math.Max(1, box.Width)) & "," & Number(lines) & ",0," & justify & ",0^FH^FD" & Escape(text) & "^FS")
    End Sub

    Protected Overrides Function HasBarcode(symbology As BarcodeType) As Boolean
        ' A symbology counts as supported exactly when BarcodeCommand builds a command for it; the
        ' height and flag passed here only have to be valid.
        Return BarcodeCommand(symbology, 1, False) IsNot Nothing
    End Function

    Protected Overrides Sub PrintBarcode(x As Integer, y As Integer, symbology As BarcodeType, value As String, narrow As Integer, barHeight As Integer, textDots As Integer)
        ' ^CF sets the default font for the human-readable line printed under the bars.
        If textDots > 0 Then Emit("^CF0," & Number(textDots))
        ' ^BY sets the narrow module width in dots, a wide-to-narrow ratio of 3 and the default
        ' bar height. The symbology command follows, then the escaped data.
        Emit(FieldOrigin(x, y) & "^BY" & Number(narrow) & ",3," & Number(barHeight) & BarcodeCommand(symbology, barHeight, textDots > 0) & "^FH^FD" & Escape(value) & "^FS")
    End Sub

    ''' <summary>
    ''' Returns Nothing for any symbology not listed here. HasBarcode relies on this to tell
    ''' supported types from the rest.
    ''' </summary>
    Private Shared Function BarcodeCommand(symbology As BarcodeType, height As Integer, humanReadable As Boolean) As String
        Dim h As String = Number(height)
        Dim f As String = If(humanReadable, "Y", "N")
        Select Case symbology
            ' ^BC arguments: upright, height, interpretation line, no line above, no UCC check
            ' digit, automatic subset mode (A).
            Case BarcodeType.Code128 : Return "^BCN," & h & "," & f & ",N,N,A"
            ' ^B3: upright, no mod-43 check digit, height, interpretation line, no line above.
            Case BarcodeType.Code39 : Return "^B3N,N," & h & "," & f & ",N"
            Case BarcodeType.Ean13 : Return "^BEN," & h & "," & f & ",N"
            Case BarcodeType.Ean8 : Return "^B8N," & h & "," & f & ",N"
            ' ^BU: the final Y prints the check digit in the interpretation line.
            Case BarcodeType.UpcA : Return "^BUN," & h & "," & f & ",N,Y"
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' ^GB with the rounding 0-8 that gives the corner radius; a filled box is all border.
    ''' </summary>
    Protected Overrides Function PrintBox(rect As Rectangle, thickness As Integer, filled As Boolean, radiusDots As Integer) As Boolean
        Dim shorter As Integer = Math.Max(1, Math.Min(rect.Width, rect.Height))
        ' ZPL rounding runs from 0 (square) to 8 (fully round on the shorter side), so rounding =
        ' radius × 16 / shorter. Example: a 10-dot radius on a 40-dot side gives 4. Large radii
        ' are capped at 8.
        Dim rounding As Integer = Math.Min(8, CInt(Math.Round(radiusDots * 16.0 / shorter)))
        ' A filled box gets a border as thick as its shorter side, so the border covers the whole
        ' box. B is black.
        Emit(FieldOrigin(rect.X, rect.Y) & "^GB" & Number(rect.Width) & "," & Number(rect.Height) & "," & Number(If(filled, shorter, thickness)) & ",B," & Number(rounding) & "^FS")
        Return True
    End Function

    Protected Overrides Sub PrintLine(rect As Rectangle, thickness As Integer)
        If rect.Height = 0 Then
            ' The length is raised to at least the thickness, so a short or zero-length line still
            ' gives a thickness × thickness box.
            Emit(FieldOrigin(rect.X, rect.Y) & "^GB" & Number(Math.Max(thickness, rect.Width)) & "," & Number(thickness) & "," & Number(thickness) & "^FS")
        ElseIf rect.Width = 0 Then
            Emit(FieldOrigin(rect.X, rect.Y) & "^GB" & Number(thickness) & "," & Number(Math.Max(thickness, rect.Height)) & "," & Number(thickness) & "^FS")
        Else
            ' L leans like a backslash: from the top-left to the bottom-right corner.
            Emit(FieldOrigin(rect.X, rect.Y) & "^GD" & Number(rect.Width) & "," & Number(rect.Height) & "," & Number(thickness) & ",B,L^FS")
        End If
    End Sub

    ''' <summary>
    ''' The ^GFA total is given twice: once as the byte count and once as the graphic field count.
    ''' It is followed by the bytes per row and the data as two hex digits per byte; Replace removes
    ''' BitConverter's dashes, so {&amp;HFF, &amp;H00} becomes "FF00".
    ''' </summary>
    Protected Overrides Sub PrintGraphic(x As Integer, y As Integer, bytesPerRow As Integer, rows As Integer, bits As Byte())
        Dim total As String = Number(bits.Length)
        Emit(FieldOrigin(x, y) & "^GFA," & total & "," & total & "," & Number(bytesPerRow) & "," & BitConverter.ToString(bits).Replace("-", "") & "^FS")
    End Sub

    Private Shared Function FieldOrigin(x As Integer, y As Integer) As String
        ' Negative coordinates are clamped to 0 before they are written to ^FO.
        Return "^FO" & Number(Math.Max(0, x)) & "," & Number(Math.Max(0, y))
    End Function

    ''' <summary>
    ''' ^FH reads _XX as a hex byte, so _, ^ and ~ in the data cannot end the field.
    ''' </summary>
    Private Shared Function Escape(value As String) As String
        ' Underscores are replaced first, so the underscores added by the later replacements are
        ' not escaped again. Example: "a^b_c" becomes "a_5Eb_5Fc".
        Return value.Replace("_", "_5F").Replace("^", "_5E").Replace("~", "_7E")
    End Function
End Class
End Namespace
