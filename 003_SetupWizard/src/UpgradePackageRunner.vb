Imports System.Data.SqlClient
Imports System.IO
Imports System.Text.RegularExpressions

Public Class UpgradeProgressInfo
    Public Property TotalSteps As Integer
    Public Property CurrentStep As Integer
    Public Property Message As String
End Class

Public Class UpgradePackageExecutionOptions
    Public Property ConnectionString As String
    Public Property PackageRoot As String
    Public Property CancellationRequested As Func(Of Boolean)
    ''' <summary>
    ''' Package versions that are not run, even when pending.
    ''' </summary>
    Public Property ExcludedPackageVersions As List(Of String)
    ''' <summary>
    ''' True: a failing batch is counted and the run goes on; False: the run stops there.
    ''' </summary>
    Public Property ContinueAfterSqlFailure As Boolean
End Class

Public Class UpgradePackageExecutionResult
    ''' <summary>
    ''' Every pending package ran with no failure and no cancel.
    ''' </summary>
    Public Property Succeeded As Boolean
    Public Property WasCanceled As Boolean
    Public Property HadFailure As Boolean
    Public Property ErrorCount As Integer
End Class

''' <summary>
''' The database packages that ship beside the wizard: Packages\baseline\&lt;version&gt;\ holds the
''' whole schema of a new database, Packages\migrations\&lt;version&gt;\ one change each. Every package
''' folder has a manifest.json (see UpgradePackageJson) and its SQL scripts, split into batches on
''' GO lines. Each package that ran is recorded in the database's SetupPackageHistory table, which
''' the baseline creates; the pending migrations are those newer than the baseline and not
''' recorded.
''' </summary>
Public NotInheritable Class UpgradePackageRunner
    Private Const BaselineFolder As String = "baseline"
    Private Const MigrationsFolder As String = "migrations"
    Private Const ManifestFileName As String = "manifest.json"

    ''' <summary>
    ''' Migrations that only a new database gets: they fill data that an existing database
    ''' already holds.
    ''' </summary>
    Private Shared ReadOnly FreshInstallOnlyVersions As String() = {"1.0.1.0"}

    Private Sub New()
    End Sub

    Public Shared Function GetDefaultPackageRoot() As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Packages")
    End Function

    Public Shared Function HasBaselinePackage(packageRoot As String) As Boolean
        Return FindLatestBaselinePackage(packageRoot) IsNot Nothing
    End Function

    ''' <summary>
    ''' The manifest path of the highest baseline version, or Nothing when there is none.
    ''' </summary>
    Public Shared Function FindLatestBaselinePackage(packageRoot As String) As String
        Return FindManifests(Path.Combine(packageRoot, BaselineFolder)).LastOrDefault()
    End Function

    Public Shared Function BuildMissingBaselinePackageMessage(packageRoot As String) As String
        Return "No baseline package was found in " & Path.Combine(packageRoot, BaselineFolder) &
            ". A new database needs a baseline package folder with " & ManifestFileName & " and its SQL scripts."
    End Function

    Public Shared Function HasMigrationPackages(packageRoot As String) As Boolean
        Return FindMigrationPackages(packageRoot).Count > 0
    End Function

    ''' <summary>
    ''' The manifest paths of all migration packages, lowest version first.
    ''' </summary>
    Public Shared Function FindMigrationPackages(packageRoot As String) As List(Of String)
        Return FindManifests(Path.Combine(packageRoot, MigrationsFolder))
    End Function

    Public Shared Function IsFreshInstallOnlyMigration(version As String) As Boolean
        Return FreshInstallOnlyVersions.Any(Function(item) ParseVersion(item) = ParseVersion(version))
    End Function

    Public Shared Function GetFreshInstallOnlyMigrationVersions() As List(Of String)
        Return New List(Of String)(FreshInstallOnlyVersions)
    End Function

    ''' <summary>
    ''' Runs the pending migrations on the database of options.ConnectionString, lowest version
    ''' first, recording each one that ran to its end.
    ''' </summary>
    Public Shared Function RunPendingMigrations(options As UpgradePackageExecutionOptions, progress As Action(Of UpgradeProgressInfo)) As UpgradePackageExecutionResult
        Dim result As New UpgradePackageExecutionResult
        Using connection As New SqlConnection(options.ConnectionString)
            connection.Open()
            Dim pending As List(Of String) = FindPendingMigrations(connection, options.PackageRoot, options.ExcludedPackageVersions)
            Report(progress, 0, 0, pending.Count & " pending package(s).")
            Dim stepNumber As Integer = 0
            RunPackages(connection, pending, "migration", options.CancellationRequested, options.ContinueAfterSqlFailure, progress, result, stepNumber, CountScripts(pending))
        End Using
        result.Succeeded = Not result.WasCanceled AndAlso Not result.HadFailure
        Return result
    End Function

    Friend Shared Function FindPendingMigrations(connection As SqlConnection, packageRoot As String, excludedVersions As IEnumerable(Of String)) As List(Of String)
        Dim history As List(Of KeyValuePair(Of Version, String)) = ReadHistory(connection)
        Dim baseline As Version = history.Where(Function(row) row.Value = "baseline").Select(Function(row) row.Key).DefaultIfEmpty(New Version(0, 0)).Max()

        Dim excluded As New List(Of Version)
        If excludedVersions IsNot Nothing Then excluded.AddRange(excludedVersions.Select(AddressOf ParseVersion))

        Return FindMigrationPackages(packageRoot).Where(Function(manifestPath)
                                                            Dim version As Version = ParseVersion(UpgradePackageJson.LoadManifest(manifestPath).PackageVersion)
                                                            Return version > baseline AndAlso Not history.Any(Function(row) row.Key = version) AndAlso Not excluded.Contains(version)
                                                        End Function).ToList()
    End Function

    ''' <summary>
    ''' The highest package version recorded in the database, or Nothing when none is.
    ''' </summary>
    Friend Shared Function GetInstalledVersion(connection As SqlConnection) As String
        Return ReadHistory(connection).Select(Function(row) row.Key.ToString()).LastOrDefault()
    End Function

    ''' <summary>
    ''' The packages recorded in SetupPackageHistory, version and kind, lowest version first.
    ''' </summary>
    Private Shared Function ReadHistory(connection As SqlConnection) As List(Of KeyValuePair(Of Version, String))
        Dim history As New List(Of KeyValuePair(Of Version, String))
        Using command As New SqlCommand("SELECT PackageVersion, PackageKind FROM SetupPackageHistory", connection)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    history.Add(New KeyValuePair(Of Version, String)(ParseVersion(reader.GetString(0)), reader.GetString(1)))
                End While
            End Using
        End Using
        Return history.OrderBy(Function(row) row.Key).ToList()
    End Function

    Friend Shared Function CountScripts(manifestPaths As IEnumerable(Of String)) As Integer
        Return manifestPaths.Sum(Function(manifestPath) UpgradePackageJson.LoadManifest(manifestPath).Scripts.Count)
    End Function

    ''' <summary>
    ''' Runs the packages in order and records each one that ran to its end. A cancel is seen
    ''' before each batch; the package it stops in is not recorded.
    ''' </summary>
    Friend Shared Sub RunPackages(connection As SqlConnection, manifestPaths As List(Of String), packageKind As String, cancellationRequested As Func(Of Boolean), continueAfterSqlFailure As Boolean, progress As Action(Of UpgradeProgressInfo), result As UpgradePackageExecutionResult, ByRef stepNumber As Integer, totalSteps As Integer)
        For Each manifestPath As String In manifestPaths
            Dim manifest As UpgradePackageManifest = UpgradePackageJson.LoadManifest(manifestPath)
            Dim packageFolder As String = Path.GetDirectoryName(manifestPath)

            For Each script As UpgradePackageScript In manifest.Scripts
                stepNumber += 1
                Report(progress, totalSteps, stepNumber, String.Format("{0} | {1} | {2}", manifest.PackageVersion, script.ScriptType, script.File))
                Try
                    For Each batch As String In SplitBatches(File.ReadAllText(Path.Combine(packageFolder, script.File)))
                        If cancellationRequested IsNot Nothing AndAlso cancellationRequested() Then
                            result.WasCanceled = True
                            Return
                        End If
                        Using command As New SqlCommand(batch, connection)
                            command.CommandTimeout = 0
                            command.ExecuteNonQuery()
                        End Using
                    Next
                Catch ex As Exception When TypeOf ex Is SqlException OrElse TypeOf ex Is IOException
                    result.HadFailure = True
                    result.ErrorCount += 1
                    Report(progress, totalSteps, stepNumber, String.Format("Failed: {0} {1}: {2}", manifest.PackageVersion, script.File, ex.Message))
                    If Not continueAfterSqlFailure Then Return
                End Try
            Next

            Using command As New SqlCommand("INSERT INTO SetupPackageHistory (PackageVersion, PackageKind, AppliedOn) VALUES (@PackageVersion, @PackageKind, @AppliedOn)", connection)
                command.Parameters.Add("@PackageVersion", SqlDbType.NVarChar, 50).Value = manifest.PackageVersion
                command.Parameters.Add("@PackageKind", SqlDbType.NVarChar, 20).Value = packageKind
                command.Parameters.Add("@AppliedOn", SqlDbType.DateTime).Value = DateTime.Now
                command.ExecuteNonQuery()
            End Using
        Next
    End Sub

    Friend Shared Sub Report(progress As Action(Of UpgradeProgressInfo), totalSteps As Integer, currentStep As Integer, message As String)
        If progress IsNot Nothing Then progress(New UpgradeProgressInfo With {.TotalSteps = totalSteps, .CurrentStep = currentStep, .Message = message})
    End Sub

    ''' <summary>
    ''' Splits a script on lines that hold only GO, as SQL Server's own tools do; blank batches are
    ''' left out.
    ''' </summary>
    Friend Shared Function SplitBatches(script As String) As List(Of String)
        Return Regex.Split(script, "^\s*GO\s*(?:--.*)?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase) _
            .Where(Function(batch) Not String.IsNullOrWhiteSpace(batch)) _
            .Select(Function(batch) batch.Trim()) _
            .ToList()
    End Function

    ''' <summary>
    ''' Versions compare part by part, so 1.0.10.0 is newer than 1.0.9.0. Text that is no version
    ''' counts as 0.0.
    ''' </summary>
    Friend Shared Function ParseVersion(text As String) As Version
        Dim version As Version = Nothing
        If Not String.IsNullOrWhiteSpace(text) AndAlso Version.TryParse(text.Trim(), version) Then Return version
        Return New Version(0, 0)
    End Function

    ''' <summary>
    ''' The manifests of the package folders under folder, lowest version first.
    ''' </summary>
    Private Shared Function FindManifests(folder As String) As List(Of String)
        If String.IsNullOrWhiteSpace(folder) OrElse Not Directory.Exists(folder) Then Return New List(Of String)
        Return Directory.GetDirectories(folder) _
            .Select(Function(packageFolder) Path.Combine(packageFolder, ManifestFileName)) _
            .Where(AddressOf File.Exists) _
            .OrderBy(Function(manifestPath) ParseVersion(UpgradePackageJson.LoadManifest(manifestPath).PackageVersion)) _
            .ToList()
    End Function
End Class
