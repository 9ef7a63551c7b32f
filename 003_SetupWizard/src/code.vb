''' <summary>
''' The wizard's shared state: one instance of each step form, the saved-connection registry, and
''' the helpers that every step calls.
''' </summary>
Public Module code
    ''' <summary>
    ''' SQL Server instance picked on the server step. A new SQL Server install (requirements step)
    ''' is named after it, GrapesServer unless another name was picked.
    ''' </summary>
    Public instance_name As String = "GrapesServer"

    ''' <summary>
    ''' The sa password of the SQL Server that the requirements step installed in this run, made
    ''' new for each install; Nothing until then. The server step's Default button fills it in.
    ''' </summary>
    Public sa_password As String

    ' Each step is one instance that is hidden and shown again, so going back keeps its entries.
    Public frmupgrade As New frm_upgrade
    Public frmwelcome As New frm_welcome
    Public frmagreement As New frm_agreement
    Public frmcompany As New frm_company_configuration
    Public frmserver As New frm_server
    Public frmcreatefiles As New frm_create_files
    Public frmupgradeprocess As New frm_upgrade_process

    ''' <summary>
    ''' The saved connections that the ERP and the designer read.
    ''' </summary>
    Public frm_conn As New SolviLorConnections.MyRegistryConnection

    ''' <summary>
    ''' True when the wizard was started to upgrade without a user (see ApplicationEvents).
    ''' </summary>
    Public CliUpgradeMode As Boolean = False

    ''' <summary>
    ''' The window's X button: the root form asks before the wizard ends; every other step goes
    ''' back instead of closing, so its single instance stays usable. Closes that the user did not
    ''' start, such as Application.Exit, pass through.
    ''' </summary>
    Public Sub HandleWizardFormClosing(e As FormClosingEventArgs, backAction As Action, isRootForm As Boolean)
        If e.CloseReason <> CloseReason.UserClosing Then Return

        If isRootForm Then
            e.Cancel = Not ConfirmCancelInstallation()
        Else
            e.Cancel = True
            If backAction IsNot Nothing Then backAction.Invoke()
        End If
    End Sub

    Public Function ConfirmCancelInstallation() As Boolean
        Return MsgBox("Are you sure want to exit setup ?", MsgBoxStyle.YesNo) = vbYes
    End Function

    ''' <summary>
    ''' The steps are only hidden, never closed, so the wizard ends here.
    ''' </summary>
    Public Sub ExitInstallation()
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Installs SQL Server Express on this computer through the requirements step.
    ''' </summary>
    Public Sub Setup_SQLServer()
        Dim requirements As New frm_install_requerment With {.Install_Sqlserver2014 = True}
        requirements.ShowDialog()
    End Sub

    ''' <summary>
    ''' 0 = done, 2 = failed, 3 = cancelled; the process ends with it.
    ''' </summary>
    Public Sub SetCliExitCode(exitCode As Integer)
        Environment.ExitCode = exitCode
    End Sub

    ''' <summary>
    ''' Gives the form the program's own icon; it keeps its default when the icon cannot be read.
    ''' </summary>
    Public Sub ApplyFormIcon(form As Form)
        Try
            form.Icon = Icon.ExtractAssociatedIcon(Application.ExecutablePath)
        Catch
        End Try
    End Sub
End Module
