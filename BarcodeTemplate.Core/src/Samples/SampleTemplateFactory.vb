Imports BarcodeGenerator
Imports BarcodeTemplate.Core.Models

Namespace Samples
''' <summary>
''' Ready-made templates. The designer opens with the retail label and "New" starts from it.
''' </summary>
Public NotInheritable Class SampleTemplateFactory
    Private Sub New()
    End Sub

    ''' <summary>
    ''' A 50 x 30 mm shelf/product label at 203 dpi: product name on top, the Code 128 barcode of
    ''' {Barcode} with its digits, and the price with its currency at the bottom.
    ''' </summary>
    Public Shared Function CreateRetail50x30() As LabelTemplate
        Dim template As New LabelTemplate() With {
            .TemplateCode = "RETAIL_50X30",
            .TemplateNameEn = "Retail label 50 x 30 mm",
            .TemplateNameAr = "ملصق بيع بالتجزئة 50 × 30 مم",
            .Page = New LabelPage() With {.WidthMm = 50D, .HeightMm = 30D, .Dpi = 203}
        }

        template.Elements.Add(New TextElement() With {
            .Name = "Product Name",
            .TextExpression = "{ProductName}",
            .Xmm = 2D, .Ymm = 1D, .WidthMm = 46D, .HeightMm = 6D,
            .FontName = "Tahoma",
            .FontSizePt = 10.0F,
            .Bold = True,
            .AutoFitMode = TextAutoFitMode.ShrinkToFit,
            .MinFontSizePt = 5.0F,
            .MaxFontSizePt = 16.0F,
            .TextAlign = ContentAlignment.MiddleCenter
        })
        template.Elements.Add(New BarcodeElement() With {
            .Name = "Barcode",
            .ValueExpression = "{Barcode}",
            .Symbology = BarcodeType.Code128,
            .Xmm = 3D, .Ymm = 7.5D, .WidthMm = 44D, .HeightMm = 14D,
            .ShowText = True,
            .QuietZonePixels = 10,
            .FontName = "Arial",
            .FontSize = 8.0F
        })
        template.Elements.Add(New TextElement() With {
            .Name = "Price",
            .TextExpression = "{Currency} {Price:0.000}",
            .Xmm = 2D, .Ymm = 22D, .WidthMm = 46D, .HeightMm = 7D,
            .FontName = "Arial",
            .FontSizePt = 14.0F,
            .Bold = True,
            .AutoFitMode = TextAutoFitMode.ReduceFontToFit,
            .MinFontSizePt = 8.0F,
            .MaxFontSizePt = 14.0F,
            .TextAlign = ContentAlignment.MiddleCenter
        })
        Return template
    End Function
End Class
End Namespace
