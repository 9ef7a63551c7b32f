''' <summary>
''' Second wizard step: Enter acts as Next and Escape as Cancel, Next runs the requirements dialog
''' for the checked items before moving on, and Cancel or the X button returns to the upgrade step.
''' </summary>
Public Class frm_welcome
    Private Sub frm_welcome_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Passing False means the X button never ends the wizard from here; it runs the Cancel
        ' handler and goes back to the upgrade step.
        HandleWizardFormClosing(e, Sub() btn_cancel_Click(sender, EventArgs.Empty), False)
    End Sub

    Private Sub frm_welcome_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SetupWizardBranding.Apply(Me)
    End Sub

    Private Sub frm_welcome_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                btn_next_Click(sender, New EventArgs())
            Case Keys.Escape
                btn_cancel_Click(sender, New EventArgs())
        End Select
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        frmupgrade.Show()
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Installs the chosen requirements (step 1) and goes on to the agreement; a cancelled
    ''' requirements step stays here.
    ''' </summary>
    Private Sub btn_next_Click(sender As Object, e As EventArgs) Handles btn_next.Click
        Using requirements As New frm_install_requerment With {
            .Install_Sqlserver2014 = chk_sqlserver.Checked,
            .Install_Crystal_report = chk_crystal.Checked
        }
            ' Any result but OK, a closed dialog included, returns before the agreement is shown,
            ' and Using disposes the dialog either way.
            If requirements.ShowDialog() <> DialogResult.OK Then Return
        End Using

        frmagreement.Show()
        Me.Hide()
    End Sub
End Class
