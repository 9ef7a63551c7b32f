Imports System.Data.SqlClient
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Serialization
Imports BarcodeTemplate.Data.SqlServer.Models

''' <summary>
''' Label templates in dbo.LabelTemplates: one row per company code and template code, with the
''' names, the printer mode and the XML from XmlTemplateSerializer.
''' </summary>
Public Class TemplateRepository
    Private ReadOnly _connectionFactory As ConnectionFactory
    ''' <summary>
    ''' Turns templates into the XML kept in TemplateXml and back.
    ''' </summary>
    Private ReadOnly _serializer As XmlTemplateSerializer

    ''' <summary>
    ''' Nothing as the serializer uses a new XmlTemplateSerializer.
    ''' </summary>
    Public Sub New(connectionFactory As ConnectionFactory, serializer As XmlTemplateSerializer)
        _connectionFactory = connectionFactory
        ' A Nothing serializer is replaced with a new XmlTemplateSerializer.
        _serializer = If(serializer, New XmlTemplateSerializer())
    End Sub

    ''' <summary>
    ''' Updates the company's row for the template code, or inserts it when there is none.
    ''' </summary>
    Public Sub Save(companyCode As String, template As LabelTemplate, printerMode As PrinterMode)
        ' The XML is built before any connection opens, so a serializer failure touches no row.
        Dim xml As String = _serializer.Serialize(template)

        Using connection As SqlConnection = _connectionFactory.OpenConnection()
            ' The UPDATE is tried first. The row key is the trimmed company code and template
            ' code, so codes that differ only in outer spaces share a row.
            Using command As New SqlCommand("UPDATE dbo.LabelTemplates SET TemplateNameEn = @TemplateNameEn, TemplateNameAr = @TemplateNameAr, PrinterMode = @PrinterMode, TemplateXml = @TemplateXml, UpdatedAt = @UpdatedAt WHERE CompanyCode = @CompanyCode AND TemplateCode = @TemplateCode", connection)
                command.Parameters.AddWithValue("@CompanyCode", If(companyCode, "").Trim())
                ' A template with no code saves under "".
                command.Parameters.AddWithValue("@TemplateCode", If(template.TemplateCode, "").Trim())
                command.Parameters.AddWithValue("@TemplateNameEn", If(template.TemplateNameEn, ""))
                command.Parameters.AddWithValue("@TemplateNameAr", If(template.TemplateNameAr, ""))
                ' The enum is stored as its integer and cast back in List.
                command.Parameters.AddWithValue("@PrinterMode", Convert.ToInt32(printerMode))
                command.Parameters.AddWithValue("@TemplateXml", xml)
                ' UpdatedAt is local time, not UTC.
                command.Parameters.AddWithValue("@UpdatedAt", DateTime.Now)

                ' Zero rows updated means no row exists, so the same parameters are reused for the
                ' INSERT.
                If command.ExecuteNonQuery() = 0 Then
                    command.CommandText = "INSERT INTO dbo.LabelTemplates (CompanyCode, TemplateCode, TemplateNameEn, TemplateNameAr, PrinterMode, TemplateXml, UpdatedAt) VALUES (@CompanyCode, @TemplateCode, @TemplateNameEn, @TemplateNameAr, @PrinterMode, @TemplateXml, @UpdatedAt)"
                    command.ExecuteNonQuery()
                End If
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The company's templates ordered by code, without their XML.
    ''' </summary>
    Public Function List(companyCode As String) As List(Of TemplateRecord)
        Dim records As New List(Of TemplateRecord)()

        Using connection As SqlConnection = _connectionFactory.OpenConnection()
            ' TemplateXml is left out; only Load reads it.
            Using command As New SqlCommand("SELECT CompanyCode, TemplateCode, TemplateNameEn, TemplateNameAr, PrinterMode, UpdatedAt FROM dbo.LabelTemplates WHERE CompanyCode = @CompanyCode ORDER BY TemplateCode", connection)
                command.Parameters.AddWithValue("@CompanyCode", If(companyCode, "").Trim())
                Using reader As SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        ' A null UpdatedAt becomes DateTime.MinValue. Null name or code columns
                        ' come back as "" through Convert.ToString.
                        records.Add(New TemplateRecord() With {
                            .CompanyCode = Convert.ToString(reader("CompanyCode")),
                            .TemplateCode = Convert.ToString(reader("TemplateCode")),
                            .TemplateNameEn = Convert.ToString(reader("TemplateNameEn")),
                            .TemplateNameAr = Convert.ToString(reader("TemplateNameAr")),
                            .PrinterMode = CType(Convert.ToInt32(reader("PrinterMode")), PrinterMode),
                            .UpdatedAt = If(IsDBNull(reader("UpdatedAt")), DateTime.MinValue, Convert.ToDateTime(reader("UpdatedAt")))
                        })
                    End While
                End Using
            End Using
        End Using

        Return records
    End Function

    ''' <summary>
    ''' Nothing when the company has no template with that code.
    ''' </summary>
    Public Function Load(companyCode As String, templateCode As String) As LabelTemplate
        Using connection As SqlConnection = _connectionFactory.OpenConnection()
            ' One row per company code and template code is expected.
            Using command As New SqlCommand("SELECT TemplateXml FROM dbo.LabelTemplates WHERE CompanyCode = @CompanyCode AND TemplateCode = @TemplateCode", connection)
                command.Parameters.AddWithValue("@CompanyCode", If(companyCode, "").Trim())
                command.Parameters.AddWithValue("@TemplateCode", If(templateCode, "").Trim())
                ' ExecuteScalar returns Nothing when no row matches and DBNull when TemplateXml is
                ' null. Both lead to Nothing.
                Dim xml As Object = command.ExecuteScalar()
                If xml Is Nothing OrElse IsDBNull(xml) Then Return Nothing
                ' The stored XML is handed to the same serializer that Save used.
                Return _serializer.Deserialize(Convert.ToString(xml))
            End Using
        End Using
    End Function
End Class
