' Installs every service listed in ServiceInstallerHelper.ServiceList on a background task while
' the form shows progress, then closes with OK, Cancel or Abort. The Load handler sizes the
' progress bar to the list and starts RunWork. RunWork reports back through UpdateStatus and
' UpdateProgress, which marshal to the UI thread with BeginInvoke. The cancel button and the loop
' share one token source, and the first failed install stops the loop.
Imports System.IO
Imports System.Threading

Public Class FrmServiceProgress

    Private ReadOnly _filePath As String
    ''' <summary>
    ''' Cancellation is only checked before each row starts, so an install already under way runs to
    ''' completion.
    ''' </summary>
    Private ReadOnly _cts As New CancellationTokenSource()

    Public Sub New(ByVal filepth As String)
        InitializeComponent()
        _filePath = filepth
    End Sub

    Private Sub FrmServiceProgress_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            SetupWizardBranding.Apply(Me)
            ProgressBar1.Minimum = 0
            ' The maximum equals the row count so each finished row moves the bar one step; with 3
            ' services the bar goes 1, 2, 3.
            ProgressBar1.Maximum = ServiceInstallerHelper.ServiceList.Count
            ProgressBar1.Value = 0
            Label1.Text = "Starting..."
            ' The task is not awaited; the form learns the outcome only when RunWork posts the
            ' close back to the UI thread.
            Task.Run(Sub() RunWork(_cts.Token))
        Catch ex As Exception
            MsgBox("FrmServiceProgress_Load: " & ex.Message, vbCritical, "FrmServiceProgress_Load")
            DialogResult = DialogResult.Abort
            Me.Close()
        End Try
    End Sub

    Private Sub RunWork(ByVal token As CancellationToken)
        Dim progress As Integer = 0
        Dim result As DialogResult = DialogResult.OK
        Try

            For Each row As String() In ServiceInstallerHelper.ServiceList
                If token.IsCancellationRequested Then
                    result = DialogResult.Cancel
                    Exit For
                End If
                ' Each row holds the executable name relative to the install folder, then the
                ' service name, then the display name.
                Dim exefile As String = Path.Combine(_filePath, row(0))
                Dim servicename As String = row(1)
                Dim displayname As String = row(2)
                UpdateStatus(String.Format("Installing {0}...", displayname))
                ' For agent services a bootstrap key is prepared before installing, and any
                ' non-blank message from it is shown.
                If MaxReportsV2RegistrationBootstrap.IsAgentService(servicename) Then
                    Dim bootstrapResult = MaxReportsV2RegistrationBootstrap.PrepareBootstrapKey(_filePath, String.Empty, False)
                    If Not String.IsNullOrWhiteSpace(bootstrapResult.Message) Then
                        UpdateStatus(bootstrapResult.Message)
                    End If
                End If
                Dim response = ServiceInstallerHelper.InstallSolviLorService(exefile, servicename, displayname, "")

                ' The counter rises before the result is checked, so a failed row still advances
                ' the bar.
                progress += 1
                UpdateProgress(progress)
                If Not response Then
                    Dim installError = ServiceInstallerHelper.LastError
                    Dim failMessage As String
                    If String.IsNullOrWhiteSpace(installError) Then
                        failMessage = String.Format("Failed: {0}", displayname)
                    Else
                        failMessage = String.Format("Failed: {0}. {1}", displayname, installError)
                    End If
                    UpdateStatus(failMessage)
                    MsgBox(failMessage, vbCritical, "FrmServiceProgress.RunWork")
                    result = DialogResult.Abort
                    Exit For
                End If
            Next
            ' Setting DialogResult and closing touch the form, so they are posted to the UI
            ' thread.
            Me.BeginInvoke(Sub()
                               DialogResult = result
                               Me.Close()
                           End Sub)
        Catch ex As Exception
            MsgBox("FrmServiceProgress.RunWork: " & ex.Message, vbCritical, "FrmServiceProgress.RunWork")
            Me.BeginInvoke(Sub()
                               DialogResult = DialogResult.Abort
                               Me.Close()
                           End Sub)
        End Try
    End Sub

    Private Sub UpdateStatus(ByVal text As String)
        Try
            ' Without a window handle BeginInvoke cannot post, so the update is dropped instead.
            If Me.IsHandleCreated Then
                Me.BeginInvoke(Sub()
                                   Label1.Text = text
                               End Sub)
            End If
        Catch ex As Exception
            MsgBox("FrmServiceProgress.UpdateStatus: " & ex.Message, vbCritical, "FrmServiceProgress.UpdateStatus")
        End Try
    End Sub

    Private Sub UpdateProgress(ByVal value As Integer)
        Try
            If Me.IsHandleCreated Then
                Me.BeginInvoke(Sub()
                                   ' Clamping keeps the value inside the bar's range so the setter
                                   ' cannot throw; 5 with a maximum of 3 becomes 3.
                                   ProgressBar1.Value = Math.Min(Math.Max(value, ProgressBar1.Minimum), ProgressBar1.Maximum)
                               End Sub)
            End If
        Catch ex As Exception
            MsgBox("FrmServiceProgress.UpdateProgress: " & ex.Message, vbCritical, "FrmServiceProgress.UpdateProgress")
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Try
            ' Disabling the button stops repeat clicks; later status updates from RunWork can
            ' overwrite this label text.
            btnCancel.Enabled = False
            _cts.Cancel()
            Label1.Text = "Cancelling..."
        Catch ex As Exception
            MsgBox("FrmServiceProgress.btnCancel_Click: " & ex.Message, vbCritical, "FrmServiceProgress.btnCancel_Click")
        End Try
    End Sub
End Class
