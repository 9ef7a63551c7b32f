' Collects SQL Server connection details for an upgrade, checks them, and then opens the upgrade
' wizard. The Next button runs Check_Value, then Test_Connection, which builds its string through
' GetCOnnectString. On success it passes upgradeDate and Selected_Version to a modal
' frm_upgrade_wizard. A server entry containing "@" selects an MDF file attached through a user
' instance, and _filepath keeps a file picked in the dialog for later calls. Cancel and closing
' return to frmupgrade.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Public Class frm_upgrade_process

    Public Property upgradeDate As Date?
    Public Selected_Version As String
    Public Property _filepath As String

    Private Sub frm_upgrade_process_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing goes through the shared wizard handler, with the cancel logic passed in as the
        ' action to run.
        code.HandleWizardFormClosing(e, Sub() btn_cancel_Click(sender, EventArgs.Empty), False)
    End Sub


    Private Sub btn_cancel_Click(sender As System.Object,
                                 e As System.EventArgs) Handles btn_cancel.Click
        frmupgrade.Show()
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Stops at the first empty field after showing its message. Only exact empty text fails, so a
    ''' field holding spaces passes.
    ''' </summary>
    Public Function Check_Value() As Boolean

        If cmbServer.Text = "" Then
            MsgBox("Please,enter server name")
            Return False
        End If


        If ComboBox2.Text = "" Then
            MsgBox("Please,enter database name")
            Return False
        End If


        If txt_user_id.Text = "" Then
            MsgBox("Please,enter login user name")
            Return False
        End If

        If txt_password.Text = "" Then
            MsgBox("Please,enter login user password")
            Return False

        End If

        Return True

    End Function


    Public Function GetCOnnectString() As String
        Try
            Dim str As String = Nothing


            ' For example, "srv@C:\db\app.mdf" splits into server "srv" and file "C:\db\app.mdf".
            ' Any text after a second "@" is ignored.
            If cmbServer.Text.Contains("@") Then
                Dim server As String() = cmbServer.Text.Split("@")
                Dim sv As String = server(0)
                Dim file As String = server(1)
                ' A file picked earlier replaces the typed path on every later call.
                If Not IsNothing(_filepath) Then
                    file = _filepath
                End If
' After each pick the loop checks the file again. Cancelling the dialog ends with a message and
' Nothing.
chooseFile:
                If Not IO.File.Exists(file) Then
                    Dim ofile As New OpenFileDialog
                    ofile.Filter = "MDF Files|*.mdf"
                    If ofile.ShowDialog = Windows.Forms.DialogResult.OK Then
                        file = ofile.FileName
                        _filepath = ofile.FileName
                        GoTo chooseFile
                    End If
                    MsgBox("database file does not exist")
                    Return Nothing
                End If

                str = "Data Source=" + sv + ";AttachDbFilename=" + file + ";Integrated Security=True;Connect Timeout=30;User Instance=True"

            Else
                ' Without "@", the string uses a SQL login with ComboBox2 as the database. The
                ' builder handles quoting of the entered values.
                Dim csb As New SqlConnectionStringBuilder()
                csb.DataSource = cmbServer.Text
                csb.InitialCatalog = ComboBox2.Text
                csb.Password = txt_password.Text
                csb.UserID = txt_user_id.Text
                str = csb.ConnectionString
            End If
            Return str

        Catch ex As Exception

            ' The message is shown here, and the method then returns Nothing below.
            MsgBox(ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Opens a throwaway connection that is disposed at End Using. A new connection starts Closed,
    ''' so Open is always attempted, and any failure is reported and gives False.
    ''' </summary>
    Public Function Test_Connection() As Boolean
        Try
            Dim connectionString As String = GetCOnnectString()
            If String.IsNullOrWhiteSpace(connectionString) Then
                Return False
            End If

            Using sql_con As New SqlConnection(connectionString)
                If sql_con.State <> ConnectionState.Open AndAlso
                         sql_con.State <> ConnectionState.Connecting Then

                    sql_con.Open()

                    Return True
                End If
            End Using

            Return False

        Catch ex As Exception
            MsgBox("Connection failed: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' One connection object is reused by every connect call, and callers get this same instance
    ''' back.
    ''' </summary>
    Dim current_connection As New SqlConnection
    Public Function connect() As SqlConnection
        Try

            ' The connection must be closed before its ConnectionString can be replaced.
            If current_connection.State <> ConnectionState.Closed Then
                current_connection.Close()
            End If
            current_connection.ConnectionString = GetCOnnectString()

            If String.IsNullOrWhiteSpace(current_connection.ConnectionString) Then
                Return Nothing
            End If

            If current_connection.State <> ConnectionState.Open AndAlso
                current_connection.State <> ConnectionState.Connecting Then
                current_connection.Open()
            End If

            Return current_connection

        Catch ex As SqlException
            MsgBox(ex.Message)
        End Try

        Return Nothing

    End Function


    Private Function NormalizeVersionString(ByVal raw As String) As Version
        If String.IsNullOrWhiteSpace(raw) Then
            Return Nothing
        End If

        Dim matches = Regex.Matches(raw, "\d+")
        If matches.Count = 0 Then
            Return Nothing
        End If

        Dim parts As New List(Of Integer)
        For i As Integer = 0 To Math.Min(3, matches.Count - 1)
            parts.Add(Integer.Parse(matches(i).Value))
        Next

        While parts.Count < 4
            parts.Add(0)
        End While

        Return New Version(parts(0), parts(1), parts(2), parts(3))
    End Function

    Private Sub btn_next_Click(sender As System.Object,
                               e As System.EventArgs) Handles btn_next.Click
        If Check_Value() = False Then
            Return
        End If

        If Test_Connection() = False Then
            MsgBox("Connection Faild")
            Return
        End If

        Dim upgrade As New frm_upgrade_wizard With {
            .upgradeDate = Me.upgradeDate,
            .Old_Version = Me.Selected_Version
        }

        ' If the wizard ends without OK, this form is shown again so the details can be changed.
        If upgrade.ShowDialog() <> Windows.Forms.DialogResult.OK Then
            Me.Show()
            Return
        End If

        ' This form is hidden only after the wizard returns OK.
        Me.Hide()
    End Sub

    Private Sub frm_upgrade_process_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        SetupWizardBranding.Apply(Me)
    End Sub
End Class
