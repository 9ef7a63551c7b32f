' Wizard step that gathers an install folder and a desktop-shortcut choice, then runs the
' file-creation process. CreateFiles packs those choices, the upgrade flag and version, and the
' shared connection details from mycon.con and frmserver into options for
' CreateFilesProcessor.Run. The processor reports progress through HandleCreateFilesProgress and
' can register the connection through UpdateConnectionRegistration. On success the finish form is
' shown; on a failure that carries a message, the connection is updated and the error is shown.
' Cancel returns to the server step.
Imports Setup_Wizard.code
Imports System.IO

Public Class frm_create_files
    Public Application_path As String
    ''' <summary>
    ''' Set by the caller before CreateFiles runs, because it is copied into the process options
    ''' there.
    ''' </summary>
    Public Is_Upgrade As Boolean = False
    Public Application_Version As String

    Private Sub frm_create_files_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is routed through the shared wizard handler, with going back to the server step
        ' as the cancel action.
        HandleWizardFormClosing(e, Sub() btn_cancel_Click(sender, EventArgs.Empty), False)
    End Sub

    Private Sub frm_create_files_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter starts the install just as the button does, so it relies on the same
                ' Enabled guard against re-entry.
                btn_next_Click(sender, New EventArgs)
            Case Keys.Escape
                btn_cancel_Click(sender, New EventArgs)
        End Select
    End Sub

    Private Sub frm_create_files_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Label1.Text = "Application folder"
        CheckBox1.Text = "Create desktop shortcut"
        btn_next.Text = "Install"

        ' The default folder is filled in only when the box is empty, so a path set before the
        ' form loads is kept.
        If TextBox1.Text = "" Then
            TextBox1.Text = SetupWizardBranding.DefaultInstallFolder()
        End If
        SetupWizardBranding.Apply(Me)
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            ' A fixed two-level subfolder is always appended under the folder the user picks.
            TextBox1.Text = Path.Combine(FolderBrowserDialog1.SelectedPath, "ZendeTix\ERP Softwares")
        End If
    End Sub

    Private Sub btn_next_Click(sender As Object, e As EventArgs) Handles btn_next.Click
        ' DoEvents in the progress handler can deliver a second click or Enter while CreateFiles
        ' is still running. Disabling the button blocks that re-entry, and Finally enables it
        ' again even if CreateFiles throws.
        If Not btn_next.Enabled Then Return
        btn_next.Enabled = False
        Try
            CreateFiles()
        Finally
            btn_next.Enabled = True
        End Try


    End Sub

    Public Sub CreateFiles()
        Dim options As New CreateFilesProcessOptions With {
            .InstallPath = TextBox1.Text,
            .CreateDesktopShortcut = CheckBox1.Checked,
            .IsUpgrade = Is_Upgrade,
            .ApplicationVersion = Application_Version,
            .ConnectionName = mycon.con.Connectionname,
            .ServerName = mycon.con.servername,
            .DatabaseName = mycon.con.databasename,
            .UserId = mycon.con.userid,
            .Password = mycon.con.password,
            .TrustedConnection = frmserver IsNot Nothing AndAlso frmserver.CheckBox1.Checked,
            .ConnectionUpdater = AddressOf UpdateConnectionRegistration
        }

        Dim result = CreateFilesProcessor.Run(options, AddressOf HandleCreateFilesProgress)
        ' The path is stored whether or not the run succeeded.
        Application_path = result.ApplicationPath

        If result.Succeeded Then
            frm_finish.Show()
            frm_finish.BringToFront()
            frm_finish.Activate()
        ElseIf Not String.IsNullOrWhiteSpace(result.ErrorMessage) Then
            If Not IsNothing(mycon.con) Then frm_conn.Update_Connection(options.ConnectionName, options.ServerName, options.DatabaseName, options.UserId, options.Password, options.ApplicationVersion, options.InstallPath, "RETA")
            MsgBox("Setup Error: " & result.ErrorMessage, MsgBoxStyle.Critical)
        End If
    End Sub

    Private Sub HandleCreateFilesProgress(info As Object)
        Dim progressInfo As CreateFilesProgressInfo = TryCast(info, CreateFilesProgressInfo)
        If progressInfo Is Nothing Then
            Return
        End If

        ' A positive TotalSteps sets the maximum. Otherwise the maximum is raised to 1 if needed,
        ' so it is never zero.
        If progressInfo.TotalSteps > 0 Then
            ProgressBar1.Maximum = progressInfo.TotalSteps
        ElseIf ProgressBar1.Maximum <= 0 Then
            ProgressBar1.Maximum = 1
        End If

        ' Value is clamped to 0..Maximum, because ProgressBar.Value rejects values outside that
        ' range. With a maximum of 10, a step of 12 shows as 10 and a step of -3 shows as 0.
        Dim newValue As Integer = progressInfo.CurrentStep
        If newValue < 0 Then newValue = 0
        If newValue > ProgressBar1.Maximum Then newValue = ProgressBar1.Maximum

        ProgressBar1.Value = newValue

        If Not String.IsNullOrWhiteSpace(progressInfo.Message) Then
            Label2.Text = progressInfo.Message
        End If

        ' Pumps pending messages so the bar and label repaint while the run occupies the UI
        ' thread.
        Application.DoEvents()
    End Sub

    Private Sub UpdateConnectionRegistration(connectionName As String, serverName As String, databaseName As String, userId As String, password As String, applicationVersion As String, installPath As String)
        ' A blank connection name skips registration.
        If String.IsNullOrWhiteSpace(connectionName) Then
            Return
        End If

        frm_conn.Ensure_Connection_Registration(connectionName, serverName, databaseName, userId, password, applicationVersion, installPath, "RETA")
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        ' Hides this form instead of closing it, so its field values stay available if the user
        ' returns.
        frmserver.Show()
        Me.Hide()
    End Sub

End Class
