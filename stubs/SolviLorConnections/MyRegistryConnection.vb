' Stand-in for SolviLorConnections.MyRegistryConnection of the host ERP's SolviLorConnections.dll:
' the saved SQL Server connections, kept in the current user's registry (Mono keeps it in files
' under the home folder). Only the members that the setup wizard and the designer call.
Imports System.Data.SqlClient
Imports Microsoft.Win32

Public Class MyRegistryConnection
    ' HKEY_CURRENT_USER\Software\SolviLor\Connections\<name> holds one connection; the value
    ' DefaultConnection of the Connections key names the one Get_Connection returns.
    Private Const ConnectionsKey As String = "Software\SolviLor\Connections"
    Private Const DefaultValueName As String = "DefaultConnection"

    ''' <summary>
    ''' The default saved connection, or Nothing when none is saved.
    ''' </summary>
    Public Function Get_Connection() As SolviLorConnection
        Using root = Registry.CurrentUser.OpenSubKey(ConnectionsKey)
            If root Is Nothing Then Return Nothing
            Dim name As String = CStr(root.GetValue(DefaultValueName, ""))
            If name = "" Then Return Nothing

            Using key = root.OpenSubKey(name)
                If key Is Nothing Then Return Nothing
                Return New SolviLorConnection With {
                    .Connectionname = name,
                    .servername = CStr(key.GetValue("Server", "")),
                    .databasename = CStr(key.GetValue("Database", "")),
                    .userid = CStr(key.GetValue("UserId", "")),
                    .password = CStr(key.GetValue("Password", "")),
                    .version = CStr(key.GetValue("Version", "")),
                    .app_path = CStr(key.GetValue("AppPath", ""))
                }
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Saves the connection under its name, replacing one of the same name. The first connection
    ''' saved becomes the default even when makeDefault is False.
    ''' </summary>
    Public Function Add_New_Connection(name As String, server As String, database As String, userId As String, password As String, version As String, appCode As String, appPath As String, makeDefault As Boolean) As Boolean
        Using root = Registry.CurrentUser.CreateSubKey(ConnectionsKey)
            Using key = root.CreateSubKey(name)
                key.SetValue("Server", If(server, ""))
                key.SetValue("Database", If(database, ""))
                key.SetValue("UserId", If(userId, ""))
                key.SetValue("Password", If(password, ""))
                key.SetValue("Version", If(version, ""))
                key.SetValue("AppCode", If(appCode, ""))
                key.SetValue("AppPath", If(appPath, ""))
            End Using
            If makeDefault OrElse CStr(root.GetValue(DefaultValueName, "")) = "" Then
                root.SetValue(DefaultValueName, name)
            End If
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Opens the connection first and saves it only when the server accepts it; a failed open
    ''' throws the client's error and saves nothing.
    ''' </summary>
    Public Function Add_New_Connection_Verified(name As String, server As String, database As String, userId As String, password As String, version As String, appCode As String, appPath As String, makeDefault As Boolean) As Boolean
        Dim builder As New SqlConnectionStringBuilder With {.DataSource = server, .InitialCatalog = database}
        If String.IsNullOrWhiteSpace(userId) Then
            builder.IntegratedSecurity = True
        Else
            builder.UserID = userId
            builder.Password = password
        End If

        Using connection As New SqlConnection(builder.ConnectionString)
            connection.Open()
        End Using

        Return Add_New_Connection(name, server, database, userId, password, version, appCode, appPath, makeDefault)
    End Function

    ''' <summary>
    ''' Rewrites a saved connection. Returns False, saving nothing, when no connection of that name
    ''' is saved.
    ''' </summary>
    Public Function Update_Connection(name As String, server As String, database As String, userId As String, password As String, version As String, appPath As String, appCode As String) As Boolean
        If Not Exists(name) Then Return False
        Return Add_New_Connection(name, server, database, userId, password, version, appCode, appPath, False)
    End Function

    ''' <summary>
    ''' Saves the connection whether or not it was saved before; it becomes the default only when
    ''' no default is set.
    ''' </summary>
    Public Function Ensure_Connection_Registration(name As String, server As String, database As String, userId As String, password As String, version As String, appPath As String, appCode As String) As Boolean
        Return Add_New_Connection(name, server, database, userId, password, version, appCode, appPath, False)
    End Function

    Private Shared Function Exists(name As String) As Boolean
        If String.IsNullOrWhiteSpace(name) Then Return False
        Using key = Registry.CurrentUser.OpenSubKey(ConnectionsKey & "\" & name)
            Return key IsNot Nothing
        End Using
    End Function
End Class
