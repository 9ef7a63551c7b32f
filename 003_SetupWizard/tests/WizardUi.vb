Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Xunit

' The wizard's forms are single instances in Module code, so the tests share them and run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs test steps on one UI thread with a message loop, as the program runs its forms, and answers
''' every message box the step opens, keeping its text.
''' </summary>
Friend NotInheritable Class WizardUi
    Private Shared ReadOnly marshal As Control = StartUiThread()

    <DllImport("libX11.so.6")>
    Private Shared Function XOpenDisplay(name As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' The thread only touches locals: a Shared field would wait for this type's initializer. A failure to
    ''' start it fails every test with its message instead of leaving them waiting.
    ''' </summary>
    Private Shared Function StartUiThread() As Control
        HoldDisplay()
        Dim ready As New ManualResetEvent(False)
        Dim target As Control = Nothing
        Dim failure As Exception = Nothing
        Dim thread As New Thread(Sub()
                                     Try
                                         target = New Control()
                                         target.CreateControl()
                                         Dim handle As IntPtr = target.Handle
                                     Catch ex As Exception
                                         failure = ex
                                     End Try
                                     ready.Set()
                                     If failure Is Nothing Then Application.Run()
                                 End Sub)
        thread.IsBackground = True
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        If Not ready.WaitOne(TimeSpan.FromMinutes(2)) Then Throw New TimeoutException("The UI thread did not create its first control within 2 minutes.")
        If failure IsNot Nothing Then Throw New InvalidOperationException("The UI thread could not start: " & failure.Message, failure)
        Return target
    End Function

    ''' <summary>
    ''' The X server (Xvfb) resets when its last client disconnects, and drops a client that connects during the
    ''' reset. GDI+ opens and closes a connection of its own just before Windows Forms opens the UI thread's, so
    ''' with no other client the second one can be dropped, and Windows Forms cannot start in this process. A
    ''' connection held open until the process ends keeps the server from resetting; it is retried a few times in
    ''' case another process's disconnect has just reset the server.
    ''' </summary>
    Private Shared Sub HoldDisplay()
        If Environment.OSVersion.Platform <> PlatformID.Unix Then Return
        For attempt As Integer = 1 To 20
            If XOpenDisplay(IntPtr.Zero) <> IntPtr.Zero Then Return
            Thread.Sleep(250)
        Next
    End Sub

    ''' <summary>
    ''' Runs the step, then lets queued events (such as Shown) run; returns the texts of the message
    ''' boxes it opened, each answered with answer.
    ''' </summary>
    Public Shared Function Run(stepAction As Action, Optional answer As DialogResult = DialogResult.OK) As List(Of String)
        Dim messages As New List(Of String)
        Dim failure As Exception = Nothing
        marshal.Invoke(Sub()
                           Using timer As New System.Windows.Forms.Timer With {.Interval = 50}
                               AddHandler timer.Tick, Sub() AnswerMessageBoxes(messages, answer)
                               timer.Start()
                               Try
                                   stepAction()
                                   Application.DoEvents()
                               Catch ex As Exception
                                   failure = ex
                               End Try
                           End Using
                       End Sub)
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
        Return messages
    End Function

    Private Shared Sub AnswerMessageBoxes(messages As List(Of String), answer As DialogResult)
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If form.GetType().Name = "MessageBoxForm" AndAlso form.Visible Then
                messages.Add(CStr(form.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form)))
                form.DialogResult = answer
            End If
        Next
    End Sub

    ''' <summary>
    ''' Hides every step, so each test starts from the Upgrade Center alone.
    ''' </summary>
    Public Shared Sub ShowOnlyUpgradeCenter()
        Run(Sub()
                For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    form.Hide()
                Next
                Setup_Wizard.code.frmupgrade.Show()
            End Sub)
    End Sub
End Class
