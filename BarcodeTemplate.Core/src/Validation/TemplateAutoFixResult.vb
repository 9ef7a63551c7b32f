Namespace Validation
''' <summary>
''' What TemplateAutoFixer changed, and the issues it left for the user to mend.
''' </summary>
Public Class TemplateAutoFixResult
    Public Property Changes As List(Of String) = New List(Of String)()
    Public Property Warnings As List(Of String) = New List(Of String)()

    Public ReadOnly Property HasChanges As Boolean
        Get
            ' Also false when Changes has been replaced with Nothing.
            Return Changes IsNot Nothing AndAlso Changes.Count > 0
        End Get
    End Property

    Public Function SummaryText() As String
        Dim changed As Integer = If(Changes Is Nothing, 0, Changes.Count)
        Dim left As Integer = If(Warnings Is Nothing, 0, Warnings.Count)
        ' With 2 changes and 1 warning this reads "Applied 2 automatic fix(es). 1 issue(s) need a
        ' manual change."
        Dim text As String = If(changed = 0, "No automatic fix applied.", String.Format(CultureInfo.InvariantCulture, "Applied {0} automatic fix(es).", changed))
        If left > 0 Then text &= String.Format(CultureInfo.InvariantCulture, " {0} issue(s) need a manual change.", left)
        Return text
    End Function
End Class
End Namespace
