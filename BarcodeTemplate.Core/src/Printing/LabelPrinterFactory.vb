Imports BarcodeTemplate.Core.Models

Namespace Printing
''' <summary>
''' ZPL and EPL go to the printer as raw command jobs; every other mode is a Windows bitmap job.
''' </summary>
Public NotInheritable Class LabelPrinterFactory
    Private Sub New()
    End Sub

    Public Shared Function Create(mode As PrinterMode) As ILabelPrinter
        If PrinterResolutionResolver.IsCommandMode(mode) Then Return New RawCommandLabelPrinter(mode)
        Return New WindowsBitmapLabelPrinter(mode)
    End Function
End Class
End Namespace
