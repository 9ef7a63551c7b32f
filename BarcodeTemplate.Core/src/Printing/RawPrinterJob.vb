Imports System.ComponentModel
Imports System.Runtime.InteropServices

Namespace Printing
''' <summary>
''' One raw ("RAW" data type) job through the Windows spooler API in winspool.drv. Under Mono the
''' stand-in in stubs/WinSpool takes its place (BarcodeTemplate.Core.dll.config maps it in).
''' </summary>
Friend NotInheritable Class RawPrinterJob
    ''' <summary>
    ''' Sequential layout with ANSI strings matches the DOC_INFO_1 record that StartDocPrinterA
    ''' reads at level 1, so the three fields must stay in this order.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Private Class DocInfo1
        <MarshalAs(UnmanagedType.LPStr)> Public DocName As String
        ''' <summary>
        ''' Send leaves this as Nothing, so the spooler sends the job to the printer's own port
        ''' rather than to a file.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPStr)> Public OutputFile As String
        ''' <summary>
        ''' Send sets "RAW", which tells the spooler to hand the bytes to the printer unchanged,
        ''' with no driver rendering.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPStr)> Public DataType As String
    End Class

    ''' <summary>
    ''' SetLastError on every import lets SpoolerError read the Win32 error code of the call that
    ''' just failed.
    ''' </summary>
    <DllImport("winspool.drv", EntryPoint:="OpenPrinterA", SetLastError:=True, CharSet:=CharSet.Ansi)>
    Private Shared Function OpenPrinter(printerName As String, ByRef printer As IntPtr, defaults As IntPtr) As Boolean
    End Function

    <DllImport("winspool.drv", EntryPoint:="ClosePrinter", SetLastError:=True)>
    Private Shared Function ClosePrinter(printer As IntPtr) As Boolean
    End Function

    <DllImport("winspool.drv", EntryPoint:="StartDocPrinterA", SetLastError:=True, CharSet:=CharSet.Ansi)>
    Private Shared Function StartDocPrinter(printer As IntPtr, level As Integer, <[In]> docInfo As DocInfo1) As Integer
    End Function

    <DllImport("winspool.drv", EntryPoint:="EndDocPrinter", SetLastError:=True)>
    Private Shared Function EndDocPrinter(printer As IntPtr) As Boolean
    End Function

    <DllImport("winspool.drv", EntryPoint:="StartPagePrinter", SetLastError:=True)>
    Private Shared Function StartPagePrinter(printer As IntPtr) As Boolean
    End Function

    <DllImport("winspool.drv", EntryPoint:="EndPagePrinter", SetLastError:=True)>
    Private Shared Function EndPagePrinter(printer As IntPtr) As Boolean
    End Function

    <DllImport("winspool.drv", EntryPoint:="WritePrinter", SetLastError:=True)>
    Private Shared Function WritePrinter(printer As IntPtr, bytes As Byte(), count As Integer, ByRef written As Integer) As Boolean
    End Function

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The spooler calls run in a fixed order: open the printer, start the document, start the
    ''' page, write, end the page, end the document, close. Each failure becomes an
    ''' InvalidOperationException that wraps the Win32 error.
    ''' </summary>
    Public Shared Sub Send(printerName As String, documentName As String, bytes As Byte())
        Dim printer As IntPtr = IntPtr.Zero
        If Not OpenPrinter(printerName, printer, IntPtr.Zero) Then Throw SpoolerError("Cannot open printer " & printerName)
        Try
            ' StartDocPrinter returns the job id, or zero when it fails.
            If StartDocPrinter(printer, 1, New DocInfo1() With {.DocName = documentName, .DataType = "RAW"}) = 0 Then Throw SpoolerError("Cannot start a print job on " & printerName)
            Dim failure As Exception = Nothing
            Dim written As Integer
            ' OrElse stops at the first failure, so the write is skipped when the page cannot
            ' start. A write that reports fewer bytes than were sent also counts as a failure.
            If Not StartPagePrinter(printer) OrElse Not WritePrinter(printer, bytes, bytes.Length, written) OrElse written <> bytes.Length Then
                failure = SpoolerError("Cannot write the label to " & printerName)
            Else
                ' The result of EndPagePrinter is not checked; only EndDocPrinter can turn a good
                ' write into a failure.
                EndPagePrinter(printer)
            End If
            ' The document is ended even after a failed write, so no open job is left behind.
            If Not EndDocPrinter(printer) AndAlso failure Is Nothing Then failure = SpoolerError("The print job on " & printerName & " failed")
            ' The exception is held back until the document has been ended, and the first failure
            ' recorded is the one thrown.
            If failure IsNot Nothing Then Throw failure
        Finally
            ' Runs whenever OpenPrinter succeeded, including when an exception is thrown, so the
            ' printer handle is always released.
            ClosePrinter(printer)
        End Try
    End Sub

    Private Shared Function SpoolerError(message As String) As Exception
        Dim inner As New Win32Exception(Marshal.GetLastWin32Error())
        Return New InvalidOperationException(message & ": " & inner.Message, inner)
    End Function
End Class
End Namespace
