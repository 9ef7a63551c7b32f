Namespace Printing
''' <summary>
''' Tells virtual printers that write a file (PDF, XPS, OneNote, fax, print-to-file queues) from
''' label printers, by the markers in their names.
''' </summary>
Public NotInheritable Class PrinterDeviceClassifier
    Private Shared ReadOnly VirtualMarkers As String() = {"PDF", "XPS", "OneNote", "Fax", "Document Writer", "Print to File", "FILE:"}

    Private Sub New()
    End Sub

    Public Shared Function IsVirtualFilePrinter(printerName As String) As Boolean
        If String.IsNullOrWhiteSpace(printerName) Then Return False
        Return VirtualMarkers.Any(Function(marker) printerName.IndexOf(marker, StringComparison.OrdinalIgnoreCase) >= 0)
    End Function
End Class
End Namespace
