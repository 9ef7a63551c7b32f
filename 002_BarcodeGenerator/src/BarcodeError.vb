' Holds a structured error record (code, severity, message, free-text details, and the exception's
' type name and stack trace) and a BarcodeException that carries such a record when it has to be
' thrown. BarcodeException never leaves its record empty: a null record is replaced with an
' Unknown, Fatal one.
Imports System

Public Class BarcodeError
    Public Property Code As BarcodeErrorCode = BarcodeErrorCode.None
    Public Property Severity As BarcodeErrorSeverity = BarcodeErrorSeverity.Info
    Public Property Message As String = String.Empty
    Public Property Details As String = String.Empty
    Public Property ExceptionType As String = String.Empty
    Public Property StackTrace As String = String.Empty

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Unlike the parameterless constructor, which leaves Severity at Info, this one defaults to
    ''' Fatal. Null message or details become empty strings, so the string properties are never
    ''' Nothing.
    ''' </summary>
    Public Sub New(ByVal code As BarcodeErrorCode,
                   ByVal message As String,
                   Optional ByVal severity As BarcodeErrorSeverity = BarcodeErrorSeverity.Fatal,
                   Optional ByVal ex As Exception = Nothing,
                   Optional ByVal details As String = "")
        Me.Code = code
        Me.Message = If(message, String.Empty)
        Me.Severity = severity
        Me.Details = If(details, String.Empty)

        ' Only the exception's full type name and stack trace are kept, not the exception object
        ' itself.
        If ex IsNot Nothing Then
            ExceptionType = ex.GetType().FullName
            StackTrace = ex.StackTrace
        Else
            ExceptionType = String.Empty
            StackTrace = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Whitespace-only Details count as absent. For example, InvalidLength with message "Too short"
    ''' gives "InvalidLength: Too short", and adding details "Type=Ean13" gives "InvalidLength: Too
    ''' short (Type=Ean13)".
    ''' </summary>
    Public Overrides Function ToString() As String
        If String.IsNullOrWhiteSpace(Details) Then
            Return String.Format("{0}: {1}", Code, Message)
        End If

        Return String.Format("{0}: {1} ({2})", Code, Message, Details)
    End Function
End Class

Public Class BarcodeException
    Inherits Exception

    Public ReadOnly Property BarcodeError As BarcodeError

    Public Sub New(ByVal errorInfo As BarcodeError)
        ' The base message is the record's ToString text, so Exception.Message matches what the
        ' record reports.
        MyBase.New(If(errorInfo Is Nothing, "Barcode error", errorInfo.ToString()))
        BarcodeError = If(errorInfo, New BarcodeError(BarcodeErrorCode.Unknown, "Barcode error", BarcodeErrorSeverity.Fatal))
    End Sub

    Public Sub New(ByVal errorInfo As BarcodeError, ByVal inner As Exception)
        MyBase.New(If(errorInfo Is Nothing, "Barcode error", errorInfo.ToString()), inner)
        ' The substitute record in this overload also captures the inner exception's type name and
        ' stack trace.
        BarcodeError = If(errorInfo, New BarcodeError(BarcodeErrorCode.Unknown, "Barcode error", BarcodeErrorSeverity.Fatal, inner))
    End Sub
End Class
