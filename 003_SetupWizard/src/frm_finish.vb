Public Class frm_finish
    Private Sub frm_finish_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SetupWizardBranding.Apply(Me)
    End Sub

    ''' <summary>
    ''' The last step replaces the files step on screen and installs the application's services.
    ''' </summary>
    Private Sub frm_finish_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        frmcreatefiles.Hide()
        Using services As New FrmServiceProgress(frmcreatefiles.TextBox1.Text)
            services.ShowDialog()
        End Using
        Label2.Text = "The application was installed in:" & vbCrLf & frmcreatefiles.Application_path & vbCrLf & vbCrLf &
            "Select Finish to close the wizard."
    End Sub

    Private Sub btn_next_Click(sender As Object, e As EventArgs) Handles btn_next.Click
        ExitInstallation()
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        ExitInstallation()
    End Sub

    Private Sub frm_finish_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Nothing is left to go back to, so the X button ends the wizard too.
        If e.CloseReason = CloseReason.UserClosing Then ExitInstallation()
    End Sub
End Class
