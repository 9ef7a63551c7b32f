' Previews and applies pending database migration packages for an upgrade, then either sends the
' user on to the next screen or closes with an exit code when running unattended. When the form is
' shown, LoadPreview reads every manifest under the default package root and logs script counts by
' type and by package, leaving out fresh-install-only versions. Run passes that same exclusion
' list to UpgradePackageRunner.RunPendingMigrations and streams its progress into the log and
' progress bar through HandleUpgradeProgress. The flags stop_install, executionStarted and
' executionCompleted are shared by the buttons, the closing handler and the runner's cancellation
' callback, and they decide whether a click starts, cancels or finishes the run.
Imports System.Data.SqlClient
Public Class frm_upgrade_wizard
    ''' <summary>
    ''' The runner reads this flag through the CancellationRequested lambda, so setting it from
    ''' Cancel or from form closing stops the run at its next check.
    ''' </summary>
    Dim stop_install As Boolean = False
    Dim hadFailure As Boolean = False
    Dim errorCount As Integer = 0
    ''' <summary>
    ''' LoadPreview fills this list, and the summary methods read it, so they must run after it.
    ''' </summary>
    Dim migrationManifestPaths As List(Of String)
    ''' <summary>
    ''' Together with executionStarted: before a run, Next starts one; between start and completion,
    ''' Cancel only raises the stop flag; after completion, Next moves on or closes.
    ''' </summary>
    Dim executionStarted As Boolean = False
    Dim executionCompleted As Boolean = False
    Public Property upgradeDate As Date?
    ''' <summary>
    ''' Version of the currently-installed database (e.g. "8.1.1.3").
    ''' </summary>
    Public Old_Version As String
    Private _AutoCloseOnComplete As Boolean = False
    ''' <summary>
    ''' When true, the form runs the same way as CLI mode: it executes automatically on Shown and
    ''' closes with an exit code.
    ''' </summary>
    Public Property AutoCloseOnComplete As Boolean
        Get
            Return _AutoCloseOnComplete
        End Get
        Set(value As Boolean)
            _AutoCloseOnComplete = value
        End Set
    End Property
    Private Sub frm_upgrade_wizard_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SetupWizardBranding.Apply(Me)
    End Sub
    ''' <summary>
    ''' Any close without OK counts as a cancellation, so a run still pumping messages through
    ''' DoEvents sees stop_install and stops.
    ''' </summary>
    Private Sub frm_upgrade_wizard_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If DialogResult <> DialogResult.OK Then
            stop_install = True
            Me.DialogResult = DialogResult.Cancel
        End If
    End Sub
    Public Sub Run()
        ' Counters are reset so that a call reports only its own outcome.
        hadFailure = False
        errorCount = 0
        executionStarted = True
        executionCompleted = False
        Try
            btn_next.Enabled = False
            btn_cancel.Enabled = True
            ProgressBar1.Value = 0
            ' The separator is added only when preview text exists, which keeps the preview above
            ' the execution log.
            If RichTextBox1.TextLength > 0 Then
                RichTextBox1.AppendText(Environment.NewLine & "Execution Log" & Environment.NewLine)
                RichTextBox1.AppendText(New String("-"c, 60) & Environment.NewLine)
            End If

            Dim options As New UpgradePackageExecutionOptions With {
                    .ConnectionString = code.frmupgradeprocess.GetCOnnectString(),
                    .PackageRoot = UpgradePackageRunner.GetDefaultPackageRoot(),
                    .CancellationRequested = Function() stop_install,
                    .ExcludedPackageVersions = UpgradePackageRunner.GetFreshInstallOnlyMigrationVersions(),
                    .ContinueAfterSqlFailure = True
                }

            If Not UpgradePackageRunner.HasMigrationPackages(options.PackageRoot) Then
                Throw New ApplicationException("No migration packages found. Legacy aitdata.xml fallback has been removed.")
            End If

            Dim result As UpgradePackageExecutionResult = UpgradePackageRunner.RunPendingMigrations(options, AddressOf HandleUpgradeProgress)
            hadFailure = result.HadFailure
            errorCount = result.ErrorCount
            ' Cancellation is checked before failure, so a canceled run that also had errors shows
            ' Close; btn_next_Click relies on that Close text.
            If result.WasCanceled Then
                AppendLog("Process canceled by user.")
                btn_next.Text = "Close"
                btn_next.Enabled = True
            ElseIf result.HadFailure Then
                AppendLog("Upgrade completed with warnings. Total warnings: " & result.ErrorCount.ToString())
                btn_next.Text = "Next"
                btn_next.Enabled = True
            Else
                AppendLog("Successfully Updated Database...")
                btn_next.Text = "Next"
                btn_next.Enabled = True
            End If
            btn_cancel.Enabled = True
            executionCompleted = True
            CompleteCliAndClose(result)
        Catch ex As Exception
            hadFailure = True
            errorCount += 1
            AppendLog("Upgrade failed: " & ex.Message)
            btn_next.Text = "Next"
            btn_next.Enabled = True
            executionCompleted = True
            CompleteCliAndClose(Nothing)
        Finally
            Application.DoEvents()
        End Try
    End Sub
    Private Sub HandleUpgradeProgress(info As UpgradeProgressInfo)
        If info Is Nothing Then
            Return
        End If
        ' A nonpositive total keeps the existing maximum but forces it to at least 1, e.g.
        ' TotalSteps 0 with Maximum 0 gives Maximum 1.
        If info.TotalSteps > 0 Then
            ProgressBar1.Maximum = info.TotalSteps
        ElseIf ProgressBar1.Maximum <= 0 Then
            ProgressBar1.Maximum = 1
        End If
        ' Negative steps leave the bar unchanged; larger steps are clamped, e.g. CurrentStep 12
        ' with Maximum 10 shows 10.
        If info.CurrentStep >= 0 Then
            Dim currentValue = info.CurrentStep
            If currentValue < 0 Then currentValue = 0
            If currentValue > ProgressBar1.Maximum Then currentValue = ProgressBar1.Maximum
            ProgressBar1.Value = currentValue
        End If
        If Not String.IsNullOrWhiteSpace(info.Message) Then
            AppendLog(info.Message)
        End If
        ' The run happens on the UI thread, so DoEvents here is what lets the log repaint and lets
        ' Cancel clicks reach stop_install between steps.
        Application.DoEvents()
    End Sub
    Private Sub AppendLog(message As String)
        RichTextBox1.AppendText(message & Environment.NewLine)
    End Sub
    Private Sub LoadPreview()
        RichTextBox1.Clear()
        migrationManifestPaths = New List(Of String)

        Try
            Dim packageRoot As String = UpgradePackageRunner.GetDefaultPackageRoot()
            migrationManifestPaths = UpgradePackageRunner.FindMigrationPackages(packageRoot)
            Dim countedMigrationPackages As Integer = CountUpgradeMigrationPackages(migrationManifestPaths)
            ' Example: 10 manifests found with 8 counted gives 2 skipped.
            Dim skippedFreshOnlyCount As Integer = migrationManifestPaths.Count - countedMigrationPackages

            AppendLog("Upgrade Date: " & If(upgradeDate.HasValue, upgradeDate.Value.ToString("yyyy-MM-dd"), "(all dates)"))
            AppendLog("Selection Mode: Pending migration packages")
            AppendLog("Installed Version: " & If(String.IsNullOrWhiteSpace(Old_Version), "(unknown)", Old_Version))
            AppendLog("Target Database: " & code.frmupgradeprocess.ComboBox2.Text)
            AppendLog("Package Root: " & packageRoot)
            AppendLog("Migration Packages: " & countedMigrationPackages.ToString())
            If skippedFreshOnlyCount > 0 Then
                AppendLog("Fresh-install-only packages skipped in upgrade: " & skippedFreshOnlyCount.ToString())
            End If
            AppendLog("")

            ' With no packages, Execute stays disabled; in unattended mode the Shown handler then
            ' finishes immediately.
            If migrationManifestPaths.Count = 0 Then
                AppendLog("No migration packages were found. Legacy aitdata.xml fallback has been removed.")
                btn_next.Enabled = False
                btn_next.Text = "Next"
                Exit Sub
            End If

            AppendSummaryByType()
            AppendSelectedRecords()
            btn_next.Text = "Execute"
            btn_next.Enabled = True
        Catch ex As Exception
            AppendLog("Failed to load upgrade preview: " & ex.Message)
            btn_next.Enabled = False
        End Try

    End Sub

    Private Sub AppendSummaryByType()
        AppendLog("Summary By Type")
        AppendLog(New String("-"c, 60))
        Dim typeCounts As New Dictionary(Of String, Integer)
        For Each manifestPath In migrationManifestPaths
            ' Each manifest is loaded again here. Scripts in fresh-install-only packages are left
            ' out, and blank script types are grouped under "(unknown)".
            Dim manifest = UpgradePackageJson.LoadManifest(manifestPath)
            If UpgradePackageRunner.IsFreshInstallOnlyMigration(manifest.PackageVersion) Then Continue For
            If manifest.Scripts Is Nothing Then Continue For
            For Each script In manifest.Scripts
                Dim key = If(String.IsNullOrWhiteSpace(script.ScriptType), "(unknown)", script.ScriptType)
                If typeCounts.ContainsKey(key) Then
                    typeCounts(key) += 1
                Else
                    typeCounts.Add(key, 1)
                End If
            Next
        Next

        If typeCounts.Count = 0 Then
            AppendLog("(no scripts)")
        Else
            ' Keys are sorted so the summary order does not depend on dictionary order.
            Dim typeKeys As New List(Of String)(typeCounts.Keys)
            typeKeys.Sort()
            For Each typeKey In typeKeys
                AppendLog(typeKey & ": " & typeCounts(typeKey).ToString())
            Next
        End If

        AppendLog("")
    End Sub

    Private Sub AppendSelectedRecords()
        AppendLog("Migration Packages")
        AppendLog(New String("-"c, 60))
        Dim orderedItems As New List(Of String)(migrationManifestPaths)
        ' Sorted by path, ignoring case; this order only affects the listing written to the log.
        orderedItems.Sort(StringComparer.OrdinalIgnoreCase)
        For Each manifestPath In orderedItems
            Dim manifest = UpgradePackageJson.LoadManifest(manifestPath)
            If UpgradePackageRunner.IsFreshInstallOnlyMigration(manifest.PackageVersion) Then
                Continue For
            End If
            Dim total As Integer = 0
            If manifest.Scripts IsNot Nothing Then
                total = manifest.Scripts.Count
            End If
            AppendLog(String.Format("{0} | {1} script(s) | {2}",
                                    manifest.PackageVersion,
                                    total.ToString(),
                                    manifestPath))
        Next

        AppendLog("")
        AppendFreshInstallOnlySkippedRecords(orderedItems)
        AppendLog("Click Execute to apply these packages.")
    End Sub

    ''' <summary>
    ''' Counts manifests whose version is not fresh-install-only; Nothing yields 0, and the caller
    ''' derives the skipped count from this result.
    ''' </summary>
    Private Function CountUpgradeMigrationPackages(manifestPaths As List(Of String)) As Integer
        Dim total As Integer = 0
        If manifestPaths Is Nothing Then
            Return total
        End If

        For Each manifestPath In manifestPaths
            Dim manifest = UpgradePackageJson.LoadManifest(manifestPath)
            If UpgradePackageRunner.IsFreshInstallOnlyMigration(manifest.PackageVersion) Then
                Continue For
            End If
            total += 1
        Next

        Return total
    End Function

    ''' <summary>
    ''' Lists the skipped versions in the sorted path order and writes nothing when there are none.
    ''' </summary>
    Private Sub AppendFreshInstallOnlySkippedRecords(orderedItems As List(Of String))
        Dim freshOnlyVersions As New List(Of String)
        For Each manifestPath In orderedItems
            Dim manifest = UpgradePackageJson.LoadManifest(manifestPath)
            If UpgradePackageRunner.IsFreshInstallOnlyMigration(manifest.PackageVersion) Then
                freshOnlyVersions.Add(manifest.PackageVersion)
            End If
        Next

        If freshOnlyVersions.Count = 0 Then
            Exit Sub
        End If

        AppendLog("Fresh-Install-Only Packages Skipped")
        AppendLog(New String("-"c, 60))
        For Each version In freshOnlyVersions
            AppendLog(version)
        Next

        AppendLog("")
    End Sub

    ''' <summary>
    ''' Closes and disposes the given connection if one is passed, then disposes this form.
    ''' </summary>
    Sub cancel_setup(cn As SqlClient.SqlConnection)
        RichTextBox1.AppendText(vbCrLf & "Process Canceled ...")
        If Not IsNothing(cn) Then
            cn.Close()
            cn.Dispose()
        End If
        System.GC.Collect()
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Scans the text split on carriage returns; the first line containing uppercase "CREATE " and
    ''' one of procedure, view or table decides the result, checked in that order on the lowercased
    ''' line. For example, "CREATE VIEW x" gives View, and text with no such line gives Query.
    ''' </summary>
    Function Get_Types(vl As String) As SQLTypes
        For Each li In vl.Split(vbCr)
            If li.Contains("CREATE ") Then
                li = li.ToString.ToLower
                If li.Contains("procedure") Then
                    Return SQLTypes.StoredProcedure
                ElseIf li.Contains("view") Then
                    Return SQLTypes.View
                ElseIf li.Contains("table") Then
                    Return SQLTypes.Tables
                End If
            End If
        Next
        Return SQLTypes.Query
    End Function
    Private Sub CompleteCliAndClose(result As UpgradePackageExecutionResult)
        ' Only unattended modes close here; interactive runs leave the form open for the Next
        ' button.
        If Not (AutoCloseOnComplete OrElse CliUpgradeMode) Then
            Return
        End If

        ' Exit codes are 3 for cancel, 2 for failure and 0 for success. With a result, its own
        ' flags decide; without one, on the exception path, the form's stop and failure flags
        ' decide.
        If result IsNot Nothing AndAlso result.WasCanceled Then
            SetCliExitCode(3)
            Me.DialogResult = DialogResult.Cancel
        ElseIf result IsNot Nothing Then
            If result.Succeeded Then
                SetCliExitCode(0)
                Me.DialogResult = DialogResult.OK
            Else
                SetCliExitCode(2)
                Me.DialogResult = DialogResult.Abort
            End If
        ElseIf stop_install Then
            SetCliExitCode(3)
            Me.DialogResult = DialogResult.Cancel
        ElseIf hadFailure Then
            SetCliExitCode(2)
            Me.DialogResult = DialogResult.Abort
        Else
            SetCliExitCode(0)
            Me.DialogResult = DialogResult.OK
        End If
        Me.Close()
    End Sub
    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        stop_install = True
        If AutoCloseOnComplete OrElse CliUpgradeMode Then
            SetCliExitCode(3)
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
            Return
        End If
        ' While the run is still in progress it stops at its next cancellation check and leaves
        ' the form open with Close on the Next button.
        If executionStarted AndAlso Not executionCompleted Then
            Return
        End If
        ' Outside a run, Cancel disposes this form and shows frmupgrade again.
        cancel_setup(Nothing)
        code.frmupgrade.Show()
    End Sub
    Private Sub btn_next_Click(sender As Object, e As EventArgs) Handles btn_next.Click
        If Not executionStarted Then
            Run()
            Return
        End If

        ' In unattended mode, any Next click after a start reports exit code 0 and OK.
        If AutoCloseOnComplete OrElse CliUpgradeMode Then
            SetCliExitCode(0)
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            ' Clicks while a run is still in progress do nothing.
            If executionCompleted Then
                If btn_next.Text = "Close" Then
                    Me.DialogResult = DialogResult.Cancel
                    Me.Close()
                Else
                    ' After success or warnings, control passes to frmcreatefiles in upgrade mode.
                    ' Setting OK keeps FormClosing from treating the later close as a
                    ' cancellation.
                    code.frmcreatefiles.Is_Upgrade = True
                    code.frmcreatefiles.Show()
                    Me.DialogResult = DialogResult.OK
                End If
            End If
        End If
    End Sub
    Public Enum SQLTypes
        StoredProcedure
        View
        Tables
        Query
    End Enum

    Private Sub frm_upgrade_wizard_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ApplyFormIcon(Me)
        ' Next starts disabled and LoadPreview enables it only when packages exist. In unattended
        ' modes, that state decides whether to run or to finish at once with an empty result.
        btn_next.Enabled = False
        btn_next.Text = "Execute"
        LoadPreview()

        If AutoCloseOnComplete OrElse CliUpgradeMode Then
            If btn_next.Enabled Then
                Run()
            Else
                executionStarted = True
                executionCompleted = True
                CompleteCliAndClose(New UpgradePackageExecutionResult())
            End If
        End If
    End Sub
End Class
