Namespace Data
''' <summary>
''' The values one printed label is filled with. Each property is a template variable of the same
''' name ({Barcode}, {Price:0.000}, ...); Extra holds any further {Key}.
''' </summary>
Public Class LabelData
    Public Property Barcode As String = ""
    Public Property ItemCode As String = ""
    Public Property ProductName As String = ""
    Public Property ProductNameAr As String = ""
    Public Property CompanyName As String = ""
    Public Property Price As Decimal
    Public Property Currency As String = ""
    Public Property Quantity As Decimal
    Public Property Weight As Decimal
    Public Property BatchNo As String = ""
    Public Property ProDate As Date?
    Public Property ExpDate As Date?
    Public Property Extra As Dictionary(Of String, Object) = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
End Class
End Namespace
