Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' Run reads these inputs. The server, database and credential properties go into the saved
''' connection. When ApplicationVersion is blank, Run also uses them to open a database connection
''' and read the version.
''' </summary>
Public Class CreateFilesProcessOptions
    Public Property InstallPath As String
    Public Property CreateDesktopShortcut As Boolean
    Public Property IsUpgrade As Boolean
    ''' <summary>
    ''' Saved with the connection; when blank, the version recorded in the database is used.
    ''' </summary>
    Public Property ApplicationVersion As String
    Public Property ConnectionName As String
    Public Property ServerName As String
    Public Property DatabaseName As String
    Public Property UserId As String
    Public Property Password As String
    ''' <summary>
    ''' Windows sign-in: the connection is saved without user and password.
    ''' </summary>
    Public Property TrustedConnection As Boolean
    ''' <summary>
    ''' When Nothing, Run skips saving the connection but still reports that step and can still
    ''' succeed.
    ''' </summary>
    Public Property ConnectionUpdater As ConnectionRegistrationHandler
End Class

''' <summary>
''' CurrentStep counts from 1 up to TotalSteps within one Run.
''' </summary>
Public Class CreateFilesProgressInfo
    Public Property TotalSteps As Integer
    Public Property CurrentStep As Integer
    Public Property Message As String
End Class

''' <summary>
''' When Succeeded is False, ErrorMessage holds the message of the exception that stopped Run, and
''' files copied before it stay in the install folder.
''' </summary>
Public Class CreateFilesResult
    Public Property Succeeded As Boolean
    ''' <summary>
    ''' The installed program that the shortcut starts.
    ''' </summary>
    Public Property ApplicationPath As String
    Public Property ErrorMessage As String
End Class

''' <summary>
''' Copies the application's files from the Application folder beside the wizard into the install
''' folder, creates the desktop shortcut and saves the connection.
''' </summary>
Public NotInheritable Class CreateFilesProcessor
    ''' <summary>
    ''' Resolved against the running program's base directory, not the current directory.
    ''' </summary>
    Private Const PayloadFolder As String = "Application"
    Private Const MainProgramFile As String = "BarcodeTemplateDesignerWinForms.exe"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Copies the files, then the shortcut, then the connection, reporting each step through
    ''' progress. Any exception inside the Try ends the run and is returned in the result, so the
    ''' caller gets a result rather than an exception.
    ''' </summary>
    Public Shared Function Run(options As CreateFilesProcessOptions, progress As Action(Of CreateFilesProgressInfo)) As CreateFilesResult
        Dim result As New CreateFilesResult
        Try
            Dim source As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, PayloadFolder)
            Dim files As String() = Directory.GetFiles(source, "*", SearchOption.AllDirectories)
            ' One step per file plus the shortcut step and the connection step. For example, 40
            ' files give 42: steps 1 to 40 copy, 41 is the shortcut and 42 the connection.
            Dim totalSteps As Integer = files.Length + 2
            Dim stepNumber As Integer = 0
            ' Derived from the install folder only; nothing checks that the copied files include
            ' this program.
            result.ApplicationPath = Path.Combine(options.InstallPath, MainProgramFile)

            Directory.CreateDirectory(options.InstallPath)
            For Each sourceFile As String In files
                stepNumber += 1
                ' Path.Combine would return the second part alone if it were rooted, so the source
                ' prefix and its leading separator are removed first. For example, source
                ' C:\W\Application and file C:\W\Application\bin\a.dll give bin\a.dll, copied to
                ' InstallPath\bin\a.dll.
                Dim target As String = Path.Combine(options.InstallPath, sourceFile.Substring(source.Length).TrimStart(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar))
                Report(progress, totalSteps, stepNumber, "Copying " & Path.GetFileName(sourceFile))
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                ' Overwrite is True, so running again replaces files already in the install
                ' folder.
                File.Copy(sourceFile, target, True)
            Next

            ' Counted even when no shortcut is made, so the connection step stays at totalSteps
            ' and progress jumps from 40 to 42 in the example.
            stepNumber += 1
            If options.CreateDesktopShortcut Then
                Report(progress, totalSteps, stepNumber, "Creating desktop shortcut")
                CreateShortcut(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), SetupWizardBranding.ProductName & ".lnk"), result.ApplicationPath)
            End If

            stepNumber += 1
            Report(progress, totalSteps, stepNumber, "Saving connection " & options.ConnectionName)
            If options.ConnectionUpdater IsNot Nothing Then
                ' Blank credentials here also make ReadInstalledVersion choose integrated
                ' security, since it tests for an empty user.
                Dim userId As String = If(options.TrustedConnection, "", options.UserId)
                Dim password As String = If(options.TrustedConnection, "", options.Password)
                Dim version As String = options.ApplicationVersion
                ' ReadInstalledVersion can return Nothing, which is then passed to the handler as
                ' the version.
                If String.IsNullOrWhiteSpace(version) Then version = ReadInstalledVersion(options.ServerName, options.DatabaseName, userId, password)
                options.ConnectionUpdater.Invoke(options.ConnectionName, options.ServerName, options.DatabaseName, userId, password, version, options.InstallPath)
            End If

            result.Succeeded = True
        Catch ex As Exception
            result.ErrorMessage = ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' A Windows shortcut through the Windows Script Host's WScript.Shell object.
    ''' </summary>
    Private Shared Sub CreateShortcut(shortcutPath As String, targetPath As String)
        ' Late-bound COM calls. The working directory is the program's own folder, so relative
        ' paths the program uses resolve from the install folder.
        Dim shell As Object = CreateObject("WScript.Shell")
        Dim shortcut As Object = shell.CreateShortcut(shortcutPath)
        shortcut.TargetPath = targetPath
        shortcut.WorkingDirectory = Path.GetDirectoryName(targetPath)
        shortcut.Save()
    End Sub

    ''' <summary>
    ''' The highest package version recorded in the database; Nothing when it cannot be read.
    ''' </summary>
    Private Shared Function ReadInstalledVersion(serverName As String, databaseName As String, userId As String, password As String) As String
        Dim builder As New SqlConnectionStringBuilder With {.DataSource = serverName, .InitialCatalog = databaseName}
        ' An empty user means Windows sign-in; any other value sends user and password.
        If userId = "" Then
            builder.IntegratedSecurity = True
        Else
            builder.UserID = userId
            builder.Password = password
        End If
        Try
            Using connection As New SqlConnection(builder.ConnectionString)
                connection.Open()
                ' The Using block closes the connection on return.
                Return UpgradePackageRunner.GetInstalledVersion(connection)
            End Using
        Catch ex As SqlException
            ' Only SqlException is turned into Nothing. Other exceptions reach Run's handler and
            ' fail the whole run.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' With no progress callback, nothing is reported and the steps still run.
    ''' </summary>
    Private Shared Sub Report(progress As Action(Of CreateFilesProgressInfo), totalSteps As Integer, currentStep As Integer, message As String)
        If progress IsNot Nothing Then progress(New CreateFilesProgressInfo With {.TotalSteps = totalSteps, .CurrentStep = currentStep, .Message = message})
    End Sub
End Class
