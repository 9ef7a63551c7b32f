Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Text

Namespace Services

Public Class DesignerSettings
    Public Property SqlConnectionString As String = ""
    Public Property CompanyCode As String = ""

    Private Shared ReadOnly Property SettingsFolder As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "BarcodeTemplateSuite")
        End Get
    End Property

    Private Shared ReadOnly Property SettingsFile As String
        Get
            Return Path.Combine(SettingsFolder, "designer-settings.ini")
        End Get
    End Property

    Public Shared Function Load() As DesignerSettings
        Dim result As New DesignerSettings()

        Try
            If Not File.Exists(SettingsFile) Then
                Return result
            End If

            For Each line As String In File.ReadAllLines(SettingsFile, Encoding.UTF8)
                If String.IsNullOrWhiteSpace(line) OrElse Not line.Contains("=") Then
                    Continue For
                End If

                ' Splitting only at the first "=" keeps any "=" padding at the end of the Base64
                ' value; unknown keys are ignored, and a later duplicate key overwrites an earlier
                ' one.
                Dim parts As String() = line.Split(New Char() {"="c}, 2)
                Dim key As String = parts(0).Trim()
                Dim value As String = If(parts.Length > 1, Decode(parts(1)), "")

                Select Case key
                    Case "SqlConnectionString"
                        result.SqlConnectionString = value
                    Case "CompanyCode"
                        result.CompanyCode = value
                End Select
            Next
        Catch
        End Try

        Return result
    End Function

    Public Shared Sub Save(settings As DesignerSettings)
        If settings Is Nothing Then Return

        Try
            If Not Directory.Exists(SettingsFolder) Then
                Directory.CreateDirectory(SettingsFolder)
            End If

            Dim lines As New List(Of String)()
            lines.Add("SqlConnectionString=" & Encode(settings.SqlConnectionString))
            lines.Add("CompanyCode=" & Encode(settings.CompanyCode))

            ' The whole file is rewritten each time, so only the two known keys remain.
            File.WriteAllLines(SettingsFile, lines.ToArray(), Encoding.UTF8)
        Catch
        End Try
    End Sub

    Private Shared Function Encode(value As String) As String
        If value Is Nothing Then Return ""
        Return Convert.ToBase64String(Encoding.UTF8.GetBytes(value))
    End Function

    ''' <summary>
    ''' Invalid Base64 gives an empty string rather than the raw text.
    ''' </summary>
    Private Shared Function Decode(value As String) As String
        Try
            If String.IsNullOrEmpty(value) Then Return ""
            Return Encoding.UTF8.GetString(Convert.FromBase64String(value))
        Catch
            Return ""
        End Try
    End Function

End Class

End Namespace
