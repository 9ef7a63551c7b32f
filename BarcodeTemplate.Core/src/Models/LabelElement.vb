Imports System.ComponentModel

Namespace Models
''' <summary>
''' Base of every element on a label. Position and size are millimetres from the page's top-left
''' corner; Elements(0) of the template is drawn first, at the back.
''' </summary>
Public MustInherit Class LabelElement
    ''' <summary>
    ''' 32 hex digits without hyphens, as the designer gives its copies.
    ''' </summary>
    <Category("Design"), ReadOnlyAttribute(True)>
    Public Property Id As String = Guid.NewGuid().ToString("N")

    <Category("Design")>
    Public Property Name As String = ""

    <Category("Layout")>
    Public Property Xmm As Decimal

    <Category("Layout")>
    Public Property Ymm As Decimal

    <Category("Layout")>
    Public Property WidthMm As Decimal = 10D

    <Category("Layout")>
    Public Property HeightMm As Decimal = 5D

    <Category("Layout")>
    Public Property Rotation As ElementRotation = ElementRotation.Rotate0

    <Category("Design")>
    Public Property Locked As Boolean

    <Category("Design")>
    Public Property Visible As Boolean = True
End Class
End Namespace
