Imports System.Text

Namespace Validation
''' <summary>
''' The findings of one preflight run, template-level first, then sample by sample.
''' </summary>
Public Class PreflightReport
    Private ReadOnly _sampleCount As Integer

    Public Property Issues As List(Of PreflightIssue) = New List(Of PreflightIssue)()

    Friend Sub New(sampleCount As Integer)
        _sampleCount = sampleCount
    End Sub

    Public Function SummaryText() As String
        Dim errors As Integer = CountOf(PreflightIssueSeverity.Error)
        Dim warnings As Integer = CountOf(PreflightIssueSeverity.Warning)
        Dim notes As Integer = CountOf(PreflightIssueSeverity.Info)
        If errors + warnings + notes = 0 Then
            Return String.Format(CultureInfo.InvariantCulture, "No issues found in {0} sample(s).", _sampleCount)
        End If
        Return String.Format(CultureInfo.InvariantCulture, "{0} error(s), {1} warning(s) and {2} note(s) in {3} sample(s).", errors, warnings, notes, _sampleCount)
    End Function

    ''' <summary>
    ''' A header, then one line per issue. Every field is quoted with inner quotes doubled, so
    ''' commas, quotes and line breaks in a message stay in their field.
    ''' </summary>
    Public Function ToCsv() As String
        Dim sb As New StringBuilder()
        sb.Append("Severity,Category,Sample,Element,Message").Append(vbCrLf)
        For Each issue As PreflightIssue In Issues
            If issue Is Nothing Then Continue For
            Dim fields As String() = {issue.Severity.ToString(), issue.Category, issue.SampleName, issue.ElementName, issue.Message}
            sb.Append(String.Join(",", fields.Select(Function(f) """" & If(f, "").Replace("""", """""") & """"))).Append(vbCrLf)
        Next
        Return sb.ToString()
    End Function

    Private Function CountOf(severity As PreflightIssueSeverity) As Integer
        Return Issues.Where(Function(i) i IsNot Nothing).Count(Function(i) i.Severity = severity)
    End Function
End Class
End Namespace
