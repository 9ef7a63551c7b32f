Imports System.ComponentModel

Namespace Models
''' <summary>
''' The label's size and resolution. The margins and the printable-area flag are used when the
''' label is placed on a printer's page.
''' </summary>
<TypeConverter(GetType(ExpandableObjectConverter))>
Public Class LabelPage
    Public Property WidthMm As Decimal = 50D
    Public Property HeightMm As Decimal = 30D
    Public Property Dpi As Integer = 203
    Public Property PrintMarginLeftMm As Decimal
    Public Property PrintMarginTopMm As Decimal
    Public Property PrintMarginRightMm As Decimal
    Public Property PrintMarginBottomMm As Decimal
    Public Property RespectPrinterPrintableArea As Boolean
    Public Property BackgroundColor As String = "#FFFFFF"
    Public Property ShowGuideBorder As Boolean
    Public Property GuideBorderThicknessDots As Integer = 1

    Public Overrides Function ToString() As String
        Return String.Format(CultureInfo.InvariantCulture, "{0:0.##} x {1:0.##} mm, {2} dpi", WidthMm, HeightMm, Dpi)
    End Function
End Class
End Namespace
