' Test support, linked into the test projects that save connections (not built into the stand-in):
' the tests of every part share the current user's saved connections (the registry key of
' MyRegistryConnection; Mono keeps it under ~/.mono/registry), and vstest may run test assemblies
' at once. A scope holds a lock on a file in the temporary folder, which other test processes wait
' for, moves the saved connections aside, and on Dispose puts them back and frees the lock.
' Use it as: Using New SavedConnectionsScope() ... End Using.
Imports System.Collections.Generic
Imports System.IO
Imports System.Threading
Imports Microsoft.Win32

Public NotInheritable Class SavedConnectionsScope
    Implements IDisposable
    Private Const ConnectionsKey As String = "Software\SolviLor\Connections"
    Private ReadOnly saved As New List(Of Tuple(Of String, String, Object))
    Private ReadOnly lockFile As FileStream

    Public Sub New()
        lockFile = New FileStream(Path.Combine(Path.GetTempPath(), "SolviLorConnections.tests.lock"), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
        Dim waitUntil As DateTime = DateTime.Now.AddMinutes(5)
        Do
            Try
                lockFile.Lock(0, 1)
                Exit Do
            Catch ex As IOException When DateTime.Now < waitUntil
                Thread.Sleep(100)
            End Try
        Loop
        Using root = Registry.CurrentUser.OpenSubKey(ConnectionsKey)
            If root IsNot Nothing Then Collect(root, "")
        End Using
        Registry.CurrentUser.DeleteSubKeyTree(ConnectionsKey, False)
    End Sub

    Private Sub Collect(key As RegistryKey, path As String)
        For Each name In key.GetValueNames()
            saved.Add(Tuple.Create(path, name, key.GetValue(name)))
        Next
        For Each child In key.GetSubKeyNames()
            Using subKey = key.OpenSubKey(child)
                Collect(subKey, If(path = "", child, path & "\" & child))
            End Using
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Registry.CurrentUser.DeleteSubKeyTree(ConnectionsKey, False)
        For Each item In saved
            Using key = Registry.CurrentUser.CreateSubKey(If(item.Item1 = "", ConnectionsKey, ConnectionsKey & "\" & item.Item1))
                key.SetValue(item.Item2, item.Item3)
            End Using
        Next
        lockFile.Dispose()
    End Sub
End Class
