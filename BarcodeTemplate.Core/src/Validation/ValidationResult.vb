Namespace Validation
''' <summary>
''' What TemplateValidator or BarcodeValidator found. Errors make a label wrong or unprintable;
''' warnings are worth a look before printing.
''' </summary>
Public Class ValidationResult
    Public Property Errors As List(Of String) = New List(Of String)()
    Public Property Warnings As List(Of String) = New List(Of String)()

    ''' <summary>
    ''' Info issues are left out: the designer lists errors and warnings only.
    ''' </summary>
    Friend Shared Function FromIssues(issues As IEnumerable(Of PreflightIssue)) As ValidationResult
        Dim result As New ValidationResult()
        For Each issue As PreflightIssue In issues
            If issue.Severity = PreflightIssueSeverity.Error Then result.Errors.Add(issue.Message)
            If issue.Severity = PreflightIssueSeverity.Warning Then result.Warnings.Add(issue.Message)
        Next
        Return result
    End Function
End Class
End Namespace
