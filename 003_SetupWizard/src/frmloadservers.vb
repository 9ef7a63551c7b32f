Imports System.Data.Sql

''' <summary>
''' Lists the SQL Server instances that answer on the network; the one picked becomes
''' code.instance_name.
''' </summary>
Public Class frmloadservers
    ''' <summary>
    ''' Rebuilt on every Load with one InstanceName column, which the list binds to and displays.
    ''' </summary>
    Public dst_servers As DataTable

    Private Sub frmloadservers_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SetupWizardBranding.Apply(Me)
        dst_servers = New DataTable
        dst_servers.Columns.Add("InstanceName", GetType(String))
    End Sub

    ''' <summary>
    ''' The search takes some seconds, so it starts once the window is on screen.
    ''' </summary>
    Private Sub frmloadservers_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Cursor = Cursors.WaitCursor
        ' Lets the wait cursor and the window paint before the network enumeration blocks the UI
        ' thread.
        Application.DoEvents()
        Try
            For Each row As DataRow In SqlDataSourceEnumerator.Instance.GetDataSources().Rows
                Dim server As String = IsNull(row("ServerName"), "").ToString()
                Dim instance As String = IsNull(row("InstanceName"), "").ToString()
                ' A default instance has an empty InstanceName, so only the server is listed:
                ' ServerName PC1 with InstanceName SQLEXPRESS gives PC1\SQLEXPRESS, and PC1 alone
                ' without it.
                dst_servers.Rows.Add(If(instance = "", server, server & "\" & instance))
            Next
            Label1.Text = dst_servers.Rows.Count & " server(s) found."
        Catch ex As Exception
            ' Rows added before the failure stay in the table and are still bound below, so a
            ' partial list can be picked from.
            Label1.Text = "Network servers could not be listed: " & ex.Message
        Finally
            Cursor = Cursors.Default
        End Try

        lst_servers.DataSource = dst_servers
        lst_servers.DisplayMember = "InstanceName"
    End Sub

    Private Sub btn_next_Click(sender As Object, e As EventArgs) Handles btn_next.Click
        If lst_servers.SelectedIndex < 0 Then
            MsgBox("Please, select a server")
            Return
        End If
        ' GetItemText reads the DisplayMember, so the combined server\instance text is what gets
        ' stored.
        code.instance_name = lst_servers.GetItemText(lst_servers.SelectedItem)
        DialogResult = DialogResult.OK
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Double-click goes through Next, so the empty-selection check applies to it too.
    ''' </summary>
    Private Sub lst_servers_DoubleClick(sender As Object, e As EventArgs) Handles lst_servers.DoubleClick
        btn_next_Click(sender, e)
    End Sub
End Class
