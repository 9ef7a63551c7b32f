' Appends an exception report (a separator line, the local timestamp, the context label and the
' exception's full text) to designer.log under the local application data folder, creating the
' folder when it is missing.
Imports System
Imports System.IO

Namespace Diagnostics

Public Module DesignerLogger

    Public Sub LogException(ex As Exception, context As String)
        If ex Is Nothing Then Return

        ' Every failure while resolving the folder or writing the file is swallowed, so a logging
        ' error never propagates into the caller.
        Try
            Dim logFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "BarcodeTemplateSuite")
            Directory.CreateDirectory(logFolder)

            Dim logFile As String = Path.Combine(logFolder, "designer.log")

            Using writer As New StreamWriter(logFile, True)
                writer.WriteLine("============================================================")
                writer.WriteLine(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"))
                writer.WriteLine("Context: " & context)
                writer.WriteLine(ex.ToString())
                writer.WriteLine()
            End Using

        Catch
        End Try
    End Sub

End Module

End Namespace
