Imports System.ComponentModel

Namespace Models
''' <summary>
''' Text made from TextExpression, in which {Variable} tokens are filled from the label data.
''' </summary>
Public Class TextElement
    Inherits LabelElement

    <Category("Text")>
    Public Property TextExpression As String = ""

    <Category("Text"), TypeConverter(GetType(FontConverter.FontNameConverter))>
    Public Property FontName As String = "Arial"

    ''' <summary>
    ''' Command printers use points × vertical DPI × scale% / 72, at least 1 dot: 8 pt at 203 dpi
    ''' and 100% gives 23 dots.
    ''' </summary>
    <Category("Text")>
    Public Property FontSizePt As Single = 8.0F

    <Category("Text")>
    Public Property AutoFitMode As TextAutoFitMode = TextAutoFitMode.None

    ''' <summary>
    ''' Auto-fit lowers the height a dot at a time, stopping at this size's dots.
    ''' </summary>
    <Category("Text")>
    Public Property MinFontSizePt As Single = 5.0F

    ''' <summary>
    ''' Caps FontSizePt only when an auto-fit mode is on and this is above 0.
    ''' </summary>
    <Category("Text")>
    Public Property MaxFontSizePt As Single = 16.0F

    <Category("Text")>
    Public Property Bold As Boolean

    <Category("Text")>
    Public Property Italic As Boolean

    <Category("Text")>
    Public Property Underline As Boolean

    <Category("Text")>
    Public Property TextAlign As ContentAlignment = ContentAlignment.MiddleLeft

    ''' <summary>
    ''' HTML colour, for example #000000.
    ''' </summary>
    <Category("Text")>
    Public Property ForeColor As String = "#000000"

    ''' <summary>
    ''' True sends the text to command printers as a graphic.
    ''' </summary>
    <Category("Text")>
    Public Property RightToLeft As Boolean
End Class
End Namespace
