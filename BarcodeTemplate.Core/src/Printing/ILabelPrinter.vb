Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models

Namespace Printing
''' <summary>
''' Sends labels to a printer in one printer mode; LabelPrinterFactory makes one per mode.
''' </summary>
Public Interface ILabelPrinter
    ''' <summary>
    ''' Prints the template filled with data, copies times, as one job on the named printer.
    ''' </summary>
    Sub Print(printerName As String, template As LabelTemplate, data As LabelData, copies As Integer)
End Interface
End Namespace
