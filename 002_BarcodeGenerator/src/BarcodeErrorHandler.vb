' Turns a failure into a BarcodeError and passes it to the caller's OnError callback through
' Notify. It then either throws a BarcodeException or returns a failed response, depending on
' ThrowOnError.
Option Strict On
Option Explicit On

Friend NotInheritable Class BarcodeErrorHandler
    Private Sub New()
    End Sub

    Public Shared Function Fail(Of T)(options As BarcodeOptions, code As BarcodeErrorCode, message As String, Optional ex As Exception = Nothing, Optional details As String = "", Optional severity As BarcodeErrorSeverity = BarcodeErrorSeverity.Fatal) As BarcodeResponse(Of T)
        Dim err = New BarcodeError(code, message, severity, ex, details)
        Notify(options, err)
        ' When options is Nothing, nothing is thrown and the failed response is returned.
        If options IsNot Nothing AndAlso options.ThrowOnError Then
            Throw New BarcodeException(err, ex)
        End If

        Return BarcodeResponse(Of T).Fail(err, Nothing)
    End Function

    Public Shared Sub Notify(options As BarcodeOptions, err As BarcodeError)
        If options IsNot Nothing AndAlso options.OnError IsNot Nothing Then
            ' Any exception from the callback is discarded, so Fail still reaches its throw or its
            ' return.
            Try
                options.OnError.Invoke(err)
            Catch
            End Try
        End If
    End Sub
End Class
