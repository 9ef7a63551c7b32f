Imports System.Text.RegularExpressions
Imports BarcodeTemplate.Core.Data

Namespace Rendering
''' <summary>
''' Fills the {Variable} and {Variable:format} tokens of an expression from a LabelData: the
''' names of its properties, then the keys of Extra. Numbers and dates use the invariant culture
''' and any .NET format after the colon, so {Price:0.000} gives 1.500 and
''' {ExpDate:dd/MM/yyyy} gives 31/12/2025 on every machine. An unknown token is left as written.
''' </summary>
Public Class TemplateVariableResolver
    Private Shared ReadOnly TokenPattern As New Regex("\{(?<name>[^{}:]+)(?::(?<format>[^{}]*))?\}", RegexOptions.Compiled)

    Public Function Resolve(expression As String, data As LabelData) As String
        If String.IsNullOrEmpty(expression) Then Return ""
        Dim source As LabelData = If(data, New LabelData())

        Return TokenPattern.Replace(expression,
            Function(match As Match)
                Dim value As Object = Nothing
                If Not TryGetValue(source, match.Groups("name").Value.Trim(), value) Then Return match.Value
                Return FormatValue(value, If(match.Groups("format").Success, match.Groups("format").Value, Nothing))
            End Function)
    End Function

    Private Shared Function TryGetValue(data As LabelData, name As String, ByRef value As Object) As Boolean
        Select Case name.ToUpperInvariant()
            Case "BARCODE" : value = data.Barcode
            Case "ITEMCODE" : value = data.ItemCode
            Case "PRODUCTNAME" : value = data.ProductName
            Case "PRODUCTNAMEAR" : value = data.ProductNameAr
            Case "COMPANYNAME" : value = data.CompanyName
            Case "PRICE" : value = data.Price
            Case "CURRENCY" : value = data.Currency
            Case "QUANTITY" : value = data.Quantity
            Case "WEIGHT" : value = data.Weight
            Case "BATCHNO" : value = data.BatchNo
            Case "PRODATE" : value = data.ProDate
            Case "EXPDATE" : value = data.ExpDate
            Case Else
                If data.Extra Is Nothing Then Return False
                If data.Extra.TryGetValue(name, value) Then Return True
                ' Extra may come with a case-sensitive comparer (the designer loads it from
                ' resources), so a second look ignores case.
                Dim key As String = data.Extra.Keys.FirstOrDefault(Function(k) String.Equals(k, name, StringComparison.OrdinalIgnoreCase))
                If key Is Nothing Then Return False
                value = data.Extra(key)
        End Select
        Return True
    End Function

    ''' <summary>
    ''' A date without a format is written dd/MM/yyyy; a missing value is empty.
    ''' </summary>
    Private Shared Function FormatValue(value As Object, format As String) As String
        If value Is Nothing Then Return ""
        If TypeOf value Is Date AndAlso String.IsNullOrEmpty(format) Then format = "dd/MM/yyyy"
        Dim formattable = TryCast(value, IFormattable)
        If formattable IsNot Nothing AndAlso Not String.IsNullOrEmpty(format) Then
            Return formattable.ToString(format, CultureInfo.InvariantCulture)
        End If
        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function
End Class
End Namespace
