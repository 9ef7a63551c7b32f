' Lets the user pick a SQL Server instance, choose an existing database or name a new one, and
' choose Windows or SQL login, then checks and tests that choice before moving on.
' PopulateComboBoxes fills the server list from SQLServiceList, and the database list is loaded
' from sys.databases whenever it drops down. Get_Connection_String sets Selected_Database and the
' two connection-string properties that connect reads, so it must run before connect.
' btn_next_Click runs Check_Value, check_used_Database and Test_Connection in that order before
' opening the next form. Server text of the form server@file switches to attaching an .mdf file.
Imports Setup_Wizard.mycon

Public Class frm_server
    Dim sl As New SQLServiceList
    Dim currentinstance As String
    ''' <summary>
    ''' Holds the machine name, which PopulateComboBoxes tries to preselect.
    ''' </summary>
    Dim defaultinstance As String = System.Environment.MachineName
    Dim dst_servers As DataTable
    Public Property Selected_Connection_String As String
    Public Property Selected_Database As String
    Public Property selected_master_connection_string As String
    ''' <summary>
    ''' Rebuilds dst_servers as a one-column table of instance names copied from sl.Instances(),
    ''' binds it to cmbServer and preselects an entry. Returns the number of entries, or 0 when none
    ''' were found.
    ''' </summary>
    Public Function PopulateComboBoxes(ByVal all_network As Boolean) As Integer
        dst_servers = New DataTable
        dst_servers.Columns.Add("InstanceName", GetType(String))
        sl = New SQLServiceList
        'Now we populate the values


        Dim dst As DataView = sl.Instances()
        ' Copies rows from the view's underlying table, so any filter or sort on the view does not
        ' apply.
        For Each row As DataRow In dst.Table.Rows
            dst_servers.Rows.Add(row("InstanceName"))
        Next
        cmbServer.DataSource = dst_servers
        cmbServer.DisplayMember = "InstanceName"
        cmbServer.ValueMember = "InstanceName"


        ' Returns before any selection is made, because setting SelectedIndex to 0 on an empty
        ' list would throw.
        If cmbServer.Items.Count = 0 Then
            Return 0
        End If
        ' FindStringExact ignores case. If the machine is PC1 and the list holds PC1, that entry
        ' is selected. If the list holds only PC1\SQLEXPRESS, the first entry is selected instead.
        If defaultinstance IsNot Nothing Then
            Dim index As Integer = cmbServer.FindStringExact(defaultinstance)
            If index > -1 Then
                cmbServer.SelectedIndex = index
            Else
                cmbServer.SelectedIndex = 0
            End If
        Else
            cmbServer.SelectedIndex = 0
        End If
        If cmbServer.SelectedValue IsNot Nothing Then
            currentinstance = cmbServer.SelectedValue.ToString()
        End If
        Return cmbServer.Items.Count
    End Function

    Private Sub frm_server_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        code.HandleWizardFormClosing(e, Sub() btn_cancel_Click(sender, EventArgs.Empty), False)
    End Sub
    ''' <summary>
    ''' Connects to master with the current credentials and binds ComboBox2 to the user databases in
    ''' name order, showing name with database_id as the value. System and report-server databases
    ''' are left out. Any error is shown in a message box and the list stays as it was.
    ''' </summary>
    Private Sub load_Database()
        Try
            ' A checked CheckBox1 means Windows authentication. The blank credentials make
            ' BuildSqlConnectionString turn on integrated security.
            Dim userName As String = If(CheckBox1.Checked, String.Empty, txt_user_id.Text)
            Dim password As String = If(CheckBox1.Checked, String.Empty, txt_password.Text)

            Using sqlConnection As New SqlClient.SqlConnection(BuildSqlConnectionString(cmbServer.Text, "master", userName, password))
                ' A newly built SqlConnection starts out Closed, so Open runs here.
                If sqlConnection.State <> ConnectionState.Open AndAlso sqlConnection.State <> ConnectionState.Connecting Then
                    sqlConnection.Open()
                End If

                Using command As New SqlClient.SqlCommand("SELECT name, database_id FROM [sys].[databases] WHERE name NOT IN ('master','tempdb','model','msdb','ReportServer','ReportServerTempDB') ORDER BY name", sqlConnection)
                    Dim dataset As New DataSet()

                    Using data As New SqlClient.SqlDataAdapter(command)
                        data.Fill(dataset, "master")
                    End Using

                    ComboBox2.DataSource = dataset.Tables("master")
                    ComboBox2.DisplayMember = "name"
                    ComboBox2.ValueMember = "database_id"
                End Using
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the folder of the running assembly, taken from its CodeBase URI. The path is
    ''' unescaped so that, for example, %20 becomes a space.
    ''' </summary>
    Public Shared ReadOnly Property AssemblyDirectory() As String
        Get
            Dim codeBase As String = System.Reflection.Assembly.GetExecutingAssembly().CodeBase
            Dim codeUri As New UriBuilder(codeBase)
            Return System.IO.Path.GetDirectoryName(Uri.UnescapeDataString(codeUri.Path))
        End Get
    End Property

    Private Sub btn_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_cancel.Click
        frmagreement.Show()
        Me.Hide()
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        ' The SQL login fields apply only when Windows authentication is off.
        grp_users.Enabled = Not CheckBox1.Checked
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        PopulateComboBoxes(False)
    End Sub

  
    ''' <summary>
    ''' Reloads the list from the server on every drop-down, but only in existing-database mode. In
    ''' new-database mode the box is free text.
    ''' </summary>
    Private Sub ComboBox2_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox2.DropDown
        If rd_exist_database.Checked = True Then
            load_Database()
        End If

    End Sub
    Private Sub rd_new_database_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rd_new_database.CheckedChanged
        If rd_new_database.Checked Then
            ' Simple style turns the box into a text field for typing a new database name,
            ' prefilled with a suggested default.
            ComboBox2.DropDownStyle = ComboBoxStyle.Simple
            ComboBox2.Text = "solvilor_system"

        End If

    End Sub
    Private Sub rd_exist_database_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rd_exist_database.CheckedChanged
        If rd_exist_database.Checked Then
            ComboBox2.DropDownStyle = ComboBoxStyle.DropDown

        End If

    End Sub

    ''' <summary>
    ''' Stores the database name and both connection-string properties, then returns the string used
    ''' for testing. For a new database the test string targets master, because the database does
    ''' not exist yet. Example: server PC1\SQLEXPRESS, database sales, Windows login. The return
    ''' value has Initial Catalog=master, while Selected_Connection_String has Initial
    ''' Catalog=sales.
    ''' </summary>
    Public Function Get_Connection_String() As String
        Selected_Database = ComboBox2.Text
        ' Text such as .\SQLEXPRESS@C:\data\app.mdf is split at the first @ into server and file
        ' path.
        If cmbServer.Text.Contains("@") Then
            Return BuildAttachedConnectionString()
        End If

        Dim connectionDatabase As String = If(rd_new_database.Checked, "master", Selected_Database)
        Dim userName As String = If(CheckBox1.Checked, String.Empty, txt_user_id.Text)
        Dim password As String = If(CheckBox1.Checked, String.Empty, txt_password.Text)

        Dim connectionString As String = BuildSqlConnectionString(cmbServer.Text, connectionDatabase, userName, password)
        Selected_Connection_String = BuildSqlConnectionString(cmbServer.Text, Selected_Database, userName, password)
        selected_master_connection_string = BuildSqlConnectionString(cmbServer.Text, "master", userName, password)

        Return connectionString
    End Function

    Private Function BuildAttachedConnectionString() As String
        Dim serverPortion As String
        Dim atIndex As Integer
        Dim fileDialog As OpenFileDialog
        Dim db As String
        atIndex = cmbServer.Text.IndexOf("@"c)
        serverPortion = cmbServer.Text.Substring(0, atIndex)
        db = cmbServer.Text.Substring(atIndex + 1)
        ' Keeps asking for an .mdf file until the chosen path exists. Cancelling returns Nothing,
        ' which Test_Connection treats as a failed connection.
        While Not IO.File.Exists(db)
            fileDialog = New OpenFileDialog()
            fileDialog.Filter = "MDF Files|*.mdf"
            If fileDialog.ShowDialog <> Windows.Forms.DialogResult.OK Then
                MsgBox("database file does not exist")
                Return Nothing
            End If
            db = fileDialog.FileName
        End While

        ' Attaches the file as a user instance under Windows authentication, so no SQL login is
        ' used in this mode.
        Dim builder As New SqlClient.SqlConnectionStringBuilder With {
            .DataSource = serverPortion,
            .AttachDBFilename = db,
            .IntegratedSecurity = True,
            .ConnectTimeout = 30,
            .UserInstance = True
        }

        Selected_Connection_String = builder.ConnectionString
        ' Blank credentials give an integrated-security master string for the same server.
        selected_master_connection_string = BuildSqlConnectionString(serverPortion, "master", String.Empty, String.Empty)
        Return Selected_Connection_String
    End Function

    ''' <summary>
    ''' A blank or whitespace userId selects integrated security and the password is ignored;
    ''' otherwise SQL login is used. With PersistSecurityInfo off, the password is not kept in the
    ''' connection's ConnectionString once it is open. Connections time out after 30 seconds.
    ''' </summary>
    Private Shared Function BuildSqlConnectionString(ByVal serverName As String, ByVal databaseName As String, ByVal userId As String, ByVal password As String) As String
        Dim builder As New SqlClient.SqlConnectionStringBuilder With {
            .DataSource = serverName,
            .InitialCatalog = databaseName,
            .ConnectTimeout = 30,
            .PersistSecurityInfo = False
        }

        If String.IsNullOrWhiteSpace(userId) Then
            builder.IntegratedSecurity = True
        Else
            builder.UserID = userId
            builder.Password = password
        End If

        Return builder.ConnectionString
    End Function

    ''' <summary>
    ''' Opens and closes a connection with the string from Get_Connection_String, which also
    ''' refreshes the stored properties. Any exception, or a missing string, returns False.
    ''' </summary>
    Public Function Test_Connection() As Boolean
        Try
            Dim conn_string = Get_Connection_String()
            If String.IsNullOrWhiteSpace(conn_string) Then
                Return False
            End If

            Using conn1 As New SqlClient.SqlConnection(conn_string)
                If conn1.State <> ConnectionState.Open AndAlso conn1.State <> ConnectionState.Connecting Then
                    conn1.Open()
                End If
            End Using

            Return True
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Checks the fields in order and reports only the first empty one. User name and password are
    ''' required only when Windows authentication is off.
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
        If CheckBox1.Checked = False Then
            If txt_user_id.Text = "" Then
                MsgBox("Please,enter login user name")
                Return False
            End If
            If txt_password.Text = "" Then
                MsgBox("Please,enter login user password")
                Return False
            End If
           
         
        End If
        Return True

    End Function
    Private Sub btn_next_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_next.Click
        ' AndAlso stops at the first failed check. check_used_Database also calls
        ' Get_Connection_String, so the properties are current before Test_Connection runs.
        If Check_Value() AndAlso check_used_Database() Then
            If Not Test_Connection() Then
                MsgBox("Connection failed. Please verify the SQL Server instance, database name, and login details.")
                Return
            End If
            ' For a new database, a modal frm_apply_wizard runs next, and this form hides only if
            ' it returns OK. For an existing database, frmcreatefiles is shown.
            If rd_new_database.Checked Then
                Dim wizard As New frm_apply_wizard()
                If wizard.ShowDialog() = DialogResult.OK Then
                    Me.Hide()
                Else
                    Show()
                End If
            Else
                frmcreatefiles.Show()
                Me.Hide()
            End If
            ' In client mode the connection is saved through frm_conn, using values read from the
            ' frmserver instance's controls and from frmcreatefiles.
            If frmwelcome.rd_client.Checked = True Then
                frm_conn.Add_New_Connection("PrisaVex", frmserver.cmbServer.Text, frmserver.ComboBox2.Text, frmserver.txt_user_id.Text, frmserver.txt_password.Text, Application.ProductVersion, "RETA", frmcreatefiles.TextBox1.Text, True)

            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns an open connection built from the master string or the target string, and the caller
    ''' must dispose it. On a SqlException it shows the message and returns Nothing.
    ''' </summary>
    Function connect(ByVal master As Boolean) As SqlClient.SqlConnection
        Try
            Dim in_con As New SqlClient.SqlConnection
            If master Then
                in_con.ConnectionString = selected_master_connection_string
            Else
                in_con.ConnectionString = Selected_Connection_String
            End If

            If in_con.State <> ConnectionState.Open AndAlso in_con.State <> ConnectionState.Connecting Then
                in_con.Open()
            End If
            Return in_con
        Catch ex As SqlClient.SqlException
            MsgBox(ex.Message)
        End Try
        Return Nothing
    End Function
  

    ''' <summary>
    ''' Connects to master and looks the name up twice: once as a database, and once as a file's
    ''' logical name or as the database that owns a file. A match in either counts.
    ''' Existing-database mode needs a match and new-database mode needs none. Errors show a message
    ''' and return False.
    ''' </summary>
    Function check_used_Database() As Boolean
        Try
            Get_Connection_String()
            Using conn1 = connect(True)
                If conn1 Is Nothing Then Return False

                Dim db_name_chk As String = ComboBox2.Text.Trim()
                Dim query As String = _
                    "SELECT name AS DatabaseName, name AS LogicalFileName" & _
                        " FROM [sys].[databases] WHERE name = @DatabaseName" & _
                        ";" & _
                        "SELECT DB_NAME(database_id) AS DatabaseName, name AS LogicalFileName, physical_name AS PhysicalFileName" & _
                        " FROM sys.master_files AS mf WHERE name = @DatabaseName OR DB_NAME(database_id) = @DatabaseName"
                Using com As New SqlClient.SqlCommand(query, conn1)
                    ' A length of 128 matches the longest name SQL Server allows for a database or
                    ' file.
                    com.Parameters.Add("@DatabaseName", SqlDbType.NVarChar, 128).Value = db_name_chk
                    Dim dataset As New DataSet()

                    Using data As New SqlClient.SqlDataAdapter(com)
                        data.Fill(dataset, "master")
                    End Using

                    ' Merging the file rows into the first table lets one row count decide.
                    ' Example: a new name sales that is not a database, but is the logical file
                    ' name of another database, still yields a row, so it is rejected.
                    dataset.Tables(0).Merge(dataset.Tables(1), True)
                    dataset.AcceptChanges()

                    If dataset.Tables.Count = 0 OrElse dataset.Tables(0).Rows.Count = 0 Then
                        If rd_exist_database.Checked Then
                            MsgBox("Database name does not exist in server [" & cmbServer.Text & "]")
                            Return False
                        End If

                        Return True
                    End If

                    If rd_new_database.Checked Then
                        MsgBox("Database name already exist in server [" & cmbServer.Text & "]")
                        Return False
                    End If

                    Return True
                End Using
            End Using
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return False
    End Function

    Private Sub frm_server_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode
            'press Escap key
            Case Keys.Escape
                ' Escape behaves exactly like the cancel button and returns to frmagreement.
                btn_cancel_Click(sender, New System.EventArgs)

        End Select
    End Sub

    Private Sub frm_server_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        grp_new_database.Text = "SQL Server and database"
        grp_users.Text = "SQL login"
        rd_new_database.Text = "New database"
        rd_exist_database.Text = "Existing database"
        Label1.Text = "Server instance"
        Label4.Text = "Database name"
        LinkLabel1.Text = "Install SQL Server"
        Button2.Text = "Refresh"
        Button3.Text = "Find network servers"
        ' Starts with the machine name as the server. frm_server_Shown later replaces it with
        ' code.instance_name.
        cmbServer.Text = My.Computer.Name
        SetupWizardBranding.Apply(Me)
    End Sub

    Private Sub frm_server_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' The list is filled first, then the text is set to the stored instance name, so the last
        ' choice wins over PopulateComboBoxes' preselection.
        PopulateComboBoxes(False)

        cmbServer.Text = code.instance_name


    End Sub

    ''' <summary>
    ''' Runs on every show and hide. Client mode offers only an existing database; otherwise only a
    ''' new one. Setting Checked fires the matching CheckedChanged handler, which sets the database
    ''' box's style.
    ''' </summary>
    Private Sub frm_server_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If frmwelcome.rd_client.Checked Then
            rd_exist_database.Visible = True
            rd_exist_database.Checked = True
            rd_new_database.Visible = False
        Else
            rd_new_database.Visible = True
            rd_new_database.Checked = True
            rd_exist_database.Visible = False
        End If

    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Setup_SQLServer()

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        txt_user_id.Text = "sa"
        ' Fills in the sa login. The password comes from code.sa_password, or a fixed fallback
        ' when that is Nothing.
        txt_password.Text = If(code.sa_password, "<DEFAULT_SA_PASSWORD>")
    End Sub

    Private Sub cmbServer_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbServer.SelectedIndexChanged
        ' Saves the chosen instance to code.instance_name, which frm_server_Shown and
        ' Button3_Click read back.
        code.instance_name = cmbServer.Text
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' Takes the server table from a modal frmloadservers only when it returns OK. The stored
        ' instance name is applied both before and after rebinding, because rebinding moves the
        ' selection and text to the first row.
        Dim serverList As New frmloadservers
        If serverList.ShowDialog = Windows.Forms.DialogResult.OK Then
            dst_servers = serverList.dst_servers
            If mycon.IsNull(code.instance_name, "") <> "" Then
                cmbServer.Text = code.instance_name
            End If

            cmbServer.DataSource = dst_servers
            cmbServer.DisplayMember = "InstanceName"
            cmbServer.ValueMember = "InstanceName"

            If mycon.IsNull(code.instance_name, "") <> "" Then
                cmbServer.Text = code.instance_name
            End If
        End If
    End Sub
    

End Class
