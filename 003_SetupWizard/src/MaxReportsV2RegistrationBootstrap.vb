Imports System.IO

Public Class MaxReportsV2BootstrapResult
    Public Property Message As String
End Class

''' <summary>
''' The MaxReports V2 agent registers itself on its first start with the key in registration.key
''' in its install folder; the key is written before the agent's service is installed.
''' </summary>
Public NotInheritable Class MaxReportsV2RegistrationBootstrap
    Private Const AgentServiceName As String = "MaxReportsV2Agent"
    Private Const KeyFileName As String = "registration.key"

    Private Sub New()
    End Sub

    Public Shared Function IsAgentService(serviceName As String) As Boolean
        Return String.Equals(serviceName, AgentServiceName, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Writes the key (a new random one when key is blank). A key file already there is kept
    ''' unless overwrite is True, so a reinstall does not register the agent again.
    ''' </summary>
    Public Shared Function PrepareBootstrapKey(installPath As String, key As String, overwrite As Boolean) As MaxReportsV2BootstrapResult
        Dim keyPath As String = Path.Combine(installPath, KeyFileName)
        If File.Exists(keyPath) AndAlso Not overwrite Then
            Return New MaxReportsV2BootstrapResult With {.Message = "Registration key kept: " & keyPath}
        End If

        If String.IsNullOrWhiteSpace(key) Then key = Guid.NewGuid().ToString("N")
        Directory.CreateDirectory(installPath)
        File.WriteAllText(keyPath, key)
        Return New MaxReportsV2BootstrapResult With {.Message = "Registration key created: " & keyPath}
    End Function
End Class
