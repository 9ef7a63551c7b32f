Imports System.ComponentModel

Namespace Models
''' <summary>
''' A box; a blank FillColor leaves its inside transparent.
''' </summary>
Public Class RectangleElement
    Inherits LabelElement

    ''' <summary>
    ''' Values of 0 or less, with no dark fill, make command printers print nothing for the box.
    ''' </summary>
    <Category("Rectangle")>
    Public Property BorderThicknessDots As Integer = 1

    <Category("Rectangle")>
    Public Property BorderLineStyle As LineStyle = LineStyle.Solid

    ''' <summary>
    ''' A non-Solid style makes command printers send the box as a graphic.
    ''' </summary>
    <Category("Rectangle")>
    Public Property BorderColor As String = "#000000"

    ''' <summary>
    ''' Fills only when darker than the profile's monochrome threshold.
    ''' </summary>
    <Category("Rectangle")>
    Public Property FillColor As String = ""

    <Category("Rectangle")>
    Public Property CornerRadiusMm As Decimal
End Class
End Namespace
