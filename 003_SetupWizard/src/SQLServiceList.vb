Imports Microsoft.Win32

''' <summary>
''' The SQL Server instances installed on this computer, as SQL Server's setup registers them under
''' HKLM\SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL.
''' </summary>
Public Class SQLServiceList
    Private Const InstanceNamesKey As String = "SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL"

    ''' <summary>
    ''' One row per instance in column InstanceName: "MACHINE" for the default instance
    ''' (MSSQLSERVER), "MACHINE\INSTANCE" for a named one. Empty when none is installed.
    ''' </summary>
    Public Function Instances() As DataView
        Dim table As New DataTable("Instances")
        table.Columns.Add("InstanceName", GetType(String))

        Using key = Registry.LocalMachine.OpenSubKey(InstanceNamesKey)
            If key IsNot Nothing Then
                For Each name As String In key.GetValueNames()
                    If String.Equals(name, "MSSQLSERVER", StringComparison.OrdinalIgnoreCase) Then
                        table.Rows.Add(Environment.MachineName)
                    Else
                        table.Rows.Add(Environment.MachineName & "\" & name)
                    End If
                Next
            End If
        End Using

        Return table.DefaultView
    End Function
End Class
