Imports System.ComponentModel

Namespace Models
''' <summary>
''' A line from the top-left to the bottom-right corner of its box; a height of 0 gives a
''' horizontal line and a width of 0 a vertical one.
''' </summary>
Public Class LineElement
    Inherits LabelElement

    <Category("Line")>
    Public Property ThicknessDots As Integer = 1

    <Category("Line")>
    Public Property LineStyle As LineStyle = LineStyle.Solid

    <Category("Line")>
    Public Property LineColor As String = "#000000"
End Class
End Namespace
