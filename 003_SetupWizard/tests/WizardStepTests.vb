Imports Setup_Wizard
Imports Xunit

''' <summary>
''' The steps as a user walks them, through the forms as the program joins them.
''' </summary>
Public Class WizardStepTests
    Public Sub New()
        WizardUi.ShowOnlyUpgradeCenter()
    End Sub

    <Fact>
    Public Sub InstallNew_WalksWelcomeRequirementsAgreementAndCompanyToServerStep()
        WizardUi.Run(Sub()
                         frmupgrade.rdinstallnew.Checked = True
                         frmupgrade.btn_next.PerformClick()
                     End Sub)
        Assert.True(frmwelcome.Visible)
        Assert.False(frmupgrade.Visible)

        ' No requirement chosen: the requirements step closes by itself and the agreement follows.
        WizardUi.Run(Sub()
                         frmwelcome.rd_server.Checked = True
                         frmwelcome.chk_sqlserver.Checked = False
                         frmwelcome.chk_crystal.Checked = False
                         frmwelcome.btn_next.PerformClick()
                     End Sub)
        Assert.True(frmagreement.Visible)
        Assert.Contains("SOFTWARE LICENCE AGREEMENT", frmagreement.RichTextBox1.Text)

        WizardUi.Run(Sub() frmagreement.btn_next.PerformClick())
        Assert.True(frmcompany.Visible)

        Dim messages = WizardUi.Run(Sub()
                                        frmcompany.txt_password.Text = ""
                                        frmcompany.btn_next.PerformClick()
                                    End Sub)
        Assert.Equal({"Please, enter admin user password"}, messages)
        Assert.True(frmcompany.Visible)

        WizardUi.Run(Sub()
                         frmcompany.txt_password.Text = "Admin#123"
                         frmcompany.btn_next.PerformClick()
                     End Sub)
        Assert.True(frmserver.Visible)
        Assert.False(frmcompany.Visible)
        Assert.True(frmserver.rd_new_database.Checked)
        Assert.Equal("solvilor_system", frmserver.ComboBox2.Text)
    End Sub

    <Fact>
    Public Sub ClientInstall_SkipsCompanyAndAsksForAnExistingDatabase()
        WizardUi.Run(Sub()
                         frmwelcome.rd_client.Checked = True
                         frmagreement.Show()
                         frmagreement.btn_next.PerformClick()
                     End Sub)
        Assert.True(frmserver.Visible)
        Assert.False(frmcompany.Visible)
        Assert.True(frmserver.rd_exist_database.Checked)
        Assert.False(frmserver.rd_new_database.Visible)
        WizardUi.Run(Sub() frmwelcome.rd_server.Checked = True)
    End Sub

    <Fact>
    Public Sub Upgrade_FillsTheConnectionCheckFromTheSavedConnection()
        Using New SavedConnectionsScope()
            frm_conn.Add_New_Connection("PrisaVex", "127.0.0.1,1", "solvilor_demo", "sa", "Secret#1", "1.0.0.0", "RETA", "C:\ZendeTix\ERP Softwares", True)
            WizardUi.Run(Sub()
                             frmupgrade.rdupgrade.Checked = True
                             frmupgrade.btn_next.PerformClick()
                         End Sub)
        End Using
        Assert.True(frmupgradeprocess.Visible)
        Assert.Equal("127.0.0.1,1", frmupgradeprocess.cmbServer.Text)
        Assert.Equal("solvilor_demo", frmupgradeprocess.ComboBox2.Text)
        Assert.Equal("sa", frmupgradeprocess.txt_user_id.Text)
        Assert.Equal("1.0.0.0", frmupgradeprocess.Selected_Version)
        Assert.Equal("C:\ZendeTix\ERP Softwares", frmcreatefiles.TextBox1.Text)
    End Sub

    <Fact>
    Public Sub Upgrade_WithoutSavedConnection_StaysOnTheUpgradeCenter()
        Dim messages As List(Of String)
        Using New SavedConnectionsScope()
            messages = WizardUi.Run(Sub()
                                        frmupgrade.rdupgrade.Checked = True
                                        frmupgrade.btn_next.PerformClick()
                                    End Sub)
        End Using
        Assert.True(frmupgrade.Visible)
        Assert.False(frmupgradeprocess.Visible)
        Assert.Single(messages)
        Assert.StartsWith("No saved connection", messages(0))
    End Sub
End Class
