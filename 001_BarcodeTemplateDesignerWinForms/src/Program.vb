' Starts the template designer form on an STA thread and sends exceptions to the designer log,
' both from the UI thread and from any other thread, but shows a message only for UI-thread ones.
Imports System.Threading

Public Module Program
    <STAThread>
    Public Sub Main()
        ' Both handlers are attached before Application.Run, so errors raised while the designer
        ' form is built or running reach them.
        AddHandler Application.ThreadException, AddressOf HandleThreadException
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf HandleUnhandledException

        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Application.Run(New Forms.FrmTemplateDesigner())
    End Sub

    Private Sub HandleThreadException(sender As Object, e As ThreadExceptionEventArgs)
        If e IsNot Nothing Then
            Diagnostics.DesignerLogger.LogException(e.Exception, "UI thread exception")
        End If
        MessageBox.Show("The designer hit an unexpected error. Details were written to the local designer log.", "Barcode Template Designer", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Private Sub HandleUnhandledException(sender As Object, e As UnhandledExceptionEventArgs)
        Dim ex As Exception = Nothing
        If e IsNot Nothing Then
            ' ExceptionObject need not be an Exception, and in that case TryCast gives Nothing and
            ' nothing is logged.
            ex = TryCast(e.ExceptionObject, Exception)
        End If
        If ex IsNot Nothing Then
            Diagnostics.DesignerLogger.LogException(ex, "Unhandled exception")
        End If
    End Sub
End Module
