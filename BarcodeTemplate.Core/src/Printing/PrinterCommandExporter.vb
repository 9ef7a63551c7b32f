Imports System.Drawing.Imaging
Imports System.IO
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Rendering

Namespace Printing
''' <summary>
''' What the export of one label gives: ZPL as text, EPL or PNG as bytes.
''' </summary>
Public Class PrinterCommandExportResult
    Public Property IsText As Boolean
    Public Property TextCommand As String
    Public Property BytesCommand As Byte()

    ''' <summary>
    ''' With the leading dot: ".zpl", ".epl" or ".png".
    ''' </summary>
    Public Property FileExtension As String
End Class

''' <summary>
''' Turns a filled template into what a label printer is sent, calibrated by the printer's profile
''' for the mode: ZPL for Zpl mode, a PNG of the production raster for Image mode, and EPL for every
''' other mode (the print dialog saves those as .epl).
''' </summary>
Public NotInheritable Class PrinterCommandExporter
    Private Sub New()
    End Sub

    Public Shared Function Export(mode As PrinterMode, template As LabelTemplate, data As LabelData, copies As Integer, printerName As String, renderer As ILabelRenderer) As PrinterCommandExportResult
        If template Is Nothing Then Throw New ArgumentNullException(NameOf(template))
        Dim raster As New ProductionPrintRasterService(renderer)
        If mode = PrinterMode.Image Then
            Using bitmap As Bitmap = raster.RenderMonochromeBitmap(template, data, printerName, mode)
                Using stream As New MemoryStream()
                    bitmap.Save(stream, ImageFormat.Png)
                    Return New PrinterCommandExportResult() With {.IsText = False, .BytesCommand = stream.ToArray(), .FileExtension = ".png"}
                End Using
            End Using
        End If

        Dim profile As PrinterCalibrationProfile = ProductionPrintRasterService.EffectiveProfile(printerName, mode)
        If mode = PrinterMode.Zpl Then
            Dim zpl As Byte() = New ZplCommandWriter(raster, profile).Write(template, data, copies)
            Return New PrinterCommandExportResult() With {.IsText = True, .TextCommand = Text.Encoding.ASCII.GetString(zpl), .FileExtension = ".zpl"}
        End If
        ' EPL graphics are binary, so EPL is always bytes.
        Return New PrinterCommandExportResult() With {.IsText = False, .BytesCommand = New EplCommandWriter(raster, profile).Write(template, data, copies), .FileExtension = ".epl"}
    End Function

    ''' <summary>
    ''' Saves the production raster (RenderMonochromeBitmap) as a PNG file.
    ''' </summary>
    Public Shared Sub RenderProductionPreviewPng(template As LabelTemplate, data As LabelData, filePath As String, printerName As String, mode As PrinterMode, renderer As ILabelRenderer)
        Using bitmap As Bitmap = New ProductionPrintRasterService(renderer).RenderMonochromeBitmap(template, data, printerName, mode)
            bitmap.Save(filePath, ImageFormat.Png)
        End Using
    End Sub
End Class
End Namespace
