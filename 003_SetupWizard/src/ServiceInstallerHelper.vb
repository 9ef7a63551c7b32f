Imports System.IO

''' <summary>
''' Installs and starts the Windows services that ship with the application, with the system's
''' service control program (sc.exe).
''' </summary>
Public NotInheritable Class ServiceInstallerHelper
    Private Const ServiceListFile As String = "Services.txt"
    Private Shared _serviceList As List(Of String())

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The error of the last failed install, or "" after one that worked.
    ''' </summary>
    Public Shared Property LastError As String = ""

    ''' <summary>
    ''' One row per service from Services.txt beside the wizard: the executable relative to the
    ''' install folder, the service name and the display name, separated by "|". Blank lines and
    ''' lines starting with # are skipped; no file means no services.
    ''' </summary>
    Public Shared ReadOnly Property ServiceList As List(Of String())
        Get
            If _serviceList Is Nothing Then
                _serviceList = New List(Of String())
                Dim listPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ServiceListFile)
                If File.Exists(listPath) Then
                    For Each line As String In File.ReadAllLines(listPath)
                        If line.Trim() = "" OrElse line.TrimStart().StartsWith("#") Then Continue For
                        Dim row As String() = line.Split("|"c).Select(Function(part) part.Trim()).ToArray()
                        If row.Length = 3 Then _serviceList.Add(row)
                    Next
                End If
            End If
            Return _serviceList
        End Get
    End Property

    ''' <summary>
    ''' Registers the service to start automatically and starts it. A service already registered
    ''' or already running counts as done.
    ''' </summary>
    Public Shared Function InstallSolviLorService(exePath As String, serviceName As String, displayName As String, arguments As String) As Boolean
        LastError = ""
        Try
            If Not File.Exists(exePath) Then
                LastError = "File not found: " & exePath
                Return False
            End If

            Dim binPath As String = """" & exePath & """" & If(String.IsNullOrWhiteSpace(arguments), "", " " & arguments)
            ' 1073: the service is already registered.
            If Not RunServiceControl(String.Format("create ""{0}"" binPath= ""{1}"" DisplayName= ""{2}"" start= auto", serviceName, binPath.Replace("""", "\"""), displayName), 0, 1073) Then Return False
            ' 1056: the service is already running.
            Return RunServiceControl(String.Format("start ""{0}""", serviceName), 0, 1056)
        Catch ex As Exception
            LastError = ex.Message
            Return False
        End Try
    End Function

    Private Shared Function RunServiceControl(arguments As String, ParamArray successCodes As Integer()) As Boolean
        Using process As New Process()
            process.StartInfo.FileName = "sc.exe"
            process.StartInfo.Arguments = arguments
            process.StartInfo.UseShellExecute = False
            process.StartInfo.CreateNoWindow = True
            process.StartInfo.RedirectStandardOutput = True
            process.Start()
            Dim output As String = process.StandardOutput.ReadToEnd()
            process.WaitForExit()
            If successCodes.Contains(process.ExitCode) Then Return True
            LastError = "sc " & arguments & " exited with " & process.ExitCode & ". " & output.Trim()
            Return False
        End Using
    End Function
End Class
