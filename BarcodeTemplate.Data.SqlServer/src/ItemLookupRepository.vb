Imports System.Data.SqlClient
Imports BarcodeTemplate.Core.Data

''' <summary>
''' Searches the ERP items in dbo.Items for the designer's item look-up. Columns named like the
''' LabelData members fill them; every other column goes into LabelData.Extra.
''' </summary>
Public Class ItemLookupRepository
    ''' <summary>
    ''' Opens a fresh connection for each search; the factory's caller owns and disposes it.
    ''' </summary>
    Private ReadOnly _connectionFactory As ConnectionFactory

    Public Sub New(connectionFactory As ConnectionFactory)
        _connectionFactory = connectionFactory
    End Sub

    ''' <summary>
    ''' Items whose barcode, item code, English or Arabic name contains the text. A blank company
    ''' code searches every company.
    ''' </summary>
    Public Function Search(companyCode As String, searchText As String) As List(Of LabelData)
        Dim items As New List(Of LabelData)()

        Using connection As SqlConnection = _connectionFactory.OpenConnection()
            ' "@CompanyCode = ''" lets a blank company code match every row. SELECT * hands every
            ' column to ReadItem. A blank search gives "%%", which matches any row where one of
            ' the four columns is not null. A % or _ in the search text works as a wildcard.
            Using command As New SqlCommand("SELECT * FROM dbo.Items WHERE (@CompanyCode = '' OR CompanyCode = @CompanyCode) AND (Barcode LIKE @Pattern OR ItemCode LIKE @Pattern OR ProductName LIKE @Pattern OR ProductNameAr LIKE @Pattern) ORDER BY ItemCode", connection)
                ' Nothing becomes "" before trimming. Parameters keep the search text out of the
                ' SQL itself.
                command.Parameters.AddWithValue("@CompanyCode", If(companyCode, "").Trim())
                command.Parameters.AddWithValue("@Pattern", "%" & If(searchText, "").Trim() & "%")
                ' All rows are read into the list before the reader and connection are disposed.
                Using reader As SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        items.Add(ReadItem(reader))
                    End While
                End Using
            End Using
        End Using

        Return items
    End Function

    Private Shared Function ReadItem(reader As SqlDataReader) As LabelData
        Dim data As New LabelData()

        ' Each column is visited. DBNull values are skipped, so the member keeps its LabelData
        ' default.
        For index As Integer = 0 To reader.FieldCount - 1
            Dim value As Object = reader.GetValue(index)
            If IsDBNull(value) Then Continue For

            ' Column names match case-insensitively; for example a column "itemcode" fills
            ' ItemCode.
            Select Case reader.GetName(index).ToUpperInvariant()
                Case "BARCODE" : data.Barcode = Convert.ToString(value)
                Case "ITEMCODE" : data.ItemCode = Convert.ToString(value)
                Case "PRODUCTNAME" : data.ProductName = Convert.ToString(value)
                Case "PRODUCTNAMEAR" : data.ProductNameAr = Convert.ToString(value)
                ' Numeric and date columns go through Convert. A value that does not convert
                ' throws and ends the whole search.
                Case "PRICE" : data.Price = Convert.ToDecimal(value)
                Case "CURRENCY" : data.Currency = Convert.ToString(value)
                Case "COMPANYNAME" : data.CompanyName = Convert.ToString(value)
                Case "QUANTITY" : data.Quantity = Convert.ToDecimal(value)
                Case "WEIGHT" : data.Weight = Convert.ToDecimal(value)
                Case "BATCHNO" : data.BatchNo = Convert.ToString(value)
                Case "PRODATE" : data.ProDate = Convert.ToDateTime(value)
                Case "EXPDATE" : data.ExpDate = Convert.ToDateTime(value)
                ' Unknown columns are stored under their original name with the raw value.
                Case Else : data.Extra(reader.GetName(index)) = value
            End Select
        Next

        Return data
    End Function
End Class
