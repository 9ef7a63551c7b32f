' Runs a fresh database install once the form is shown. Run prints a summary of the newest
' baseline package, builds a FreshInstallOptions from values on the other wizard forms, and hands
' it to FreshInstallProcessor.Run, which reports progress back through HandleInstallProgress.
' Progress messages go to the text box, and any that look like errors are also buffered with a
' timestamp and written by FlushLogToFile to a per-database log file. The stop_install flag
' carries cancellation from the Cancel button or the close box to the running install. On
' cancellation, cancel_setup drops the database only when databaseCreated says this run made it,
' then disposes the form.
Imports System.Data.SqlClient
Imports System.IO

Public Class frm_apply_wizard
    ''' <summary>
    ''' Set by the Cancel button or by closing without OK. The processor reads it through the
    ''' CancellationRequested delegate, and RunSeedCommand checks it before each command.
    ''' </summary>
    Private stop_install As Boolean
    Private hadFailure As Boolean = False
    Private errorCount As Integer = 0
    ''' <summary>
    ''' Copied from the install result. It gates both dropping the database on cancellation and
    ''' RegisterNewConnection, so a cancelled run drops the database only when the last install
    ''' reported creating it.
    ''' </summary>
    Private databaseCreated As Boolean = False
    ''' <summary>
    ''' Guards both registration paths, so a connection is added at most once between resets in Run.
    ''' </summary>
    Private connectionRegistered As Boolean = False
    ''' <summary>
    ''' Stays empty until the first flush that has something to write, then is reused so later
    ''' flushes in the same run overwrite the same file.
    ''' </summary>
    Private logFilePath As String = String.Empty
    ''' <summary>
    ''' Holds only error-like lines, each already timestamped, not the full progress text.
    ''' </summary>
    Private logBuffer As List(Of String) = New List(Of String)()

    Private Sub frm_apply_wizard_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetupWizardBranding.Apply(Me)
    End Sub
    ''' <summary>
    ''' Any close other than through the Next button sets the cancel flag, so an install still
    ''' running stops at its next cancellation check.
    ''' </summary>
    Private Sub frm_apply_wizard_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Me.DialogResult <> Windows.Forms.DialogResult.OK Then
            stop_install = True
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    ''' <summary>
    ''' A Nothing message becomes a blank line; this writes only to the screen, not to the file
    ''' buffer.
    ''' </summary>
    Private Sub AppendLog(ByVal message As String)
        Dim safeMessage As String = If(message, String.Empty)
        RichTextBox1.AppendText(safeMessage + Environment.NewLine)
    End Sub

    ''' <summary>
    ''' Blank messages are dropped; others get a "[yyyy-MM-dd HH:mm:ss]" prefix.
    ''' </summary>
    Private Sub BufferErrorLog(ByVal message As String)
        If String.IsNullOrWhiteSpace(message) Then
            Return
        End If

        logBuffer.Add(String.Format("[{0}] {1}", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), message))
    End Sub

    ''' <summary>
    ''' Case-insensitive substring test: "Script FAILED on 004.sql" lowercases to contain "failed"
    ''' and matches. "cannot " needs a trailing space, so a message ending in "cannot" does not
    ''' match.
    ''' </summary>
    Private Function IsErrorLogMessage(ByVal message As String) As Boolean
        If String.IsNullOrWhiteSpace(message) Then
            Return False
        End If

        Dim normalized = message.Trim().ToLowerInvariant()
        Return normalized.Contains("error") OrElse _
               normalized.Contains("failed") OrElse _
               normalized.Contains("invalid") OrElse _
               normalized.Contains("could not") OrElse _
               normalized.Contains("cannot ") OrElse _
               normalized.Contains("exception") OrElse _
               normalized.Contains("already has") OrElse _
               normalized.Contains("not found")
    End Function

    ''' <summary>
    ''' With an empty buffer nothing is written and logFilePath stays empty, which is why Run shows
    ''' a log path only when it is set. Each call rewrites the whole file from the buffer, so
    ''' repeated flushes do not duplicate lines, and "Started" records the flush time.
    ''' </summary>
    Private Sub FlushLogToFile()
        If logBuffer.Count = 0 Then
            Return
        End If

        If String.IsNullOrWhiteSpace(logFilePath) Then
            Dim logFolder = Path.Combine(Application.StartupPath, "Logs")
            Directory.CreateDirectory(logFolder)
            Dim databaseSegment = code.frmserver.Selected_Database
            If String.IsNullOrWhiteSpace(databaseSegment) Then
                databaseSegment = "database"
            End If

            ' Makes the database name usable in a file name, e.g. "Shop:Main" becomes "Shop_Main".
            For Each invalidChar In Path.GetInvalidFileNameChars()
                databaseSegment = databaseSegment.Replace(invalidChar, "_"c)
            Next

            logFilePath = Path.Combine(logFolder, String.Format("SetupWizard_{0}_{1}.log", databaseSegment, DateTime.Now.ToString("yyyyMMdd_HHmmss")))
        End If

        Dim builder As New System.Text.StringBuilder()
        builder.AppendLine("Setup Wizard Log")
        builder.AppendLine("Started: " + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"))

        For Each line In logBuffer
            builder.AppendLine(line)
        Next

        File.WriteAllText(logFilePath, builder.ToString(), System.Text.Encoding.UTF8)
    End Sub

    ''' <summary>
    ''' The bar maximum follows TotalSteps when it is positive; otherwise the previous maximum is
    ''' kept, with 1 as the floor. The step is clamped into 0..Maximum, so TotalSteps 40 with
    ''' CurrentStep 45 shows 40, and CurrentStep -2 shows 0.
    ''' </summary>
    Private Sub HandleInstallProgress(ByVal info As UpgradeProgressInfo)
        If info Is Nothing Then
            Return
        End If

        If info.TotalSteps > 0 Then
            ProgressBar1.Maximum = info.TotalSteps
        ElseIf ProgressBar1.Maximum <= 0 Then
            ProgressBar1.Maximum = 1
        End If

        Dim currentStep As Integer = info.CurrentStep
        If currentStep < 0 Then
            currentStep = 0
        End If

        If currentStep > ProgressBar1.Maximum Then
            currentStep = ProgressBar1.Maximum
        End If

        ProgressBar1.Value = currentStep

        If Not String.IsNullOrWhiteSpace(info.Message) Then
            AppendLog(info.Message)
            If IsErrorLogMessage(info.Message) Then
                BufferErrorLog(info.Message)
            End If
        End If

        ' The install runs on the UI thread, so pumping messages here repaints the form and lets a
        ' Cancel click or close set stop_install mid-install.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Sets Application_Version from the manifest, and Run calls this before
    ''' BuildFreshInstallOptions, which reads that version.
    ''' </summary>
    Private Sub LoadInstallSummary()
        RichTextBox1.Clear()

        Try
            Dim packageRoot As String = UpgradePackageRunner.GetDefaultPackageRoot()
            If UpgradePackageRunner.HasBaselinePackage(packageRoot) Then
                Dim manifestPath As String = UpgradePackageRunner.FindLatestBaselinePackage(packageRoot)
                Dim manifest As UpgradePackageManifest = UpgradePackageJson.LoadManifest(manifestPath)
                code.frmcreatefiles.Application_Version = manifest.PackageVersion

                AppendLog("Install Mode: New database")
                AppendLog("Selection Mode: Latest baseline package + pending migrations")
                AppendLog("Package Manifest: " + manifestPath)
                AppendLog("Target Database: " + code.frmserver.Selected_Database)
                AppendLog("Application Version: " + code.frmcreatefiles.Application_Version)
                AppendLog("")

                ' Counts scripts per type case-insensitively, keeping the first spelling seen, so
                ' "Table", "table", "View" print as "Table: 2" and "View: 1". Blank types are
                ' counted under "(unknown)".
                Dim scriptTypeCounts = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
                If manifest.Scripts IsNot Nothing Then
                    For Each scriptItem As UpgradePackageScript In manifest.Scripts
                        Dim scriptType As String = If(String.IsNullOrWhiteSpace(scriptItem.ScriptType), "(unknown)", scriptItem.ScriptType)
                        If Not scriptTypeCounts.ContainsKey(scriptType) Then
                            scriptTypeCounts.Add(scriptType, 0)
                        End If

                        scriptTypeCounts(scriptType) += 1
                    Next
                End If

                AppendLog("Summary By Type")
                AppendLog(New String("-"c, 60))

                Dim scriptTypes As New List(Of String)(scriptTypeCounts.Keys)
                scriptTypes.Sort()

                For Each scriptType In scriptTypes
                    AppendLog(scriptType + ": " + scriptTypeCounts(scriptType).ToString())
                Next

                AppendLog("")
                AppendLog("Please Wait ...")
            Else
                AppendLog("Install Mode: New database")
                AppendLog("Selection Mode: Baseline package required")
                AppendLog("Target Database: " + code.frmserver.Selected_Database)
                AppendLog("Package Root: " + packageRoot)
                AppendLog("Error: " + UpgradePackageRunner.BuildMissingBaselinePackageMessage(packageRoot))
                AppendLog("")
            End If
        Catch ex As Exception
            Dim errorMessage = "Failed to load install summary: " + ex.Message
            AppendLog(errorMessage)
            BufferErrorLog(errorMessage)
        End Try
    End Sub

    ''' <summary>
    ''' Control values are read at call time. CancellationRequested is a lambda, so the processor
    ''' sees later changes to stop_install rather than a snapshot. ConnectionUpdater sends
    ''' registration back through RegisterFreshConnection so its once-only guard applies.
    ''' </summary>
    Private Function BuildFreshInstallOptions() As FreshInstallOptions
        Return New FreshInstallOptions() With {
            .MasterConnectionString = code.frmserver.selected_master_connection_string,
            .TargetConnectionString = code.frmserver.Selected_Connection_String,
            .TargetDatabaseName = code.frmserver.Selected_Database,
            .PackageRoot = UpgradePackageRunner.GetDefaultPackageRoot(),
            .InstallPath = code.frmcreatefiles.TextBox1.Text,
            .CreateDesktopShortcut = True,
            .ApplicationVersion = code.frmcreatefiles.Application_Version,
            .ConnectionName = "PrisaVex",
            .ServerName = code.frmserver.cmbServer.Text,
            .UserId = code.frmserver.txt_user_id.Text,
            .Password = code.frmserver.txt_password.Text,
            .CompanyName = code.frmcompany.txt_company_name.Text,
            .AdminId = code.frmcompany.txt_id.Text,
            .AdminUserName = code.frmcompany.txt_user_name.Text,
            .AdminPassword = code.frmcompany.txt_password.Text,
            .CurrencyCode = Convert.ToString(code.frmcompany.cmb_currency.SelectedValue),
            .CurrencyDigits = GetSelectedCurrencyDigits(),
            .CountryCode = GetSelectedCountryCode(),
            .Phone2 = code.frmcompany.txt_phone2.Text,
            .Mobile = code.frmcompany.txt_mobile.Text,
            .CancellationRequested = Function() stop_install,
            .ConnectionUpdater = AddressOf RegisterFreshConnection
        }
    End Function

    ''' <summary>
    ''' Returns 3 when nothing is selected, the item is not a DataRowView, the curr_digit column is
    ''' missing, or the conversion throws; that exception is swallowed without logging.
    ''' </summary>
    Private Function GetSelectedCurrencyDigits() As Integer
        Try
            If code.frmcompany.cmb_currency.SelectedItem IsNot Nothing Then
                Dim currencyRow As DataRowView = TryCast(code.frmcompany.cmb_currency.SelectedItem, DataRowView)
                If currencyRow IsNot Nothing AndAlso currencyRow.Row.Table.Columns.Contains("curr_digit") Then
                    Return CInt(currencyRow("curr_digit"))
                End If
            End If
        Catch
        End Try

        Return 3
    End Function

    ''' <summary>
    ''' Reads a "Code" property by reflection, so any item type exposing it works. The default "BH"
    ''' stays when nothing is selected or the property is absent, and a failure is buffered for the
    ''' log file.
    ''' </summary>
    Private Function GetSelectedCountryCode() As String
        Dim countryCode As String = "BH"
        Try
            If code.frmcompany.cmb_country.SelectedItem IsNot Nothing Then
                Dim countryItem = code.frmcompany.cmb_country.SelectedItem
                If countryItem IsNot Nothing AndAlso countryItem.GetType().GetProperty("Code") IsNot Nothing Then
                    countryCode = Convert.ToString(countryItem.GetType().GetProperty("Code").GetValue(countryItem, Nothing))
                End If
            End If
        Catch ex As Exception
            BufferErrorLog("Country selection failed: " + ex.Message)
        End Try

        Return countryCode
    End Function

    Private Sub RegisterFreshConnection(ByVal connectionName As String, ByVal serverName As String, ByVal databaseName As String, ByVal userId As String, ByVal password As String, ByVal applicationVersion As String, ByVal installPath As String)
        If connectionRegistered Then
            Return
        End If

        code.frm_conn.Add_New_Connection_Verified(connectionName, serverName, databaseName, userId, password, applicationVersion, "RETA", installPath, True)
        connectionRegistered = True
    End Sub

    ''' <summary>
    ''' Checks cancellation before each statement, so a cancel takes effect between statements by
    ''' throwing OperationCanceledException.
    ''' </summary>
    Private Sub RunSeedCommand(ByVal cn As SqlConnection, ByVal sql As String)
        If stop_install Then
            Throw New OperationCanceledException("Process canceled by user.")
        End If

        Using seedCommand As New SqlCommand(sql, cn)
            seedCommand.CommandType = CommandType.Text
            seedCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Unlike the fresh path, this takes the database from ComboBox2 and the version from
    ''' Application.ProductVersion, and does nothing unless this run created the database.
    ''' </summary>
    Private Sub RegisterNewConnection()
        If connectionRegistered OrElse Not databaseCreated Then
            Return
        End If

        Call code.frm_conn.Add_New_Connection_Verified("PrisaVex", code.frmserver.cmbServer.Text, code.frmserver.ComboBox2.Text, code.frmserver.txt_user_id.Text, code.frmserver.txt_password.Text, Application.ProductVersion, "RETA", code.frmcreatefiles.TextBox1.Text, True)
        connectionRegistered = True
    End Sub
    ''' <summary>
    ''' Resets every per-run field except stop_install. The order matters: the summary sets the
    ''' version before the options are built, and the cancel check comes before the success check,
    ''' so a cancelled run is cleaned up rather than reported as failed.
    ''' </summary>
    Public Sub Run()
        hadFailure = False
        errorCount = 0
        databaseCreated = False
        connectionRegistered = False
        logFilePath = String.Empty
        logBuffer.Clear()

        Try
            btn_next.Enabled = False
            btn_cancel.Enabled = False
            ProgressBar1.Value = 0

            LoadInstallSummary()

            ' Blocks until the install finishes; progress arrives meanwhile through
            ' HandleInstallProgress.
            Dim freshInstallResult As FreshInstallResult = FreshInstallProcessor.Run(BuildFreshInstallOptions(), AddressOf HandleInstallProgress)
            databaseCreated = freshInstallResult.DatabaseCreated
            hadFailure = freshInstallResult.HadFailure
            errorCount = freshInstallResult.ErrorCount
            If Not String.IsNullOrWhiteSpace(freshInstallResult.ApplicationVersion) Then
                code.frmcreatefiles.Application_Version = freshInstallResult.ApplicationVersion
            End If

            ' Flushing before the cancel check saves buffered errors to disk before cancel_setup
            ' disposes the form.
            FlushLogToFile()

            If stop_install Then
                cancel_setup(Nothing)
                Return
            End If

            ' Turns a failed result into an exception so the general handler below logs it and
            ' re-enables the buttons; that handler adds one to the error count from the result.
            If Not freshInstallResult.Succeeded Then
                Throw New ApplicationException(freshInstallResult.ErrorMessage)
            End If

            ProgressBar1.Value = 0
            AppendLog("Database Created Successfully ...")

            If freshInstallResult.HadFailure Then
                AppendLog("Warning: Setup completed with script warnings. Review the setup log file for details.")
            End If

            FlushLogToFile()

            ' The path is set only if some error-like message was buffered during this run.
            If Not String.IsNullOrWhiteSpace(logFilePath) Then
                AppendLog("Log File: " + logFilePath)
            End If

            btn_next.Enabled = True
            btn_cancel.Enabled = True
        Catch ex As OperationCanceledException
            AppendLog(ex.Message)
            FlushLogToFile()
            cancel_setup(Nothing)
        Catch ex As Exception
            hadFailure = True
            errorCount += 1
            AppendLog("Connection registration skipped because fresh install did not complete successfully.")
            Dim errorMessage = "Error: " + ex.Message
            AppendLog(errorMessage)
            BufferErrorLog(errorMessage)
            FlushLogToFile()
            If Not String.IsNullOrWhiteSpace(logFilePath) Then
                AppendLog("Log File: " + logFilePath)
            End If
            btn_next.Enabled = True
            btn_cancel.Enabled = True
        Finally
            If Not Me.IsDisposed Then
                btn_next.Enabled = True
                btn_cancel.Enabled = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Closes and disposes a connection if one is passed, drops the database when this run created
    ''' it, then disposes the form.
    ''' </summary>
    Sub cancel_setup(ByVal cn As SqlConnection)
        RichTextBox1.AppendText(vbCrLf + "Process Canceled Created  ...")
        If Not IsNothing(cn) Then
            cn.Close()
            cn.Dispose()
        End If

        DropNewDatabaseIfCreated()

        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Does nothing unless this run created the database. The DB_ID test takes the name as a
    ''' parameter, so an already missing database is left alone. SINGLE_USER WITH ROLLBACK IMMEDIATE
    ''' ends other sessions so the DROP is not blocked by open connections. If connect returns
    ''' Nothing, the cleanup is skipped without a message.
    ''' </summary>
    Private Sub DropNewDatabaseIfCreated()
        If Not databaseCreated OrElse String.IsNullOrWhiteSpace(code.frmserver.Selected_Database) Then
            Return
        End If

        Try
            Dim databaseName = code.frmserver.Selected_Database.Trim()
            Dim quotedName = QuoteSqlIdentifier(databaseName)
            Dim dropSql = "IF DB_ID(@DatabaseName) IS NOT NULL BEGIN ALTER DATABASE " + quotedName + " SET SINGLE_USER WITH ROLLBACK IMMEDIATE; DROP DATABASE " + quotedName + "; END"

            Using masterCn = code.frmserver.connect(True)
                If masterCn Is Nothing Then
                    Return
                End If

                Using dropCommand As New SqlCommand(dropSql, masterCn)
                    dropCommand.Parameters.Add("@DatabaseName", SqlDbType.NVarChar, 128).Value = databaseName
                    dropCommand.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Dim cleanupMessage = "Database cleanup after cancellation failed: " + ex.Message
            AppendLog(cleanupMessage)
            BufferErrorLog(cleanupMessage)
            FlushLogToFile()
        End Try
    End Sub

    ''' <summary>
    ''' Brackets a name for use in dynamic SQL by doubling any closing bracket, so "My]Db" becomes
    ''' "[My]]Db]".
    ''' </summary>
    Private Shared Function QuoteSqlIdentifier(ByVal value As String) As String
        If String.IsNullOrWhiteSpace(value) Then
            Throw New ArgumentException("Database name is required.", "value")
        End If

        Return "[" + value.Replace("]", "]]") + "]"
    End Function


    ''' <summary>
    ''' Sets the flag before cleanup so anything still polling it sees the cancel, then returns the
    ''' user to the server form.
    ''' </summary>
    Private Sub btn_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_cancel.Click
        stop_install = True
        cancel_setup(Nothing)
        code.frmserver.Show()
    End Sub

    ''' <summary>
    ''' Setting DialogResult to OK closes the dialog without FormClosing treating the close as a
    ''' cancel.
    ''' </summary>
    Private Sub btn_next_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_next.Click
        code.frmcreatefiles.Show()
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub frm_apply_wizard_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Posted, so that Run (and cancel_setup's Dispose) runs inside the dialog's message loop
        ' also on Mono, which raises Shown before that loop starts.
        BeginInvoke(New MethodInvoker(AddressOf Run))
    End Sub
End Class
