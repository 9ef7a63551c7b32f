Imports System.Data.SqlClient
Imports Setup_Wizard
Imports Xunit

''' <summary>
''' The steps that talk to SQL Server, against the stand-in.
''' </summary>
Public Class ServerStepTests
    Implements IClassFixture(Of SqlStandInFixture)

    Private ReadOnly sql As SqlStandInFixture

    Public Sub New(fixture As SqlStandInFixture)
        sql = fixture
        ' Makes sure solvilor_demo exists; the IF DB_ID guard lets every test instance run this
        ' again without error.
        Using connection As New SqlConnection(sql.ConnectionString)
            connection.Open()
            Using command As New SqlCommand("IF DB_ID('solvilor_demo') IS NULL CREATE DATABASE [solvilor_demo]", connection)
                command.ExecuteNonQuery()
            End Using
        End Using
        WizardUi.ShowOnlyUpgradeCenter()
    End Sub

    ''' <summary>
    ''' Sets client or server mode on the shared welcome step, which the server step reads, then
    ''' fills the connection fields in a second Run call once the step is shown.
    ''' </summary>
    Private Sub ShowServerStep(client As Boolean, database As String)
        WizardUi.Run(Sub()
                         frmwelcome.rd_client.Checked = client
                         frmwelcome.rd_server.Checked = Not client
                         frmserver.Show()
                     End Sub)
        WizardUi.Run(Sub()
                         frmserver.cmbServer.Text = sql.Server
                         frmserver.txt_user_id.Text = SqlStandInFixture.UserId
                         frmserver.txt_password.Text = SqlStandInFixture.Password
                         frmserver.ComboBox2.Text = database
                     End Sub)
    End Sub

    <Fact>
    Public Sub NewDatabase_RefusesANameTheServerHas_AndAcceptsAFreeOne()
        ShowServerStep(False, "solvilor_demo")
        Dim accepted As Boolean = True
        ' With solvilor_demo already on the server, check_used_Database returns False and shows
        ' exactly one message.
        Dim messages = WizardUi.Run(Sub() accepted = frmserver.check_used_Database())
        Assert.False(accepted)
        Assert.Equal({"Database name already exist in server [" & sql.Server & "]"}, messages)

        ShowServerStep(False, "solvilor_free")
        messages = WizardUi.Run(Sub() accepted = frmserver.check_used_Database())
        Assert.True(accepted)
        Assert.Empty(messages)
    End Sub

    <Fact>
    Public Sub ClientInstall_ExistingDatabase_RegistersTheConnectionAndOpensTheFilesStep()
        Using New SavedConnectionsScope()
            ShowServerStep(True, "solvilor_missing")
            ' In client mode Next needs an existing database; a missing one shows a message and
            ' saves no connection.
            Dim messages = WizardUi.Run(Sub() frmserver.btn_next.PerformClick())
            Assert.Equal({"Database name does not exist in server [" & sql.Server & "]"}, messages)
            Assert.Null(frm_conn.Get_Connection())

            ShowServerStep(True, "solvilor_demo")
            messages = WizardUi.Run(Sub() frmserver.btn_next.PerformClick())
            Assert.Empty(messages)
            ' An existing database registers the connection and replaces the server step with the
            ' files step.
            Assert.True(frmcreatefiles.Visible)
            Assert.False(frmserver.Visible)
            Dim saved = frm_conn.Get_Connection()
            Assert.Equal(sql.Server, saved.servername)
            Assert.Equal("solvilor_demo", saved.databasename)
            Assert.Equal(SqlStandInFixture.UserId, saved.userid)
        End Using
        ' Puts the shared welcome step back into server mode so later tests do not start in client
        ' mode.
        WizardUi.Run(Sub() frmwelcome.rd_server.Checked = True)
    End Sub
End Class
