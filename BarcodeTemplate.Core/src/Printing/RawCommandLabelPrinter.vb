Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Rendering

Namespace Printing
''' <summary>
''' Sends the ZPL or EPL that PrinterCommandExporter makes to the printer as one raw spooler job,
''' so the printer's driver passes it on untouched.
''' </summary>
Friend Class RawCommandLabelPrinter
    Implements ILabelPrinter

    Private ReadOnly _mode As PrinterMode

    Public Sub New(mode As PrinterMode)
        _mode = mode
    End Sub

    Public Sub Print(printerName As String, template As LabelTemplate, data As LabelData, copies As Integer) Implements ILabelPrinter.Print
        Dim result As PrinterCommandExportResult = PrinterCommandExporter.Export(_mode, template, data, copies, printerName, New BitmapLabelRenderer())
        Dim bytes As Byte() = If(result.IsText, Text.Encoding.ASCII.GetBytes(result.TextCommand), result.BytesCommand)
        RawPrinterJob.Send(printerName, If(String.IsNullOrWhiteSpace(template.TemplateCode), "Barcode label", template.TemplateCode), bytes)
    End Sub
End Class
End Namespace
