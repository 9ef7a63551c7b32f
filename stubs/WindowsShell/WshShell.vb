' Stand-in for the Windows Script Host's COM object WScript.Shell, which the setup wizard creates
' with CreateObject("WScript.Shell") to make the desktop shortcut, for running the wizard where
' Windows is not: Mono's CreateObject finds this class by its ProgId. Only the members the wizard
' calls. Save records what it was asked in $WINDOWS_STANDIN_LOG (default ~/windows-standins.log),
' as the stand-ins in stubs/WindowsPrograms do, and writes the shortcut file naming its target.
Imports System.IO
Imports System.Runtime.InteropServices

<ProgId("WScript.Shell")>
Public Class WshShell
    Public Function CreateShortcut(pathLink As String) As WshShortcut
        Return New WshShortcut With {.FullName = pathLink}
    End Function
End Class

Public Class WshShortcut
    Public Property FullName As String
    Public Property TargetPath As String
    Public Property WorkingDirectory As String

    Public Sub Save()
        Dim log As String = Environment.GetEnvironmentVariable("WINDOWS_STANDIN_LOG")
        If String.IsNullOrEmpty(log) Then log = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "windows-standins.log")
        File.AppendAllText(log, "WScript.Shell CreateShortcut " & FullName & " TargetPath=" & TargetPath & " WorkingDirectory=" & WorkingDirectory & Environment.NewLine)
        Directory.CreateDirectory(Path.GetDirectoryName(FullName))
        File.WriteAllText(FullName, "TargetPath=" & TargetPath & Environment.NewLine & "WorkingDirectory=" & WorkingDirectory & Environment.NewLine)
    End Sub
End Class
