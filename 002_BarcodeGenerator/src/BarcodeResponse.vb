' A result envelope with a success flag, a value, an error record and a warning list, built
' through the Ok and Fail factories. The constructor makes Warnings and ErrorInfo non-null, so a
' successful response carries an empty BarcodeError (Code None, Severity Info) rather than
' Nothing.
Imports System.Collections.Generic

Public Class BarcodeResponse(Of T)
    Public Property Success As Boolean
    Public Property Value As T
    Public Property ErrorInfo As BarcodeError
    Public Property Warnings As List(Of String)

    Public Sub New()
        Warnings = New List(Of String)()
        ErrorInfo = New BarcodeError()
    End Sub

    Public Shared Function Ok(ByVal value As T,
                              Optional ByVal warnings As IEnumerable(Of String) = Nothing) As BarcodeResponse(Of T)
        Dim response As New BarcodeResponse(Of T)()
        response.Success = True
        response.Value = value

        If warnings IsNot Nothing Then
            ' AddRange copies the warnings at this point, so later changes to the source
            ' collection do not show up in the response.
            response.Warnings.AddRange(warnings)
        End If

        Return response
    End Function

    Public Shared Function Fail(ByVal errorInfo As BarcodeError,
                                Optional ByVal warnings As IEnumerable(Of String) = Nothing) As BarcodeResponse(Of T)
        Dim response As New BarcodeResponse(Of T)()
        response.Success = False
        ' A failed response keeps Value at the default of T, such as Nothing or False. A null
        ' record is replaced with Unknown, which gets the constructor's Fatal default severity.
        response.ErrorInfo = If(errorInfo, New BarcodeError(BarcodeErrorCode.Unknown, "Unknown barcode error"))

        If warnings IsNot Nothing Then
            response.Warnings.AddRange(warnings)
        End If

        Return response
    End Function
End Class
