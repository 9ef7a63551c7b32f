Imports BarcodeTemplate.Core.Data

Namespace Validation
''' <summary>
''' One set of label values the preflight prints the template with. The five shown fields are
''' the ones the QA dialogs list; the other LabelData fields of the data it was made from are kept.
''' </summary>
Public Class PreflightSample
    Private _data As LabelData

    Public Property Name As String = ""
    Public Property Barcode As String = ""
    Public Property ProductName As String = ""
    Public Property Price As Decimal
    Public Property Currency As String = ""

    ''' <summary>
    ''' The designer's sample presets, in its order: normal retail data, then the cases that break
    ''' labels (a long name, Arabic text, an EAN value, a URL, a zero price).
    ''' </summary>
    Public Shared Function CreateDefaultSamples() As List(Of PreflightSample)
        Dim arabicName As String = "منتج تجريبي طويل"
        Return New List(Of PreflightSample) From {
            Create("Retail normal", "123456789012", "Sample Product", 1.5D, "BD"),
            Create("Long product name", "123456789012", "Premium Imported Extra Long Product Name 500g", 12.345D, "BD"),
            Create("Arabic product name", "123456789012", arabicName, 1.5D, "د.ب", New LabelData() With {.ProductNameAr = arabicName}),
            Create("EAN / UPC test", "6291041500213", "Scanner Test Item", 0.95D, "BD"),
            Create("QR URL test", "https://example.com/item/123456789012", "QR Link Item", 3.25D, "BD"),
            Create("Zero price", "000000000000", "Free Sample", 0D, "BD")
        }
    End Function

    ''' <summary>
    ''' Nothing when there is no data, so callers can offer "the current sample" only when one exists.
    ''' </summary>
    Public Shared Function FromLabelData(name As String, data As LabelData) As PreflightSample
        If data Is Nothing Then Return Nothing
        Return Create(If(name, ""), data.Barcode, data.ProductName, data.Price, data.Currency, data)
    End Function

    ''' <summary>
    ''' A new LabelData each call: the kept fields with the five shown ones on top.
    ''' </summary>
    Public Function ToLabelData() As LabelData
        Dim source As LabelData = If(_data, New LabelData())
        Dim data As New LabelData() With {
            .Barcode = If(Barcode, ""),
            .ItemCode = source.ItemCode,
            .ProductName = If(ProductName, ""),
            .ProductNameAr = source.ProductNameAr,
            .CompanyName = source.CompanyName,
            .Price = Price,
            .Currency = If(Currency, ""),
            .Quantity = source.Quantity,
            .Weight = source.Weight,
            .BatchNo = source.BatchNo,
            .ProDate = source.ProDate,
            .ExpDate = source.ExpDate
        }
        If source.Extra IsNot Nothing Then
            For Each pair In source.Extra
                data.Extra(pair.Key) = pair.Value
            Next
        End If
        Return data
    End Function

    Private Shared Function Create(name As String, barcode As String, productName As String, price As Decimal, currency As String,
                                   Optional data As LabelData = Nothing) As PreflightSample
        Return New PreflightSample() With {
            .Name = name,
            .Barcode = If(barcode, ""),
            .ProductName = If(productName, ""),
            .Price = price,
            .Currency = If(currency, ""),
            ._data = data
        }
    End Function
End Class
End Namespace
