' Lets the user choose between a fresh install and an upgrade at the start of the setup wizard. A
' fresh install resets the upgrade date and moves to frmwelcome. An upgrade first loads the
' connection file, then copies its server, credentials, version, database name and application
' path into the next forms before showing frmupgradeprocess. Enter and Escape reuse the Next and
' Cancel handlers.
Imports System
Imports System.Management
Imports System.Windows.Forms
Imports vb = Microsoft.VisualBasic
Imports System.ServiceProcess
Imports System.Security.AccessControl


Public Class frm_upgrade
    Private Sub frm_upgrade_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SetupWizardBranding.Apply(Me)
    End Sub

    Private Sub btn_next_Click(sender As Object, e As EventArgs) Handles btn_next.Click
        Try
            If rdinstallnew.Checked = True Then
                ' Resets the picker to a fixed date, so any date entered earlier is dropped.
                dtUpgrade.Value = New Date(2000, 1, 1)
                frmwelcome.Show()
                Me.Hide()
            ElseIf rdupgrade.Checked = True Then

                ' Stops here on a failed load, leaving the wizard on this form; con is read only
                ' after this check passes.
                If load_connection_file(False) = False Then
                    Exit Sub
                End If

                With frmupgradeprocess
                    ' Only the date part is passed on, dropping any time of day.
                    .upgradeDate = dtUpgrade.Value.Date
                    .cmbServer.Text = con.servername
                    .txt_user_id.Text = con.userid
                    .txt_password.Text = con.password
                    .Selected_Version = con.version

                    .ComboBox2.Text = con.databasename
                    ' The application path goes to frmcreatefiles, not to the upgrade form.
                    frmcreatefiles.TextBox1.Text = con.app_path
                End With

                frmupgradeprocess.Show()
                Me.Hide()

            End If
        Catch ex As Exception
            ' Any failure in loading or form setup is reported, and this form stays visible.
            MsgBox("Next step failed : " & ex.Message)
        End Try
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        If ConfirmCancelInstallation() Then
            ExitInstallation()
        End If
    End Sub

    Private Sub frm_upgrade_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        HandleWizardFormClosing(e, Nothing, True)
    End Sub

    Private Sub frm_upgrade_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                btn_next_Click(sender, New System.EventArgs())
            Case Keys.Escape
                btn_cancel_Click(sender, New System.EventArgs())
        End Select
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        Setup_SQLServer()
    End Sub

    Private Sub rdupgrade_CheckedChanged(sender As Object, e As EventArgs) Handles rdupgrade.CheckedChanged
        dtUpgrade.Visible = rdupgrade.Checked

    End Sub

    Private Sub frm_upgrade_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        SetupWizardBranding.Apply(Me)
        ' Visibility is set again here because CheckedChanged fires only on a change, not for the
        ' initial state.
        dtUpgrade.Visible = rdupgrade.Checked
    End Sub

End Class
