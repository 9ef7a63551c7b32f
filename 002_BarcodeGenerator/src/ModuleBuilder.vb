' Appends bar and space modules to a linear module list, either from a pattern string or as a run
' of one value.
Option Strict On
Option Explicit On

Friend NotInheritable Class ModuleBuilder
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Any character other than oneChar counts as a space, so "1101" adds bar, bar, space, bar.
    ''' </summary>
    Public Shared Sub AppendPattern(modules As List(Of Boolean), pattern As String, Optional oneChar As Char = "1"c)
        For Each ch In pattern
            modules.Add(ch = oneChar)
        Next
    End Sub

    ''' <summary>
    ''' A width of 0 or less adds nothing.
    ''' </summary>
    Public Shared Sub AppendModules(modules As List(Of Boolean), isBar As Boolean, width As Integer)
        For i = 1 To width
            modules.Add(isBar)
        Next
    End Sub

End Class
