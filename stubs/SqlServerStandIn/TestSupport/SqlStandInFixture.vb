' Test support, linked into the test projects that need SQL Server (not built into the stand-in):
' starts the SQL Server stand-in (SqlServerStandIn.exe, copied into the test's output folder) with
' Mono on a free loopback port and a fresh data folder, and stops it on Dispose.
' Use it as an xunit fixture: Implements IClassFixture(Of SqlStandInFixture).
Imports System.Diagnostics
Imports System.IO

Public NotInheritable Class SqlStandInFixture
    Implements IDisposable

    Public Const UserId As String = "sa"
    Public Const Password As String = "StandIn#Test1"

    Private ReadOnly _process As Process
    Private ReadOnly _dataFolder As String

    ''' <summary>The server as clients name it: "127.0.0.1,&lt;port&gt;".</summary>
    Public ReadOnly Property Server As String

    ''' <summary>Data Source=127.0.0.1,&lt;port&gt;;User ID=sa;Password=... (the login's database is master).</summary>
    Public ReadOnly Property ConnectionString As String
        Get
            Return "Data Source=" & Server & ";User ID=" & UserId & ";Password=" & Password
        End Get
    End Property

    Public Function ConnectionStringFor(database As String) As String
        Return ConnectionString & ";Initial Catalog=" & database
    End Function

    Public Sub New()
        Dim baseDirectory = AppDomain.CurrentDomain.BaseDirectory
        Dim exe = Path.Combine(baseDirectory, "SqlServerStandIn.exe")
        If Not File.Exists(exe) Then Throw New FileNotFoundException("SqlServerStandIn.exe is not in the test output folder; reference stubs/SqlServerStandIn/SqlServerStandIn.vbproj from the test project.", exe)
        _dataFolder = Path.Combine(Path.GetTempPath(), "SqlStandIn_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(_dataFolder)
        Dim start As New ProcessStartInfo With {
            .FileName = "mono",
            .Arguments = """" & exe & """ 0 """ & _dataFolder & """ " & UserId & " """ & Password & """ " & Process.GetCurrentProcess().Id,
            .UseShellExecute = False,
            .RedirectStandardOutput = True,
            .RedirectStandardError = True,
            .CreateNoWindow = True}
        _process = Process.Start(start)
        Dim firstLine = _process.StandardOutput.ReadLineAsync()
        If Not firstLine.Wait(TimeSpan.FromSeconds(60)) OrElse firstLine.Result Is Nothing OrElse Not firstLine.Result.StartsWith("Listening on ", StringComparison.Ordinal) Then
            Dim detail = If(_process.HasExited, _process.StandardError.ReadToEnd(), "no answer")
            Dispose()
            Throw New InvalidOperationException("The SQL Server stand-in did not start: " & detail)
        End If
        Server = firstLine.Result.Substring("Listening on ".Length).Trim()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If Not _process.HasExited Then
                _process.Kill()
                _process.WaitForExit(10000)
            End If
        Catch ex As InvalidOperationException
        End Try
        _process.Dispose()
        Try
            Directory.Delete(_dataFolder, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
