Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Saves the connection that the installed programs use (connection name, server, database, user,
''' password, application version, install folder).
''' </summary>
Public Delegate Sub ConnectionRegistrationHandler(connectionName As String, serverName As String, databaseName As String, userId As String, password As String, applicationVersion As String, installPath As String)

''' <summary>
''' MasterConnectionString is used only for CREATE DATABASE. TargetConnectionString must already
''' point at TargetDatabaseName, because Run opens it as given. ServerName, UserId and Password only
''' go into the saved connection.
''' </summary>
Public Class FreshInstallOptions
    Public Property MasterConnectionString As String
    Public Property TargetConnectionString As String
    Public Property TargetDatabaseName As String
    Public Property PackageRoot As String
    Public Property InstallPath As String
    Public Property CreateDesktopShortcut As Boolean
    Public Property ApplicationVersion As String
    Public Property ConnectionName As String
    Public Property ServerName As String
    Public Property UserId As String
    Public Property Password As String
    Public Property CompanyName As String
    Public Property AdminId As String
    Public Property AdminUserName As String
    Public Property AdminPassword As String
    Public Property CurrencyCode As String
    Public Property CurrencyDigits As Integer
    Public Property CountryCode As String
    Public Property Phone2 As String
    Public Property Mobile As String
    ''' <summary>
    ''' Nothing means the run is never cancelled.
    ''' </summary>
    Public Property CancellationRequested As Func(Of Boolean)
    Public Property ConnectionUpdater As ConnectionRegistrationHandler
End Class

Public Class FreshInstallResult
    Public Property Succeeded As Boolean
    ''' <summary>
    ''' The database was created by this run, so a cancel may drop it.
    ''' </summary>
    Public Property DatabaseCreated As Boolean
    ''' <summary>
    ''' Batch failures do not stop a fresh install, so Succeeded can be True while HadFailure is
    ''' set.
    ''' </summary>
    Public Property HadFailure As Boolean
    Public Property ErrorCount As Integer
    Public Property ErrorMessage As String
    ''' <summary>
    ''' The highest package version the new database holds.
    ''' </summary>
    Public Property ApplicationVersion As String
End Class

''' <summary>
''' Creates a new database: CREATE DATABASE on the master connection, the latest baseline package,
''' then every migration newer than it (fresh-install-only ones too), then the company and its
''' administrator, and last the saved connection.
''' </summary>
Public NotInheritable Class FreshInstallProcessor
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Blocks until done. A cancel is seen between steps and batches and returns with Succeeded
    ''' False; the caller drops the database when DatabaseCreated is set.
    ''' </summary>
    Public Shared Function Run(options As FreshInstallOptions, progress As Action(Of UpgradeProgressInfo)) As FreshInstallResult
        ' Starts with the caller's version, so an early return still carries it. It is replaced
        ' once the new database can be read.
        Dim result As New FreshInstallResult With {.ApplicationVersion = options.ApplicationVersion}
        ' Checks for Nothing, so a missing callback reads as not cancelled.
        Dim canceled As Func(Of Boolean) = Function() options.CancellationRequested IsNot Nothing AndAlso options.CancellationRequested.Invoke()

        Try
            Dim baselinePath As String = UpgradePackageRunner.FindLatestBaselinePackage(options.PackageRoot)
            ' Returns before any database is touched, so DatabaseCreated stays False.
            If baselinePath Is Nothing Then
                result.ErrorMessage = UpgradePackageRunner.BuildMissingBaselinePackageMessage(options.PackageRoot)
                Return result
            End If
            Dim baseline As New List(Of String) From {baselinePath}
            Dim baselineVersion As Version = UpgradePackageRunner.ParseVersion(UpgradePackageJson.LoadManifest(baselinePath).PackageVersion)
            ' Counts scripts of every migration folder newer than the baseline. This is done
            ' before the database exists, so it is read from the folders rather than from history.
            Dim migrationCount As Integer = UpgradePackageRunner.CountScripts(UpgradePackageRunner.FindMigrationPackages(options.PackageRoot).Where(Function(manifestPath) UpgradePackageRunner.ParseVersion(UpgradePackageJson.LoadManifest(manifestPath).PackageVersion) > baselineVersion))
            ' Create, baseline scripts, migration scripts, company, connection.
            Dim totalSteps As Integer = 1 + UpgradePackageRunner.CountScripts(baseline) + migrationCount + 2
            ' Step 1 is the create. RunPackages advances stepNumber ByRef once per script, so the
            ' company step follows the last script.
            Dim stepNumber As Integer = 1

            UpgradePackageRunner.Report(progress, totalSteps, stepNumber, "Creating database " & options.TargetDatabaseName & " ...")
            Using master As New SqlConnection(options.MasterConnectionString)
                master.Open()
                ' Trims the name and doubles any closing bracket, so a]b becomes [a]]b].
                Using command As New SqlCommand("CREATE DATABASE [" & options.TargetDatabaseName.Trim().Replace("]", "]]") & "]", master)
                    command.ExecuteNonQuery()
                End Using
            End Using
            ' Set only after CREATE DATABASE succeeded. If it throws, for example because the
            ' database exists, the caller will not drop a database this run did not make.
            result.DatabaseCreated = True

            Dim packages As New UpgradePackageExecutionResult
            Using target As New SqlConnection(options.TargetConnectionString)
                target.Open()
                ' Recording the baseline as "baseline" in SetupPackageHistory is what lets
                ' FindPendingMigrations pick only newer migrations.
                UpgradePackageRunner.RunPackages(target, baseline, "baseline", options.CancellationRequested, True, progress, packages, stepNumber, totalSteps)
                If Not packages.WasCanceled Then
                    ' No exclusions are passed, so fresh-install-only migrations run here too.
                    Dim pending As List(Of String) = UpgradePackageRunner.FindPendingMigrations(target, options.PackageRoot, Nothing)
                    UpgradePackageRunner.RunPackages(target, pending, "migration", options.CancellationRequested, True, progress, packages, stepNumber, totalSteps)
                End If
                result.HadFailure = packages.HadFailure
                result.ErrorCount = packages.ErrorCount
                ' Failure counts are copied first, so a cancelled result still shows them.
                ' Succeeded stays False while DatabaseCreated is True.
                If packages.WasCanceled OrElse canceled() Then Return result

                stepNumber += 1
                UpgradePackageRunner.Report(progress, totalSteps, stepNumber, "Saving company " & options.CompanyName & " and administrator " & options.AdminUserName & " ...")
                ' Runs even when some batches failed.
                SeedCompany(target, options)
                result.ApplicationVersion = UpgradePackageRunner.GetInstalledVersion(target)
            End Using
            ' A cancel seen here still leaves the connection unsaved.
            If canceled() Then Return result

            stepNumber += 1
            UpgradePackageRunner.Report(progress, totalSteps, stepNumber, "Registering connection " & options.ConnectionName & " ...")
            If options.ConnectionUpdater IsNot Nothing Then
                ' User and password are passed as given, with no blanking for Windows sign-in.
                options.ConnectionUpdater.Invoke(options.ConnectionName, options.ServerName, options.TargetDatabaseName, options.UserId, options.Password, result.ApplicationVersion, options.InstallPath)
            End If
            result.Succeeded = True
        Catch ex As Exception
            result.ErrorMessage = ex.Message
        End Try

        Return result
    End Function

    ''' <summary>
    ''' The company with its country and currency, and its administrator, whose password is kept
    ''' only as a SHA-256 hash.
    ''' </summary>
    Private Shared Sub SeedCompany(connection As SqlConnection, options As FreshInstallOptions)
        Using command As New SqlCommand("INSERT INTO Currency (CurrencyCode, CurrencyDigits) VALUES (@CurrencyCode, @CurrencyDigits)", connection)
            command.Parameters.Add("@CurrencyCode", SqlDbType.NVarChar, 10).Value = options.CurrencyCode
            command.Parameters.Add("@CurrencyDigits", SqlDbType.Int).Value = options.CurrencyDigits
            command.ExecuteNonQuery()
        End Using

        Using command As New SqlCommand("INSERT INTO Company (CompanyName, CountryCode, CurrencyCode, Phone2, Mobile) VALUES (@CompanyName, @CountryCode, @CurrencyCode, @Phone2, @Mobile)", connection)
            command.Parameters.Add("@CompanyName", SqlDbType.NVarChar, 200).Value = options.CompanyName
            command.Parameters.Add("@CountryCode", SqlDbType.NVarChar, 10).Value = options.CountryCode
            command.Parameters.Add("@CurrencyCode", SqlDbType.NVarChar, 10).Value = options.CurrencyCode
            ' A missing phone or mobile number is stored as an empty string.
            command.Parameters.Add("@Phone2", SqlDbType.NVarChar, 50).Value = If(options.Phone2, "")
            command.Parameters.Add("@Mobile", SqlDbType.NVarChar, 50).Value = If(options.Mobile, "")
            command.ExecuteNonQuery()
        End Using

        Using command As New SqlCommand("INSERT INTO Users (UserId, UserName, PasswordHash, IsAdmin) VALUES (@UserId, @UserName, @PasswordHash, 1)", connection)
            command.Parameters.Add("@UserId", SqlDbType.NVarChar, 50).Value = options.AdminId
            command.Parameters.Add("@UserName", SqlDbType.NVarChar, 100).Value = options.AdminUserName
            ' The 64 hex characters from HashPassword exactly fill this parameter.
            command.Parameters.Add("@PasswordHash", SqlDbType.NVarChar, 64).Value = HashPassword(options.AdminPassword)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Encodes the password as UTF-8 and hashes it with SHA-256, treating Nothing as an empty
    ''' string. The 32 bytes are written as two lowercase hex digits each, giving 64 characters.
    ''' </summary>
    Private Shared Function HashPassword(password As String) As String
        Using sha As SHA256 = SHA256.Create()
            Return String.Concat(sha.ComputeHash(Encoding.UTF8.GetBytes(If(password, ""))).Select(Function(b) b.ToString("x2")))
        End Using
    End Function
End Class
