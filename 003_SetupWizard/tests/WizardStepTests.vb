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
                         ' Install New on the upgrade step leads to the welcome step and hides the
                         ' upgrade step.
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
                                        ' An empty admin password keeps the company step on screen
                                        ' with one message.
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
        ' In server mode the server step opens on a new database named solvilor_system.
        Assert.True(frmserver.rd_new_database.Checked)
        Assert.Equal("solvilor_system", frmserver.ComboBox2.Text)
    End Sub

    <Fact>
    Public Sub ClientInstall_SkipsCompanyAndAsksForAnExistingDatabase()
        WizardUi.Run(Sub()
                         ' Client mode skips the company step: Next on the agreement goes straight
                         ' to the server step, which selects an existing database and hides the
                         ' new-database choice.
                         frmwelcome.rd_client.Checked = True
                         frmagreement.Show()
                         frmagreement.btn_next.PerformClick()
                     End Sub)
        Assert.True(frmserver.Visible)
        Assert.False(frmcompany.Visible)
        Assert.True(frmserver.rd_exist_database.Checked)
        Assert.False(frmserver.rd_new_database.Visible)
        ' Puts the shared welcome step back into server mode for later tests.
        WizardUi.Run(Sub() frmwelcome.rd_server.Checked = True)
    End Sub

    <Fact>
    Public Sub Upgrade_FillsTheConnectionCheckFromTheSavedConnection()
        Using New SavedConnectionsScope()
            ' The saved server, database, login, version and application path are what the upgrade
            ' step and the files step are filled from.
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
        ' Selected_Version takes the saved version, and the files step's folder takes the saved
        ' application path.
        Assert.Equal("1.0.0.0", frmupgradeprocess.Selected_Version)
        Assert.Equal("C:\ZendeTix\ERP Softwares", frmcreatefiles.TextBox1.Text)
    End Sub

    <Fact>
    Public Sub Upgrade_WithoutSavedConnection_StaysOnTheUpgradeCenter()
        Dim messages As List(Of String)
        Using New SavedConnectionsScope()
            ' With no saved connection, Next shows load_connection_file's message and stays on the
            ' upgrade step.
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

    ''' <summary>
    ''' Mono starts the wizard's SQL Server setup path on drive C: from C:/Installers/SQL2014 under the working
    ''' directory once a file of the unmapped name is there too, so a script takes the place of setup and records
    ''' the command line of each install.
    ''' </summary>
    <Fact>
    Public Sub SqlServerInstall_GivesEachInstallItsOwnSaPassword_WhichDefaultFillsIn()
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "wizard-tests", Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        ' The script appends its arguments to setup.log in the working directory, one line for
        ' each install.
        IO.File.WriteAllText(IO.Path.Combine(folder, "setup.sh"), "#!/bin/sh" & vbLf & "printf '%s\n' ""$*"" >> setup.log" & vbLf)
        ' WaitForExit blocks until the shell has made both copies, so the setup file exists before
        ' either install starts.
        Process.Start(New ProcessStartInfo("sh", "-c ""chmod +x setup.sh && mkdir -p C:/Installers/SQL2014 && cp setup.sh C:/Installers/SQL2014/SETUP.exe && cp setup.sh 'C:\Installers\SQL2014\SETUP.exe'""") With {.WorkingDirectory = folder, .UseShellExecute = False}).WaitForExit()
        Dim directory = Environment.CurrentDirectory
        Try
            ' The relative C:/Installers path and setup.log resolve inside folder; Finally
            ' restores the working directory even if an install throws.
            Environment.CurrentDirectory = folder
            For Each install In {1, 2}
                Dim requirements As New frm_install_requerment()
                ' The test host is not the wizard's folder, so the package is taken from beside the wizard.
                GetType(frm_install_requerment).GetField("requirementfilepath", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(requirements, IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "System Requirements"))
                ' The progress callback ignores every report.
                WizardUi.Run(Sub() requirements.InstallSQLServer2014WithExtract(Sub(progress) Return))
            Next
        Finally
            Environment.CurrentDirectory = directory
        End Try
        ' Takes the /SAPWD= value from each logged command line, so two lines mean two installs
        ' ran.
        Dim passwords = IO.File.ReadAllLines(IO.Path.Combine(folder, "setup.log")).Select(Function(line) Text.RegularExpressions.Regex.Match(line, "/SAPWD=(\S+)").Groups(1).Value).ToArray()
        Assert.Equal(2, passwords.Length)
        ' Each install must get a different sa password.
        Assert.NotEqual(passwords(0), passwords(1))

        WizardUi.Run(Sub()
                         frmserver.Show()
                         ' Button1 is the server step's Default button; it fills in sa and the
                         ' password of the latest install, the second one.
                         frmserver.Button1.PerformClick()
                     End Sub)
        Assert.Equal({"sa", passwords(1)}, {frmserver.txt_user_id.Text, frmserver.txt_password.Text})
    End Sub
End Class
