Namespace Rendering
''' <summary>
''' Millimetres to printer dots. A rectangle is converted edge by edge, so neighbouring elements
''' share their edges exactly.
''' </summary>
Public NotInheritable Class UnitConverter
    Private Const MmPerInch As Decimal = 25.4D

    Private Sub New()
    End Sub

    ''' <summary>
    ''' 25.4 mm at 203 dpi is 203 dots; halves round away from zero.
    ''' </summary>
    Public Shared Function MmToPixels(mm As Decimal, dpi As Integer) As Integer
        Return CInt(Math.Round(mm * dpi / MmPerInch, MidpointRounding.AwayFromZero))
    End Function

    Public Shared Function MmRectToPixelRect(xMm As Decimal, yMm As Decimal, widthMm As Decimal, heightMm As Decimal, dpi As Integer) As Rectangle
        Dim left As Integer = MmToPixels(xMm, dpi)
        Dim top As Integer = MmToPixels(yMm, dpi)
        Return Rectangle.FromLTRB(left, top, MmToPixels(xMm + widthMm, dpi), MmToPixels(yMm + heightMm, dpi))
    End Function
End Class
End Namespace
