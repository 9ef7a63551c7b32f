Imports System.IO

''' <summary>
''' One product name and look for every step of the wizard.
''' </summary>
Public NotInheritable Class SetupWizardBranding
    Public Const ProductName As String = "ZendeTix ERP Softwares"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Puts the product name in the header and the caption, keeps the step badge inside the
    ''' header, and gives the form the program's icon. Safe to call more than once.
    ''' </summary>
    Public Shared Sub Apply(form As Form)
        Dim title As Control = FindControl(form, "HeaderTitleLabel")
        If title IsNot Nothing Then title.Text = ProductName

        Dim subtitle As Control = FindControl(form, "HeaderSubtitleLabel")
        form.Text = If(subtitle Is Nothing OrElse subtitle.Text = "", ProductName & " Setup", ProductName & " Setup - " & subtitle.Text)

        ' Some designers place the badge past the right edge of the header, where it is not seen.
        Dim stage As Control = FindControl(form, "HeaderStagePanel")
        If stage IsNot Nothing AndAlso stage.Parent IsNot Nothing Then
            stage.Left = stage.Parent.ClientSize.Width - stage.Width - 16
        End If

        code.ApplyFormIcon(form)
    End Sub

    ''' <summary>
    ''' Program Files\ZendeTix\ERP Softwares (the local application data folder where the system
    ''' has no Program Files folder).
    ''' </summary>
    Public Shared Function DefaultInstallFolder() As String
        Dim root As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
        If root = "" Then root = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        Return Path.Combine(root, "ZendeTix", "ERP Softwares")
    End Function

    Private Shared Function FindControl(form As Form, name As String) As Control
        Dim found As Control() = form.Controls.Find(name, True)
        Return If(found.Length = 0, Nothing, found(0))
    End Function
End Class
