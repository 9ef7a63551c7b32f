' Installs the chosen prerequisites silently while the dialog shows progress: the Crystal Reports
' runtime MSI, and SQL Server 2014 Express followed by the command-line utilities MSI. Callers set
' the Install_ flags before the form loads. Load then starts BackgroundWorker1 or closes at once.
' DoWork calls Run with a callback that forwards values to ReportProgress, and ProgressChanged
' draws them on the UI thread. The SQL path extracts the installer, picks a free instance name,
' runs setup, then fixes a TCP port, restarts the service and opens the firewall. It stores the
' instance name and sa password in code.instance_name and code.sa_password.
Imports System.ComponentModel
Imports System.Reflection
Imports System.ServiceProcess
Imports Microsoft.Win32

Imports System.IO

Public Class frm_install_requerment
    Private _Install_Sqlserver2014 As Boolean 'SQL 2014
    Private _Install_Visual_C As Boolean
    Private _Install_Crystal_report As Boolean
    Private _Install_AccessDatabaseEngine As Boolean
    ''' <summary>
    ''' The folder of installers beside the startup path, used only for the SQL Express package; Run
    ''' builds the same folder from the executing assembly's location instead.
    ''' </summary>
    Private requirementfilepath As String = Application.StartupPath & "\System Requirements"
    ''' <summary>
    ''' Progress state for RunInstallerWithProgress, reset at the start of each call.
    ''' </summary>
    Dim counter As Integer = 0
    Dim max As Integer
    Dim user As String = My.Computer.Name & "\" & Environment.UserName

    Public Property Install_Sqlserver2014 As Boolean
        Get
            Return _Install_Sqlserver2014
        End Get
        Set(value As Boolean)
            _Install_Sqlserver2014 = value
        End Set
    End Property

    Public Property Install_Visual_C As Boolean
        Get
            Return _Install_Visual_C
        End Get
        Set(value As Boolean)
            _Install_Visual_C = value
        End Set
    End Property

    Public Property Install_Crystal_report As Boolean
        Get
            Return _Install_Crystal_report
        End Get
        Set(value As Boolean)
            _Install_Crystal_report = value
        End Set
    End Property

    Public Property Install_AccessDatabaseEngine As Boolean
        Get
            Return _Install_AccessDatabaseEngine
        End Get
        Set(value As Boolean)
            _Install_AccessDatabaseEngine = value
        End Set
    End Property


    ''' <summary>
    ''' Looks for the full machine\instance name in the instancename column of the SQLServiceList
    ''' instance table. Single quotes are doubled so the DataTable filter stays valid, e.g. O'Brien
    ''' is matched as 'O''Brien'.
    ''' </summary>
    Function InstanceNameExists(instanceFullName As String) As Boolean
        Dim instance As New SQLServiceList
        If instance.Instances().ToTable.Select("instancename='" & Replace(instanceFullName, "'", "''") & "'").Length > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Tries baseName1, baseName2 and so on up to baseName1000 and returns the first whose
    ''' machine-qualified name is not listed. If GrapesServer1 and GrapesServer2 exist, it returns
    ''' GrapesServer3. The bare base name is never returned, and after 1000 misses the result is
    ''' Nothing.
    ''' </summary>
    Public Function Get_New_Instance_Name(Optional baseName As String = "GrapesServer") As String
        Dim instanceCount As Integer = 1
        Dim newInstanceName As String

        Do
            newInstanceName = $"{baseName}{instanceCount}"

            Dim instanceFullName As String = $"{My.Computer.Name}\{newInstanceName}"

            If Not InstanceNameExists(instanceFullName) Then
                Return newInstanceName ' Safe to use this name
            End If

            instanceCount += 1
        Loop While instanceCount <= 1000

        ' Optional fallback message
        MessageBox.Show("No available SQL instance name found after 1000 attempts.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return Nothing
    End Function



    ''' <summary>
    ''' Setup runs in two stages: the package extracts itself quietly into a fixed folder, and only
    ''' after that process exits is SETUP.exe run from the folder. A failed setup shows a message
    ''' and returns without throwing, so Run goes on to its next step.
    ''' </summary>
    Public Sub InstallSQLServer2014WithExtract(reportProgress As Action(Of Integer))
        Try
            Dim extractPath As String = "C:\Installers\SQL2014"

            ' Create extract directory if not exists
            If Not Directory.Exists(extractPath) Then
                Directory.CreateDirectory(extractPath)
            End If

            ' Extract SQL Server files
            Dim extractProcess As New Process()
            extractProcess.StartInfo.FileName = Me.requirementfilepath & "\SQLEXPR_x64_ENU.exe"
            extractProcess.StartInfo.Arguments = "/x:" & extractPath & " /q"
            extractProcess.StartInfo.UseShellExecute = False
            extractProcess.StartInfo.CreateNoWindow = True
            extractProcess.Start()
            extractProcess.WaitForExit()

            ' If the instance name is already taken, pick a new one
            If InstanceNameExists($"{My.Computer.Name}\{code.instance_name}") Then
                code.instance_name = Get_New_Instance_Name("GrapesServer")
            End If

            Dim instalProcess As New Process()
            instalProcess.StartInfo.FileName = extractPath & "\SETUP.exe"
            instalProcess.StartInfo.UseShellExecute = False
            instalProcess.StartInfo.CreateNoWindow = True
            instalProcess.StartInfo.Verb = "runas"

            Dim instalArgs As String = ""
            instalArgs &= " /Q"
            instalArgs &= " /ACTION=Install"
            instalArgs &= " /FEATURES=SQLENGINE"
            instalArgs &= " /INSTANCENAME=" & code.instance_name
            instalArgs &= " /INSTANCEID=" & code.instance_name
            instalArgs &= " /SQLSVCACCOUNT=""NT AUTHORITY\Network Service"""
            instalArgs &= " /SQLSYSADMINACCOUNTS=""" & user & """"
            ' A fresh password for each install is stored in code.sa_password before it goes into
            ' the arguments, so code outside this form can read it.
            code.sa_password = NewSaPassword()
            instalArgs &= " /SAPWD=""" & code.sa_password & """"
            instalArgs &= " /SECURITYMODE=SQL"
            instalArgs &= " /SQLSVCSTARTUPTYPE=Automatic"
            instalArgs &= " /TCPENABLED=1"
            instalArgs &= " /NPENABLED=0"
            instalArgs &= " /BROWSERSVCSTARTUPTYPE=Automatic"
            instalArgs &= " /ADDCURRENTUSERASSQLADMIN=True"
            instalArgs &= " /IACCEPTSQLSERVERLICENSETERMS"
            instalArgs &= " /ERRORREPORTING=FALSE"
            instalArgs &= " /UpdateEnabled=FALSE"
            instalArgs &= " /ENU=True"

            instalProcess.StartInfo.Arguments = instalArgs
            instalProcess.Start()

            ' Progress is time-based, not read from setup: one tick every 500 ms, shown as
            ' ticks*100\1000. After 60 seconds (120 ticks) the bar shows 12%, and it reaches 100%
            ' after about 500 seconds.
            Dim progressValue As Integer = 0
            Dim progressMax As Integer = 1000

            While Not instalProcess.HasExited
                Threading.Thread.Sleep(500)
                progressValue += 1
                If progressValue > progressMax Then progressValue = progressMax
                reportProgress.Invoke((progressValue * 100) \ progressMax)
            End While

            ' Waits again after the polling loop so ExitCode can be read.
            instalProcess.WaitForExit()

            ' Exit code 3010 counts as success that needs a restart. Any other non-zero code takes
            ' the failure branch.
            Dim needsRestart As Boolean = (instalProcess.ExitCode = 3010)

            If instalProcess.ExitCode <> 0 AndAlso instalProcess.ExitCode <> 3010 Then
                MessageBox.Show($"SQL Server setup failed. Exit code: {instalProcess.ExitCode}", "Setup Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Dim logDir As String = "C:\Program Files\Microsoft SQL Server\120\Setup Bootstrap\Log"

                ' Takes the log subfolder with the newest creation time. When the log folder is
                ' missing there is no Summary.txt path, so Notepad is not started.
                Dim latestFolder As String = If(Directory.Exists(logDir), Directory.GetDirectories(logDir).OrderByDescending(Function(d) Directory.GetCreationTime(d)).FirstOrDefault(), Nothing)
                Dim summaryFile As String = If(latestFolder Is Nothing, "", Path.Combine(latestFolder, "Summary.txt"))

                If File.Exists(summaryFile) Then
                    Process.Start("notepad.exe", summaryFile)
                End If

                Return
            End If
            ' Configure TCP port and firewall
            ConfigureSqlPortAndFirewall(code.instance_name)

            ' The restart notice appears only after the port and firewall have been set.
            If needsRestart Then
                MessageBox.Show("SQL Server installed. Please restart to complete setup.", "Setup Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If


        Catch ex As Exception
            ' Any exception is shown and swallowed, so Run still goes on to the utilities MSI.
            MessageBox.Show("Error: " & ex.Message, "Installation Failed", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' A random sa password for one install. The fixed "Aa1#" start meets SQL Server's rule of
    ''' three kinds of character whatever the random part holds.
    ''' </summary>
    Private Function NewSaPassword() As String
        ' 18 random bytes encode to 24 Base64 characters with no padding, because 18 is a multiple
        ' of 3. With the prefix the password is 28 characters.
        Dim bytes(17) As Byte
        Using random As New Security.Cryptography.RNGCryptoServiceProvider()
            random.GetBytes(bytes)
        End Using
        Return "Aa1#" & Convert.ToBase64String(bytes)
    End Function

    ''' <summary>
    ''' Returns the chosen port, or -1 if any step throws. A timeout in WaitForStatus also lands in
    ''' the Catch.
    ''' </summary>
    Public Function ConfigureSqlPortAndFirewall(instanceName As String, Optional startPort As Integer = 1433) As Integer
        Try
            Dim usedPorts As New HashSet(Of Integer)(Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties().GetActiveTcpListeners().Select(Function(p) p.Port))

            ' The first port from startPort that has no active listener right now is chosen. If
            ' 1433 and 1434 are listening, 1435 is used.
            Dim port As Integer = startPort
            While usedPorts.Contains(port)
                port += 1
            End While

            ' Set in Registry
            Dim registryPath = $"SOFTWARE\Microsoft\Microsoft SQL Server\MSSQL12.{instanceName}\MSSQLServer\SuperSocketNetLib\Tcp\IPAll"
            ' The MSSQL12.<name> key matches because setup was given the instance name as its ID
            ' too. If the key is absent, the registry step is skipped, but the service restart and
            ' firewall rule still happen.
            Using key = Registry.LocalMachine.OpenSubKey(registryPath, True)
                If key IsNot Nothing Then
                    key.SetValue("TcpPort", port.ToString(), RegistryValueKind.String)
                    ' Blanking TcpDynamicPorts leaves IPAll on the fixed port only.
                    key.SetValue("TcpDynamicPorts", "", RegistryValueKind.String)
                End If
            End Using

            ' Restart the service
            Dim serviceName = $"MSSQL${instanceName}"
            ' The service is restarted because SQL Server reads the TCP port only at startup.
            Dim sqlService As New ServiceController(serviceName)
            If sqlService.Status = ServiceControllerStatus.Running Then
                sqlService.Stop()
                sqlService.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(10))
            End If
            sqlService.Start()
            sqlService.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(10))

            ' Add firewall rule
            Dim firewall As New Process()
            firewall.StartInfo.FileName = "cmd.exe"
            firewall.StartInfo.Arguments = $"/c netsh advfirewall firewall add rule name=""SQL Server TCP {port}"" dir=in action=allow protocol=TCP localport={port}"
            firewall.StartInfo.CreateNoWindow = True
            firewall.StartInfo.UseShellExecute = False
            firewall.Start()
            firewall.WaitForExit()

            Return port

        Catch ex As Exception
            MessageBox.Show("Port configuration failed: " & ex.Message)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Reports a raw counter of seconds waited, capped at progressMax, not a percentage. For the
    ''' Crystal MSI (max 300) the value can go past 100, and ProgressChanged caps it at 100.
    ''' </summary>
    Private Sub RunInstallerWithProgress(fileName As String, arguments As String, progressMax As Integer, reportProgress As Action(Of Integer))
        max = progressMax
        counter = 0

        Dim process As New Process()
        process.StartInfo.FileName = fileName
        process.StartInfo.Arguments = arguments
        process.StartInfo.UseShellExecute = False
        process.StartInfo.CreateNoWindow = True
        process.StartInfo.Verb = "runas"
        process.Start()

        ' WaitForExit(1000) returns True once the process ends, so each pass of the loop is about
        ' one second of waiting.
        Do While Not process.WaitForExit(1000)
            process.Refresh()
            counter += 1
            If counter > max Then counter = max
            reportProgress.Invoke(counter)
            If process.HasExited Then
                Exit Do
            End If
        Loop
        process.Close()
    End Sub

    ''' <summary>
    ''' Runs in a fixed order: Crystal Reports first, then SQL Server and its utilities. It ends by
    ''' reporting 100. It always returns Nothing.
    ''' </summary>
    Function Run(reportProgress As Action(Of Integer))
        Try
            Dim allfilename As String
            Dim extractPath As String

            allfilename = System.Reflection.Assembly.GetExecutingAssembly().Location


            ' Get the directory name from the file path
            extractPath = System.IO.Path.GetDirectoryName(allfilename)


            If Install_Crystal_report Then
                ' The MSI log is written as log.txt next to the executable.
                RunInstallerWithProgress("msiexec.exe", $"/i ""{extractPath}\System Requirements\CR13SP28MSI32_0-10010309.msi"" /qf /passive /log ""{extractPath}\log.txt""", 300, reportProgress)
            End If

            If Install_Sqlserver2014 Then
                Call InstallSQLServer2014WithExtract(reportProgress)

                ' Runs whenever SQL Server was selected, even after a failed SQL setup, because
                ' that method does not throw.
                RunInstallerWithProgress("msiexec.exe", $"/i ""{extractPath}\System Requirements\SqlCmdLnUtils.msi"" /quiet /norestart", 80, reportProgress)
            End If

            reportProgress.Invoke(100)
        Catch ex As Exception
            ' The message box opens from the worker thread, since Run is called from DoWork.
            MsgBox(ex.Message)
        End Try
        Return Nothing
    End Function


    Private Sub frm_install_requerment_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Label1.Text = "Please wait while setup installs the selected requirements."
        SetupWizardBranding.Apply(Me)

        ' When neither installer is selected, setting DialogResult ends the dialog with OK without
        ' starting the worker.
        If Install_Crystal_report Or Install_Sqlserver2014 Then
            BackgroundWorker1.WorkerReportsProgress = True  ' Enable progress reporting
            BackgroundWorker1.RunWorkerAsync()  ' Start the background worker
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        ' Call your Start function in the background worker thread
        Run(Sub(progress As Integer) Me.BackgroundWorker1.ReportProgress(progress))
    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        ' Update the ProgressBar on the UI thread
        Me.ProgressBar1.Maximum = 100  ' Ensure maximum value is 100
        ' Capping is needed because RunInstallerWithProgress can report counters up to 300.
        Me.ProgressBar1.Value = Math.Min(e.ProgressPercentage, 100)
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' Ensure the progress bar reaches 100% at the end
        Me.ProgressBar1.Value = Me.ProgressBar1.Maximum
        ' The result is OK whatever happened during installation, because Run handles its own
        ' errors.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Try
            ' Only the dialog result is changed here; the worker and any installer process it
            ' started are not signalled.
            If MsgBox("Are you sure want to exit setup ?", MsgBoxStyle.YesNo) = vbYes Then
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            End If
        Catch ex As Exception
            ' If even the confirmation box throws, the whole application exits.
            Application.Exit()
        End Try
    End Sub
End Class
