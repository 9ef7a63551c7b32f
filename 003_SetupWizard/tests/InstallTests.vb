Imports System.Data.SqlClient
Imports System.IO
Imports BarcodeTemplate.Designer.WinForms.Services
Imports Setup_Wizard
Imports Xunit

''' <summary>
''' The work behind the steps: fresh install, upgrade, the unattended upgrade and the files step,
''' against the SQL Server stand-in and the packages that ship with the wizard.
''' </summary>
Public Class InstallTests
    Implements IClassFixture(Of SqlStandInFixture)

    Private ReadOnly sql As SqlStandInFixture

    Public Sub New(fixture As SqlStandInFixture)
        sql = fixture
        ' xUnit makes a new class instance for every test, and the step forms are single
        ' module-level instances that keep their entries, so each test starts by resetting them
        ' through WizardUi.ShowOnlyUpgradeCenter.
        WizardUi.ShowOnlyUpgradeCenter()
    End Sub

    ''' <summary>
    ''' Returns the first column of every row in reader order; a statement with no result set, such
    ''' as CREATE DATABASE, gives an empty list.
    ''' </summary>
    Private Function Query(database As String, text As String) As List(Of Object)
        Dim values As New List(Of Object)
        Using connection As New SqlConnection(sql.ConnectionStringFor(database))
            connection.Open()
            Using command As New SqlCommand(text, connection)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        values.Add(reader.GetValue(0))
                    End While
                End Using
            End Using
        End Using
        Return values
    End Function

    ''' <summary>
    ''' A database as an earlier install left it: the baseline package only.
    ''' </summary>
    Private Sub CreateBaselineDatabase(database As String)
        ' Created through master, because the new database cannot be the connection's initial
        ' catalog until it exists.
        Query("master", "CREATE DATABASE [" & database & "]")
        Using connection As New SqlConnection(sql.ConnectionStringFor(database))
            connection.Open()
            ' Only the newest baseline package from the default root is applied; the other tests
            ' read the database left this way as version 1.0.0.0.
            Dim baseline As New List(Of String) From {UpgradePackageRunner.FindLatestBaselinePackage(UpgradePackageRunner.GetDefaultPackageRoot())}
            ' The execution result is not kept; the tests judge the packages by what they leave in
            ' SetupPackageHistory.
            UpgradePackageRunner.RunPackages(connection, baseline, "baseline", Nothing, False, Nothing, New UpgradePackageExecutionResult(), 0, 0)
        End Using
    End Sub

    ''' <summary>
    ''' Walks a server-mode install to the server step, showing the forms in one Run call and
    ''' filling the company and connection fields in a second.
    ''' </summary>
    Private Sub FillServerStep(database As String)
        WizardUi.Run(Sub()
                         frmwelcome.rd_server.Checked = True
                         frmcompany.Show()
                         frmserver.Show()
                     End Sub)
        WizardUi.Run(Sub()
                         frmcompany.txt_company_name.Text = "Acme Trading"
                         frmcompany.txt_password.Text = "Admin#123"
                         frmserver.cmbServer.Text = sql.Server
                         frmserver.txt_user_id.Text = SqlStandInFixture.UserId
                         frmserver.txt_password.Text = SqlStandInFixture.Password
                         frmserver.ComboBox2.Text = database
                         ' Called directly instead of pressing Next, so the server step builds its
                         ' connection string from these fields and the test can go straight to the
                         ' apply wizard.
                         frmserver.Get_Connection_String()
                     End Sub)
    End Sub

    <Fact>
    Public Sub FreshInstall_BuildsTheDatabaseFromThePackages_SeedsTheCompany_AndSavesTheConnection()
        ' Every assertion on the saved connection runs inside SavedConnectionsScope.
        Using New SavedConnectionsScope()
            FillServerStep("solvilor_fresh")
            Dim wizard As frm_apply_wizard = Nothing
            WizardUi.Run(Sub()
                             wizard = New frm_apply_wizard()
                             ' The assertions that follow expect the whole install to have
                             ' finished by the time Run returns from Show.
                             wizard.Show()
                         End Sub)
            Assert.Contains("Database Created Successfully ...", wizard.RichTextBox1.Text)
            Assert.DoesNotContain("Failed", wizard.RichTextBox1.Text)
            Assert.Equal({"1.0.0.0", "1.0.0.1", "1.0.1.0"}, Query("solvilor_fresh", "SELECT PackageVersion FROM SetupPackageHistory ORDER BY PackageVersion").Cast(Of String)())
            ' The company name comes from the company step; BD is the currency the install seeds,
            ' since the test never sets one.
            Assert.Equal({"Acme Trading|BD"}, Query("solvilor_fresh", "SELECT CompanyName + '|' + CurrencyCode FROM Company").Cast(Of String)())
            Assert.Equal({"admin"}, Query("solvilor_fresh", "SELECT UserName FROM Users").Cast(Of String)())
            Assert.Equal(12, Query("solvilor_fresh", "SELECT CountryCode FROM Country").Count)
            Dim saved = frm_conn.Get_Connection()
            Assert.Equal("solvilor_fresh", saved.databasename)
            ' The saved version is the newest applied package, 1.0.1.0.
            Assert.Equal("1.0.1.0", saved.version)
            WizardUi.Run(Sub() wizard.Dispose())
        End Using
    End Sub

    <Fact>
    Public Sub ClosingTheFreshInstall_DropsTheDatabaseItCreated()
        Using New SavedConnectionsScope()
            FillServerStep("solvilor_cancel")
            WizardUi.Run(Sub()
                             Dim wizard As New frm_apply_wizard()
                             ' A WinForms timer ticks on the UI thread while ShowDialog's modal
                             ' loop runs, so every 10 ms it can check the log and close the window
                             ' mid-install.
                             Dim closer As New System.Windows.Forms.Timer With {.Interval = 10}
                             ' Closed once the database is being created, as a user closing the window.
                             AddHandler closer.Tick, Sub()
                                                         If wizard.RichTextBox1.Text.Contains("Creating database") Then
                                                             closer.Stop()
                                                             wizard.Close()
                                                         End If
                                                     End Sub
                             closer.Start()
                             ' Closing during creation must end the dialog with Cancel and leave
                             ' the form disposed.
                             Assert.Equal(DialogResult.Cancel, wizard.ShowDialog())
                             Assert.True(wizard.IsDisposed)
                         End Sub)
            ' The closed run leaves neither the database it created nor a saved connection behind.
            Assert.Empty(Query("master", "SELECT name FROM sys.databases WHERE name = 'solvilor_cancel'"))
            Assert.Null(frm_conn.Get_Connection())
        End Using
    End Sub

    <Fact>
    Public Sub Upgrade_RunsOnlyThePendingMigrations_AndSkipsTheFreshInstallOnlyOne()
        CreateBaselineDatabase("solvilor_old")
        Dim wizard As frm_upgrade_wizard = Nothing
        WizardUi.Run(Sub()
                         ' The upgrade wizard is given its server, database and login through the
                         ' shared upgrade step's fields.
                         frmupgradeprocess.cmbServer.Text = sql.Server
                         frmupgradeprocess.ComboBox2.Text = "solvilor_old"
                         frmupgradeprocess.txt_user_id.Text = SqlStandInFixture.UserId
                         frmupgradeprocess.txt_password.Text = SqlStandInFixture.Password
                         wizard = New frm_upgrade_wizard()
                         wizard.Show()
                     End Sub)
        WizardUi.Run(Sub() wizard.btn_next.PerformClick())
        Assert.Contains("Successfully Updated Database...", wizard.RichTextBox1.Text)
        Assert.Equal({"1.0.0.0", "1.0.0.1"}, Query("solvilor_old", "SELECT PackageVersion FROM SetupPackageHistory ORDER BY PackageVersion").Cast(Of String)())
        Assert.Empty(Query("solvilor_old", "SELECT CountryCode FROM Country"))
        WizardUi.Run(Sub() wizard.Dispose())
    End Sub

    <Fact>
    Public Sub CommandLineUpgrade_ExitsWith2WithoutASavedConnection_And0AfterUpgrading()
        CreateBaselineDatabase("solvilor_cli")
        Using New SavedConnectionsScope()
            ' With no saved connection the unattended upgrade exits with 2, the failure code.
            Assert.Equal(2, RunUnattendedUpgrade())
            ' Once a connection to the baseline database is registered, the same command exits
            ' with 0.
            frm_conn.Add_New_Connection("PrisaVex", sql.Server, "solvilor_cli", SqlStandInFixture.UserId, SqlStandInFixture.Password, "1.0.0.0", "RETA", "", True)
            Assert.Equal(0, RunUnattendedUpgrade())
        End Using
        ' Checked on the database itself that the unattended run applied 1.0.0.1.
        Assert.Contains("1.0.0.1", Query("solvilor_cli", "SELECT PackageVersion FROM SetupPackageHistory").Cast(Of String)())
    End Sub

    Private Shared Function RunUnattendedUpgrade() As Integer
        ' Runs the built wizard under Mono as its own process with /upgrade and returns the
        ' process exit code.
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SetupWizard.exe") & """ /upgrade") With {.UseShellExecute = False}
        ' MONO_IOMAP=all has Mono resolve Windows-style paths, backslashes and case, on this file
        ' system.
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using wizard = Process.Start(start)
            ' A process still running after 120000 ms, two minutes, fails here instead of hanging
            ' the test run.
            Assert.True(wizard.WaitForExit(120000))
            Return wizard.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub CreateFiles_CopiesTheApplication_AndSavesTheConnectionThatTheDesignerReads()
        ' The files step copies from an Application folder beside the running assembly; one config
        ' file is enough to check the copy.
        Dim payload = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Application")
        Directory.CreateDirectory(payload)
        File.WriteAllText(Path.Combine(payload, "BarcodeTemplateDesignerWinForms.exe.config"), "<configuration />")
        ' A unique temporary target for each run, deleted at the end.
        Dim target = Path.Combine(Path.GetTempPath(), "SetupWizardFiles_" & Guid.NewGuid().ToString("N"))
        ' Mono's desktop folder, so that the shortcut lands in the test's folder.
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", target)
        CreateBaselineDatabase("solvilor_files")
        Using New SavedConnectionsScope()
            frm_conn.Add_New_Connection("PrisaVex", sql.Server, "solvilor_files", SqlStandInFixture.UserId, SqlStandInFixture.Password, "", "RETA", "", True)
            WizardUi.Run(Sub() frmcreatefiles.Show())
            Dim messages = WizardUi.Run(Sub()
                                            frmcreatefiles.TextBox1.Text = target
                                            frmcreatefiles.Application_Version = Nothing
                                            ' CheckBox1 is checked, and the desktop shortcut is
                                            ' asserted below.
                                            frmcreatefiles.CheckBox1.Checked = True
                                            frmcreatefiles.btn_next.PerformClick()
                                        End Sub)
            ' The files step shows no message box on success.
            Assert.Empty(messages)
            Assert.True(File.Exists(Path.Combine(target, "BarcodeTemplateDesignerWinForms.exe.config")))
            Dim shortcut = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), SetupWizardBranding.ProductName & ".lnk")
            Assert.Contains(Path.Combine(target, "BarcodeTemplateDesignerWinForms.exe"), File.ReadAllText(shortcut))
            ' The finish step is not one of the shared module instances, so it is found among the
            ' open forms.
            Assert.True(Application.OpenForms.OfType(Of frm_finish)().Single().Visible)
            Assert.Equal(target, frm_conn.Get_Connection().app_path)
            ' No version came from a fresh install (existing database, upgrade): the database's own is saved.
            Assert.Equal("1.0.0.0", frm_conn.Get_Connection().version)

            Dim connectionString As String = Nothing, displayName As String = Nothing, errorMessage As String = Nothing
            ' TryLoadSavedConnection is the designer's reader; if it fails, its error text becomes
            ' the assertion message.
            Assert.True(SolviLorConnectionAdapter.TryLoadSavedConnection(connectionString, displayName, errorMessage), errorMessage)
            Dim builder As New SqlConnectionStringBuilder(connectionString)
            Assert.Equal(sql.Server, builder.DataSource)
            Assert.Equal("solvilor_files", builder.InitialCatalog)
        End Using
        ' Only the target is removed; the Application folder beside the tests stays.
        Directory.Delete(target, True)
    End Sub
End Class
