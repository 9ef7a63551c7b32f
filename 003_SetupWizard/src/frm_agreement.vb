''' <summary>
''' Shows the wizard's agreement page with RTF text loaded from resources, then routes navigation.
''' Cancel and Escape return to the welcome form, and Enter and Next go onward. Closing the window
''' is passed to a shared helper along with the Cancel action.
''' </summary>
Public Class frm_agreement
    Private Sub frm_agreement_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        code.HandleWizardFormClosing(e, Sub() btn_cancel_Click(sender, System.EventArgs.Empty), False)
    End Sub

    Private Sub frm_agreement_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                btn_next_Click(sender, New System.EventArgs)
            Case Keys.Escape
                btn_cancel_Click(sender, New System.EventArgs)
        End Select
    End Sub

    Private Sub frm_agreement_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        RichTextBox1.Rtf = Global.Setup_Wizard.My.Resources.Agreement
        Label1.Text = "By selecting Next, you confirm that you accept the agreement."
        SetupWizardBranding.Apply(Me)
    End Sub


    Private Sub btn_cancel_Click(sender As System.Object, e As System.EventArgs) Handles btn_cancel.Click
        frmwelcome.Show()
        Me.Hide()
    End Sub

    Private Sub btn_next_Click(sender As System.Object, e As System.EventArgs) Handles btn_next.Click
        Me.Hide()

        ' The next page depends on the client radio button on the welcome form, which is only
        ' hidden, so its choice is still there. Client goes to the server page, and anything else
        ' goes to the company page.
        If frmwelcome.rd_client.Checked Then
            frmserver.Show()
        Else

            frmcompany.Show()
        End If
    End Sub
End Class
