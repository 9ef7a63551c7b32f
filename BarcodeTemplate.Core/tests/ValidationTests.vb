Imports BarcodeGenerator
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Samples
Imports BarcodeTemplate.Core.Validation
Imports Xunit

''' <summary>
''' Each test starts from the retail 50x30 sample of SampleTemplateFactory or a template built by
''' hand, breaks it on purpose, and checks the exact messages that TemplateValidator,
''' BarcodeValidator, PreflightValidator and TemplateAutoFixer return.
''' </summary>
Public Class ValidationTests

    ''' <summary>
    ''' Casts element 0 to TextElement, so the sample's first element must stay a text element.
    ''' Tests pass None so that an overlong product name is reported instead of shrunk.
    ''' </summary>
    Private Shared Function Retail(Optional productFit As TextAutoFitMode = TextAutoFitMode.ShrinkToFit) As LabelTemplate
        Dim template = SampleTemplateFactory.CreateRetail50x30()
        DirectCast(template.Elements(0), TextElement).AutoFitMode = productFit
        Return template
    End Function

    ''' <summary>
    ''' True when any message contains the part, so a check can pin just the start or middle of a
    ''' longer message.
    ''' </summary>
    Private Shared Function Has(messages As IEnumerable(Of String), part As String) As Boolean
        Return messages.Any(Function(m) m.Contains(part))
    End Function

    <Fact>
    Public Sub TemplateValidator_SampleIsCleanAndEachRuleReports()
        ' The unchanged sample is the baseline: it must give no errors and no warnings, so each
        ' message below comes from one change.
        Dim clean = New TemplateValidator().Validate(SampleTemplateFactory.CreateRetail50x30())
        Assert.Empty(clean.Errors)
        Assert.Empty(clean.Warnings)

        ' A blank-looking code of one space still counts as missing. DPI 200 and a 2 mm left
        ' margin each set up a warning below.
        Dim template As New LabelTemplate() With {.TemplateCode = " ", .Page = New LabelPage() With {.Dpi = 200, .PrintMarginLeftMm = 2D}}
        Dim caption As New TextElement() With {.Name = "Caption", .TextExpression = "A fixed caption far too long for this box", .Xmm = 5D, .Ymm = 1D, .WidthMm = 10D, .HeightMm = 3D}
        template.Elements.Add(caption)
        ' "caption" differs from "Caption" only in case and still draws the duplicate-name
        ' warning. Its right edge at 45 + 10 = 55 mm is the one reported as beyond the page.
        template.Elements.Add(New RectangleElement() With {.Name = "caption", .Xmm = 45D, .Ymm = 2D, .WidthMm = 10D, .HeightMm = 5D})
        ' The line has no name, so its warnings use the type name. It reuses the caption's Id and
        ' starts at 1 mm, inside the 2 mm left margin. Its zero height raises no error.
        template.Elements.Add(New LineElement() With {.Id = caption.Id, .Xmm = 1D, .Ymm = 20D, .WidthMm = 20D, .HeightMm = 0D})
        ' No TextExpression is set, which gives the "no text" warning.
        template.Elements.Add(New TextElement() With {.Name = "Empty", .Xmm = 5D, .Ymm = 10D})
        Dim result = New TemplateValidator().Validate(template)
        ' Errors are compared in order: the template code comes before element bounds.
        Assert.Equal({"Template code is required.", "caption: The element extends beyond the page."}, result.Errors)
        Assert.True(Has(result.Warnings, "Page DPI 200"))
        Assert.True(Has(result.Warnings, "Caption: The text ""A fixed caption far too long for this box"" does not fit its box at 8 pt"))
        Assert.True(Has(result.Warnings, "caption: Another element has the same name."))
        Assert.True(Has(result.Warnings, "LineElement: The element has no name."))
        Assert.True(Has(result.Warnings, "LineElement: Shares its Id with Caption."))
        Assert.True(Has(result.Warnings, "LineElement: The element reaches into the print margins."))
        Assert.True(Has(result.Warnings, "Empty: The text element has no text."))
        ' Seven warnings in all: DPI, fit, duplicate name, no name, shared Id, margins and empty
        ' text.
        Assert.Equal(7, result.Warnings.Count)

        ' With an invalid page, the exact list holds only the two page errors, so the off-page
        ' rectangle adds no bounds error.
        template.Page = New LabelPage() With {.WidthMm = 0D, .Dpi = 0}
        template.TemplateCode = "X"
        Assert.Equal({"Page width and height must be greater than zero.", "Page DPI must be greater than zero."}, New TemplateValidator().Validate(template).Errors)
        ' Left and right margins of 30 + 20 = 50 mm are expected to use up the whole width of a
        ' default page.
        template.Page = New LabelPage() With {.PrintMarginLeftMm = 30D, .PrintMarginRightMm = 20D}
        Assert.Contains("The print margins leave no room on the page.", New TemplateValidator().Validate(template).Errors)
    End Sub

    <Fact>
    Public Sub BarcodeValidator_ChecksValueFitBarWidthAndQuietZone()
        Dim validator As New BarcodeValidator()
        ' Element 1 of the sample is its barcode. With a 12-digit value it gives no errors and no
        ' warnings.
        Dim barcode = DirectCast(SampleTemplateFactory.CreateRetail50x30().Elements(1), BarcodeElement)
        Dim data As New LabelData() With {.Barcode = "123456789012"}
        Dim ok = validator.Validate(barcode, data)
        Assert.Empty(ok.Errors)
        Assert.Empty(ok.Warnings)

        ' A LabelData with no barcode gives exactly one error.
        Assert.Equal({"The barcode value is empty."}, validator.Validate(barcode, New LabelData()).Errors)
        ' A long value has too many modules for the sample's box, which gives a single fit error.
        Assert.StartsWith("The barcode does not fit its box:", validator.Validate(barcode, New LabelData() With {.Barcode = "https://example.com/item/123456789012"}).Errors.Single())

        ' The symbology is changed on the same element, and the error names both the symbology and
        ' the refused value.
        barcode.Symbology = BarcodeType.Ean13
        Assert.StartsWith("Ean13 refuses the value ""ABC"":", validator.Validate(barcode, New LabelData() With {.Barcode = "ABC"}).Errors.Single())

        ' At 203 dpi one dot is 25.4 / 203 ≈ 0.125 mm, so 1-dot bars show as 0.13 mm and a 2-pixel
        ' quiet zone as 0.25 mm. The value still encodes, so there are only these two warnings,
        ' with bar width first.
        barcode.Symbology = BarcodeType.Code128
        barcode.WidthMm = 16D
        barcode.QuietZonePixels = 2
        Dim small = validator.Validate(barcode, data)
        Assert.Empty(small.Errors)
        Assert.Equal(2, small.Warnings.Count)
        Assert.StartsWith("Bars are 0.13 mm wide (1 dot(s) at 203 dpi)", small.Warnings(0))
        Assert.StartsWith("The quiet zone is 0.25 mm", small.Warnings(1))
    End Sub

    <Fact>
    Public Sub Preflight_DefaultSamplesFindLongNameAndUrlBarcode_AndExportCsv()
        Dim samples = PreflightSample.CreateDefaultSamples()
        ' ShrinkToFit is turned off, so the long product name becomes a warning.
        Dim report = New PreflightValidator().Run(Retail(TextAutoFitMode.None), samples)

        ' Only warnings and errors are kept. Their order is the text warning first, then the
        ' barcode error.
        Dim problems = report.Issues.Where(Function(i) i.Severity <> PreflightIssueSeverity.Info).ToList()
        Assert.Equal(2, problems.Count)
        Assert.Equal({"Warning", "Text", "Long product name", "Product Name"}, {problems(0).Severity.ToString(), problems(0).Category, problems(0).SampleName, problems(0).ElementName})
        Assert.Equal({"Error", "Barcode", "QR URL test", "Barcode"}, {problems(1).Severity.ToString(), problems(1).Category, problems(1).SampleName, problems(1).ElementName})
        ' The Arabic sample's name and currency are noted, not flagged.
        Assert.Equal({"Product Name", "Price"}, report.Issues.Where(Function(i) i.Severity = PreflightIssueSeverity.Info).Select(Function(i) i.ElementName))
        ' The summary counts issues by severity and gives the number of samples run.
        Assert.Equal("1 error(s), 1 warning(s) and 2 note(s) in 6 sample(s).", report.SummaryText())

        ' The Nothing issue is skipped by ToCsv. The 6 parts are the header, four issue rows, and
        ' an empty part after the last CRLF.
        report.Issues.Add(Nothing)
        Dim lines = report.ToCsv().Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal(6, lines.Length)
        Assert.Equal("Severity,Category,Sample,Element,Message", lines(0))
        ' Every field is quoted, and quotes inside a message are doubled.
        Assert.StartsWith("""Warning"",""Text"",""Long product name"",""Product Name"",""Product Name: The text """"Premium Imported", lines(1))
        Assert.Equal("", lines(5))

        ' A batch row is one sample made from its LabelData; only errors stop it printing.
        Assert.Null(PreflightSample.FromLabelData("none", Nothing))
        ' The ExpDate must survive the round trip from LabelData to sample and back.
        Dim row = PreflightSample.FromLabelData("Batch row 1", New LabelData() With {.Barcode = "https://example.com/x/1234567890123456789", .ExpDate = #12/31/2025#})
        Assert.Equal(#12/31/2025#, row.ToLabelData().ExpDate.Value)
        ' Even with ShrinkToFit on, the too-long barcode value stays an error, and it names the
        ' batch row as its sample.
        Dim rowReport = New PreflightValidator().Run(Retail(), {row})
        Assert.Equal("Batch row 1", rowReport.Issues.Single(Function(i) i.Severity = PreflightIssueSeverity.Error).SampleName)
    End Sub

    <Fact>
    Public Sub AutoFix_MendsWhatTheDialogOffersAndListsWhatItCannot()
        ' Sets up defects the fixer handles: DPI 200 and a 2-pixel quiet zone on the sample
        ' barcode.
        Dim template = Retail(TextAutoFitMode.None)
        template.Page.Dpi = 200
        Dim barcode = DirectCast(template.Elements(1), BarcodeElement)
        barcode.QuietZonePixels = 2
        ' 210 dots across: 2 dots per bar with a 2-dot quiet zone, 1 dot with the minimum 8.
        Dim narrow As New BarcodeElement() With {.Name = "Narrow", .Xmm = 2D, .Ymm = 22D, .WidthMm = 26.3D, .HeightMm = 6D, .ShowText = False, .QuietZonePixels = 2}
        template.Elements.Add(narrow)
        ' It duplicates the name "Price" and the barcode's Id, and binds the Arabic name field.
        ' The fixer renames it, gives it a new Id and sets RightToLeft.
        template.Elements.Add(New TextElement() With {.Name = "Price", .Id = barcode.Id, .TextExpression = "{ProductNameAr}", .Xmm = 2D, .Ymm = 15D, .WidthMm = 20D, .HeightMm = 5D})
        ' At X = -1 mm the frame extends off the page. The fixer only locks it, so the bounds
        ' warning remains afterwards.
        template.Elements.Add(New RectangleElement() With {.Name = "Frame", .Xmm = -1D, .WidthMm = 50D, .HeightMm = 30D})
        Dim samples = PreflightSample.CreateDefaultSamples()
        ' Before fixing, preflight must see the sample barcode's quiet zone problem.
        Assert.Contains(New PreflightValidator().Run(template, samples).Issues, Function(i) i.Message.StartsWith("Barcode: The quiet zone"))

        Dim result = New TemplateAutoFixer().ApplyCommonFixes(template, samples)

        Assert.True(result.HasChanges)
        ' DPI 200 is moved to 203.
        Assert.Equal(203, template.Page.Dpi)
        ' The sample barcode's quiet zone is raised to 8. Narrow keeps 2, since 8 would leave it
        ' 1-dot bars.
        Assert.Equal({8, 2}, {barcode.QuietZonePixels, narrow.QuietZonePixels})
        ' The duplicate name gets " 2" and element order is unchanged.
        Assert.Equal({"Product Name", "Barcode", "Price", "Narrow", "Price 2", "Frame"}, template.Elements.Select(Function(e) e.Name))
        Assert.Equal(6, template.Elements.Select(Function(e) e.Id).Distinct().Count())
        Assert.True(DirectCast(template.Elements(4), TextElement).RightToLeft)
        Assert.True(template.Elements(5).Locked)
        ' Auto-fit is not switched on, so the long name is listed rather than mended.
        Assert.Equal(TextAutoFitMode.None, DirectCast(template.Elements(0), TextElement).AutoFitMode)

        ' What no offered fix mends is left and listed: the long name, the narrow bars, the frame
        ' off the page and the URL too long for Code 128.
        Dim left = New PreflightValidator().Run(template, samples).Issues.Where(Function(i) i.Severity <> PreflightIssueSeverity.Info).ToList()
        Assert.DoesNotContain(left, Function(i) i.Message.Contains("quiet zone") AndAlso i.ElementName = "Barcode")
        ' Each remaining warning or error appears once, as "sample - message", or as the plain
        ' message when there is no sample, in preflight order.
        Assert.Equal(left.Select(Function(i) If(i.SampleName = "", "", i.SampleName & " - ") & i.Message).Distinct(), result.Warnings)
        Assert.Contains("Frame: The element extends beyond the page.", result.Warnings)
        ' The summary uses the counts of applied changes and listed warnings.
        Assert.Equal(String.Format("Applied {0} automatic fix(es). {1} issue(s) need a manual change.", result.Changes.Count, result.Warnings.Count), result.SummaryText())
    End Sub
End Class
