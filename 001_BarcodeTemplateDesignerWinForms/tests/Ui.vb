Imports System.Reflection
Imports System.Threading
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Designer.WinForms.Forms

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the forms as the program does, on one STA thread, and answers their modal windows
''' (message boxes, input boxes, file dialogs, the designer's own dialogs) with queued handlers.
''' Per-user folders point at a fresh temporary home for each test.
''' </summary>
Public Module Ui
    ''' <summary>
    ''' Handlers is filled and cleared on the test thread, but dequeued on the STA thread. The Join
    ''' in Sta orders these accesses. This module-wide state is also why test parallelization is
    ''' turned off for the assembly.
    ''' </summary>
    Private ReadOnly Handlers As New Queue(Of Action(Of Form))()
    ''' <summary>
    ''' Only the first failure is kept, so a later error caused by cleanup does not hide the
    ''' original cause.
    ''' </summary>
    Private _failure As Exception
    Public Home As String

    ''' <summary>
    ''' Each run gets a fresh Home and an empty handler queue. The body runs on a new STA thread
    ''' with a WinForms timer that answers modal windows. That timer only ticks while the thread is
    ''' pumping messages, such as inside a modal loop or DoEvents.
    ''' </summary>
    Public Sub Sta(body As Action)
        _failure = Nothing
        Handlers.Clear()
        Home = Path.Combine(Path.GetTempPath(), "designer-tests", Guid.NewGuid().ToString("N"))
        ' These two variables put the per-user roaming and local files under Home, which is where
        ' the tests look for history, calibration and backup files.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Home, "roaming"))
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Home, "local"))
        Dim thread As New Thread(Sub()
                                     Dim seen As New HashSet(Of Form)()
                                     Dim timer As New System.Windows.Forms.Timer() With {.Interval = 30}
                                     AddHandler timer.Tick, Sub() AnswerModal(seen)
                                     timer.Start()
                                     Try
                                         body()
                                     Catch ex As Exception
                                         If _failure Is Nothing Then _failure = ex
                                     Finally
                                         timer.Dispose()
                                         ' OpenForms is copied into a list first, because
                                         ' disposing a form removes it from the live collection
                                         ' during the loop.
                                         For Each form In Application.OpenForms.Cast(Of Form)().ToList()
                                             form.Dispose()
                                         Next
                                     End Try
                                 End Sub)
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        thread.Join()
        Try
            ' Deleting the folder is best-effort: an IOException, for example from a file still
            ' held open, is ignored.
            Directory.Delete(Home, True)
        Catch ex As IOException
        End Try
        ' The STA thread's exception is rethrown with its full ToString, so its original stack
        ' trace shows in the test failure.
        If _failure IsNot Nothing Then Throw New Exception(_failure.ToString())
        ' Handlers left in the queue mean an expected window never appeared, which also fails the
        ' test.
        If Handlers.Count > 0 Then Throw New Exception(Handlers.Count & " expected window(s) never opened.")
    End Sub

    ''' <summary>
    ''' The last visible modal form in OpenForms is treated as the topmost one. The seen set keeps
    ''' repeated timer ticks from answering the same window twice. A window with no queued handler
    ''' gets one that throws "Unexpected window".
    ''' </summary>
    Private Sub AnswerModal(seen As HashSet(Of Form))
        Dim top = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
        If top Is Nothing OrElse seen.Contains(top) Then Return
        seen.Add(top)
        Dim answer As Action(Of Form) = Sub(f) Throw New InvalidOperationException("Unexpected window: " & BoxText(f))
        If Handlers.Count > 0 Then answer = Handlers.Dequeue()
        ' Run outside the timer tick, so that windows the answer opens in turn are answered too.
        top.BeginInvoke(New MethodInvoker(Sub()
                                              Try
                                                  answer(top)
                                              Catch ex As Exception
                                                  If _failure Is Nothing Then _failure = ex
                                                  ' Cancel closes a window whose handler failed, so
                                                  ' the modal call returns and the test does not hang.
                                                  top.DialogResult = DialogResult.Cancel
                                              End Try
                                          End Sub))
    End Sub

    ''' <summary>Queues the handlers for the next modal windows, in order.</summary>
    Public Sub OnModal(ParamArray answers As Action(Of Form)())
        For Each answer In answers
            Handlers.Enqueue(answer)
        Next
    End Sub

    ''' <summary>A message box handler: checks its text and presses the button.</summary>
    Public Function Box(expected As String, answer As DialogResult) As Action(Of Form)
        Return Sub(f)
                   Assert.Contains(expected, BoxText(f))
                   f.DialogResult = answer
               End Sub
    End Function

    Public Function BoxText(f As Form) As String
        ' When the form type has a private msgbox_text field, its value is used. Otherwise the
        ' window title stands in for the text.
        Dim field = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(field Is Nothing, f.Text, CStr(field.GetValue(f)))
    End Function

    ''' <summary>A file dialog handler: types the path and presses Open or Save.</summary>
    Public Function PickFile(fileName As String) As Action(Of Form)
        Return Sub(f)
                   ' The editable combo box is taken as the file-name field, and the first Open or
                   ' Save button confirms it.
                   f.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                   f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
               End Sub
    End Function

    Public Function PickFolder(folder As String) As Action(Of Form)
        Return Sub(f)
                   ' The form's private fields are searched for the FolderBrowserDialog it
                   ' displays. That dialog's SelectedPath is set before the form is closed with
                   ' OK.
                   Dim dialog = f.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).Select(Function(x) x.GetValue(f)).OfType(Of FolderBrowserDialog)().First()
                   dialog.SelectedPath = folder
                   f.DialogResult = DialogResult.OK
               End Sub
    End Function

    ''' <summary>An input box handler: types the text and presses OK.</summary>
    Public Function Input(text As String) As Action(Of Form)
        Return Sub(f)
                   f.Controls.OfType(Of TextBox)().First().Text = text
                   ' The "&" is removed, so a mnemonic caption such as "&OK" still matches.
                   f.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "OK").PerformClick()
               End Sub
    End Function

    ''' <summary>A handler for one of the designer's dialogs: acts on it as the given type.</summary>
    Public Function Dialog(Of T As Form)(act As Action(Of T)) As Action(Of Form)
        ' If a different form type appears, the cast throws, and AnswerModal records that as the
        ' failure.
        Return Sub(f) act(DirectCast(f, T))
    End Function

    Public Function Designer() As FrmTemplateDesigner
        Dim form As New FrmTemplateDesigner()
        form.Show()
        ' Pending messages are pumped so the form's load-time work has run before the test uses
        ' the form.
        Application.DoEvents()
        Return form
    End Function

    Public Function Tpl(form As FrmTemplateDesigner) As LabelTemplate
        ' This reads the designer's private _template field, which is the live template the
        ' designer edits.
        Return DirectCast(Field(form, "_template"), LabelTemplate)
    End Function

    Public Function Named(form As FrmTemplateDesigner, name As String) As LabelElement
        Return Tpl(form).Elements.First(Function(e) e.Name = name)
    End Function

    Public Sub SelectOnly(form As FrmTemplateDesigner, ParamArray names As String())
        ' Pending messages are pumped so the canvas's selection change has been handled before the
        ' caller continues.
        form._canvas.SelectElements(names.Select(Function(n) Named(form, n)))
        Application.DoEvents()
    End Sub

    Public Sub Click(item As Object)
        ' A late-bound call works for any item with a PerformClick method, buttons and tool strip
        ' items alike. DoEvents then lets the click's follow-up messages run.
        CallByName(item, "PerformClick", CallType.Method)
        Application.DoEvents()
    End Sub

    ''' <summary>A control or other Friend member of a form, by name.</summary>
    Public Function Member(target As Object, name As String) As Object
        ' Only non-public instance properties are searched, so public members are not found this
        ' way.
        Return target.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    Public Function Field(target As Object, name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    Public Function Invoke(target As Object, name As String, ParamArray args As Object()) As Object
        ' The first method with a matching name and parameter count wins, so overloads that share
        ' a parameter count cannot be told apart. Public methods are included as well as
        ' non-public ones.
        Dim result = target.GetType().GetMethods(BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public).
            First(Function(m) m.Name = name AndAlso m.GetParameters().Length = args.Length).Invoke(target, args)
        Application.DoEvents()
        Return result
    End Function

    Public Function Files(folder As String, pattern As String) As String()
        ' Files are looked up under Home/local/BarcodeTemplateSuite. A folder that does not exist
        ' yields an empty array instead of an exception.
        Dim full = Path.Combine(Home, "local", "BarcodeTemplateSuite", folder)
        Return If(Directory.Exists(full), Directory.GetFiles(full, pattern), New String() {})
    End Function
End Module
