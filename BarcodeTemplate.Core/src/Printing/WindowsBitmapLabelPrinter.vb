Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Rendering

Namespace Printing
''' <summary>
''' Prints the calibrated label as a bitmap through the printer's Windows driver (PrintDocument),
''' one page per copy. Image mode sends the colour label; Thermal, Monochrome and Production send
''' the one-bit production raster. The page follows the profile's WindowsBitmapLayoutMode: paper
''' of the template's size, or the driver's page with the label scaled into it, as the printer
''' diagnostics dialog draws it.
''' </summary>
Friend Class WindowsBitmapLabelPrinter
    Implements ILabelPrinter

    Private ReadOnly _mode As PrinterMode

    Public Sub New(mode As PrinterMode)
        _mode = mode
    End Sub

    Public Sub Print(printerName As String, template As LabelTemplate, data As LabelData, copies As Integer) Implements ILabelPrinter.Print
        If template Is Nothing Then Throw New ArgumentNullException(NameOf(template))
        Dim page As LabelPage = If(template.Page, New LabelPage())
        Dim profile As PrinterCalibrationProfile = ProductionPrintRasterService.EffectiveProfile(printerName, _mode)
        Dim layout As WindowsBitmapLayoutMode = profile.WindowsBitmapLayoutMode
        If layout = WindowsBitmapLayoutMode.AutoVirtualCompatible Then
            layout = If(PrinterDeviceClassifier.IsVirtualFilePrinter(printerName), WindowsBitmapLayoutMode.VirtualPrinterTopLeft, WindowsBitmapLayoutMode.ExactTemplateSize)
        End If

        Dim raster As New ProductionPrintRasterService(New BitmapLabelRenderer())
        Using colour As Bitmap = raster.RenderCalibrated(template, data, profile)
            Using label As Bitmap = If(_mode = PrinterMode.Image, New Bitmap(colour), ProductionPrintRasterService.ToMonochrome(colour, profile))
                Using document As New PrintDocument()
                    document.DocumentName = If(String.IsNullOrWhiteSpace(template.TemplateCode), "Barcode label", template.TemplateCode)
                    document.PrinterSettings.PrinterName = printerName
                    document.OriginAtMargins = False
                    document.DefaultPageSettings.Margins = New Margins(0, 0, 0, 0)
                    document.DefaultPageSettings.Landscape = False
                    If layout = WindowsBitmapLayoutMode.ExactTemplateSize Then
                        document.DefaultPageSettings.PaperSize = New PaperSize("BarcodeLabel", Math.Max(1, CInt(Math.Round(Hundredths(page.WidthMm)))), Math.Max(1, CInt(Math.Round(Hundredths(page.HeightMm)))))
                    End If

                    Dim printed As Integer = 0
                    AddHandler document.PrintPage,
                        Sub(sender As Object, e As PrintPageEventArgs)
                            e.Graphics.PageUnit = GraphicsUnit.Display
                            e.Graphics.InterpolationMode = InterpolationMode.NearestNeighbor
                            e.Graphics.PixelOffsetMode = PixelOffsetMode.Half
                            e.Graphics.DrawImage(label, LabelArea(e, page, layout))
                            printed += 1
                            e.HasMorePages = printed < Math.Max(1, copies)
                        End Sub
                    document.Print()
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The label's place on the page in hundredths of an inch. Exact size sits at the template's
    ''' margins (from the printable area's corner when the template respects it); the virtual
    ''' layouts scale the label, aspect kept, into the page (or printable area) less the margins.
    ''' </summary>
    Private Shared Function LabelArea(e As PrintPageEventArgs, page As LabelPage, layout As WindowsBitmapLayoutMode) As RectangleF
        Dim width As Single = Math.Max(1.0F, Hundredths(page.WidthMm))
        Dim height As Single = Math.Max(1.0F, Hundredths(page.HeightMm))
        Dim left As Single = Hundredths(Math.Max(0D, page.PrintMarginLeftMm))
        Dim top As Single = Hundredths(Math.Max(0D, page.PrintMarginTopMm))
        Dim printable As RectangleF = e.PageSettings.PrintableArea
        Dim usePrintable As Boolean = page.RespectPrinterPrintableArea AndAlso printable.Width > 1 AndAlso printable.Height > 1

        If layout = WindowsBitmapLayoutMode.ExactTemplateSize Then
            If usePrintable Then Return New RectangleF(Math.Max(0.0F, printable.X) + left, Math.Max(0.0F, printable.Y) + top, width, height)
            Return New RectangleF(left, top, width, height)
        End If

        Dim area As RectangleF = If(usePrintable, printable, New RectangleF(0, 0, e.PageBounds.Width, e.PageBounds.Height))
        If area.Width <= 1 OrElse area.Height <= 1 Then area = New RectangleF(0, 0, 850, 1100)
        Dim availableWidth As Single = Math.Max(1.0F, area.Width - left - Hundredths(Math.Max(0D, page.PrintMarginRightMm)))
        Dim availableHeight As Single = Math.Max(1.0F, area.Height - top - Hundredths(Math.Max(0D, page.PrintMarginBottomMm)))
        Dim scale As Single = Math.Min(availableWidth / width, availableHeight / height)
        Dim x As Single = area.X + left
        Dim y As Single = area.Y + top
        If layout = WindowsBitmapLayoutMode.VirtualPrinterCentered Then
            x += (availableWidth - width * scale) / 2
            y += (availableHeight - height * scale) / 2
        End If
        Return New RectangleF(x, y, width * scale, height * scale)
    End Function

    Private Shared Function Hundredths(mm As Decimal) As Single
        Return CSng(mm / 25.4D * 100D)
    End Function
End Class
End Namespace
