Namespace My
    Partial Friend Class MyApplication
        ''' <summary>
        ''' SetupWizard.exe /upgrade runs the pending migrations on the saved connection with no user
        ''' and ends with the exit code of SetCliExitCode: 0 done, 2 failed, 3 cancelled.
        ''' </summary>
        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            If Not e.CommandLine.Any(Function(argument) String.Equals(argument, "/upgrade", StringComparison.OrdinalIgnoreCase)) Then Return

            CliUpgradeMode = True
            ' No window stays open: the program ends when the upgrade has run.
            e.Cancel = True
            SetCliExitCode(2)
            If Not load_connection_file(True) Then Return

            With frmupgradeprocess
                .cmbServer.Text = con.servername
                .txt_user_id.Text = con.userid
                .txt_password.Text = con.password
                .ComboBox2.Text = con.databasename
            End With
            Using wizard As New frm_upgrade_wizard With {.Old_Version = con.version, .AutoCloseOnComplete = True}
                wizard.ShowDialog()
            End Using
        End Sub
    End Class
End Namespace
