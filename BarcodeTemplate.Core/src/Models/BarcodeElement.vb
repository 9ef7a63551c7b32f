Imports System.ComponentModel
Imports BarcodeGenerator

Namespace Models
''' <summary>
''' A barcode drawn by the barcode generator from ValueExpression, filled from the label data.
''' </summary>
Public Class BarcodeElement
    Inherits LabelElement

    <Category("Barcode")>
    Public Property ValueExpression As String = "{Barcode}"

    <Category("Barcode")>
    Public Property AutoDetectMode As BarcodeAutoDetectMode = BarcodeAutoDetectMode.Off

    <Category("Barcode")>
    Public Property Symbology As BarcodeType = BarcodeType.Code128

    <Category("Barcode")>
    Public Property VisualStyle As BarcodeVisualStyle = BarcodeVisualStyle.Auto

    <Category("Barcode")>
    Public Property ShowText As Boolean = True

    ''' <summary>
    ''' Blank space on each side of the symbol, in dots.
    ''' </summary>
    <Category("Barcode")>
    Public Property QuietZonePixels As Integer = 10

    <Category("Barcode")>
    Public Property AutoCheckDigit As Boolean = True

    <Category("Barcode"), TypeConverter(GetType(FontConverter.FontNameConverter))>
    Public Property FontName As String = "Arial"

    ''' <summary>
    ''' Size of the human-readable text in points.
    ''' </summary>
    <Category("Barcode")>
    Public Property FontSize As Single = 8.0F

    ''' <summary>
    ''' The symbology used for a value: Symbology, or the one AutoDetectMode finds for it. The
    ''' Auto symbology detects as Smart when AutoDetectMode is Off.
    ''' </summary>
    Public Function EffectiveSymbology(value As String) As BarcodeType
        Dim mode As BarcodeAutoDetectMode = AutoDetectMode
        If mode = BarcodeAutoDetectMode.Off AndAlso Symbology = BarcodeType.Auto Then
            mode = BarcodeAutoDetectMode.Smart
        End If
        If mode = BarcodeAutoDetectMode.Off Then Return Symbology

        Dim text As String = If(value, "")
        If text.Length > 0 AndAlso text.All(Function(c) c >= "0"c AndAlso c <= "9"c) AndAlso HasValidCheckDigit(text) Then
            Select Case text.Length
                Case 8 : Return BarcodeType.Ean8
                Case 12 : Return BarcodeType.UpcA
                Case 13 : Return BarcodeType.Ean13
                Case 14 : Return BarcodeType.Itf14
            End Select
        End If

        If mode = BarcodeAutoDetectMode.Smart AndAlso text.Length > 0 Then
            If text.Any(Function(c) c < " "c OrElse c > "~"c) Then Return BarcodeType.QrCode
            Return BarcodeType.Code128
        End If

        ' Nothing matched: the element's own Symbology, or Code 128 in place of Auto.
        Return If(Symbology = BarcodeType.Auto, BarcodeType.Code128, Symbology)
    End Function

    ''' <summary>
    ''' GS1 mod-10: weights 3 and 1 from the right, the last digit being the check digit.
    ''' </summary>
    Private Shared Function HasValidCheckDigit(digits As String) As Boolean
        Dim sum As Integer = 0
        For i As Integer = digits.Length - 2 To 0 Step -1
            Dim weight As Integer = If((digits.Length - 2 - i) Mod 2 = 0, 3, 1)
            sum += (AscW(digits(i)) - 48) * weight
        Next
        Return (10 - sum Mod 10) Mod 10 = AscW(digits(digits.Length - 1)) - 48
    End Function
End Class
End Namespace
