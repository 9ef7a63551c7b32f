Imports BarcodeGenerator
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Rendering

Namespace Validation
''' <summary>
''' Mends in place what the preflight finds and can be mended without changing what the label
''' says: page defaults, repeated Ids and names, text auto fit and Arabic layout, barcode quiet
''' zones and widths, decorative borders, and elements off the print area. Whatever the preflight
''' still finds afterwards is listed in Warnings.
''' </summary>
Public Class TemplateAutoFixer
    Private ReadOnly _resolver As New TemplateVariableResolver()

    Public Function ApplyCommonFixes(template As LabelTemplate, samples As IEnumerable(Of PreflightSample)) As TemplateAutoFixResult
        If template Is Nothing Then Throw New ArgumentNullException(NameOf(template))
        Dim result As New TemplateAutoFixResult()
        Dim sampleList As List(Of PreflightSample) = If(samples, Enumerable.Empty(Of PreflightSample)()).Where(Function(s) s IsNot Nothing).ToList()
        Dim data As List(Of LabelData) = sampleList.Select(Function(s) s.ToLabelData()).ToList()

        FixPage(template, result)
        If template.Elements Is Nothing Then template.Elements = New List(Of LabelElement)()
        FixIdsAndNames(template, result)
        Dim page As LabelPage = template.Page
        For Each element As LabelElement In template.Elements
            If element Is Nothing OrElse Not element.Visible Then Continue For
            If TypeOf element Is TextElement Then
                FixText(DirectCast(element, TextElement), data, page.Dpi, result)
            ElseIf TypeOf element Is BarcodeElement Then
                FixBarcode(DirectCast(element, BarcodeElement), page, data, result)
            ElseIf TypeOf element Is RectangleElement AndAlso Not element.Locked AndAlso String.IsNullOrWhiteSpace(DirectCast(element, RectangleElement).FillColor) Then
                element.Locked = True
                result.Changes.Add(PreflightIssue.Caption(element) & ": border locked so it cannot be moved by accident.")
            End If
            MoveInside(page, element, result)
        Next

        For Each issue As PreflightIssue In New PreflightValidator().Run(template, sampleList).Issues
            If issue Is Nothing OrElse issue.Severity = PreflightIssueSeverity.Info Then Continue For
            Dim note As String = If(String.IsNullOrEmpty(issue.SampleName), issue.Message, issue.SampleName & " - " & issue.Message)
            If Not result.Warnings.Contains(note) Then result.Warnings.Add(note)
        Next
        Return result
    End Function

    ''' <summary>
    ''' A missing or empty page takes the default 50 x 30 mm, a missing DPI 203 and an odd one the
    ''' nearest the settings offer; negative margins become 0.
    ''' </summary>
    Private Shared Sub FixPage(template As LabelTemplate, result As TemplateAutoFixResult)
        Dim defaults As New LabelPage()
        If template.Page Is Nothing Then
            template.Page = New LabelPage()
            result.Changes.Add("Page settings were missing; the default " & defaults.ToString() & " page was set.")
            Return
        End If
        Dim page As LabelPage = template.Page
        If page.WidthMm <= 0D OrElse page.HeightMm <= 0D Then
            page.WidthMm = defaults.WidthMm
            page.HeightMm = defaults.HeightMm
            result.Changes.Add(String.Format(CultureInfo.InvariantCulture, "Page size set to the default {0:0.##} x {1:0.##} mm.", page.WidthMm, page.HeightMm))
        End If
        If page.Dpi <= 0 OrElse Not TemplateValidator.StandardDpis.Contains(page.Dpi) Then
            Dim dpi As Integer = If(page.Dpi <= 0, defaults.Dpi, TemplateValidator.StandardDpis.OrderBy(Function(d) Math.Abs(d - page.Dpi)).First())
            result.Changes.Add(String.Format(CultureInfo.InvariantCulture, "Page DPI changed from {0} to {1}.", page.Dpi, dpi))
            page.Dpi = dpi
        End If
        If Math.Min(Math.Min(page.PrintMarginLeftMm, page.PrintMarginRightMm), Math.Min(page.PrintMarginTopMm, page.PrintMarginBottomMm)) < 0D Then
            page.PrintMarginLeftMm = Math.Max(0D, page.PrintMarginLeftMm)
            page.PrintMarginTopMm = Math.Max(0D, page.PrintMarginTopMm)
            page.PrintMarginRightMm = Math.Max(0D, page.PrintMarginRightMm)
            page.PrintMarginBottomMm = Math.Max(0D, page.PrintMarginBottomMm)
            result.Changes.Add("Negative print margins set to 0.")
        End If
    End Sub

    ''' <summary>
    ''' A repeated or blank Id gets a new one. Names follow the designer's rule: the first keeps
    ''' its name, later clashes get " 2", " 3"..., blank ones the element type's name.
    ''' </summary>
    Private Shared Sub FixIdsAndNames(template As LabelTemplate, result As TemplateAutoFixResult)
        Dim ids As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim names As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each element As LabelElement In template.Elements
            If element Is Nothing Then Continue For
            If String.IsNullOrWhiteSpace(element.Id) OrElse Not ids.Add(element.Id) Then
                element.Id = Guid.NewGuid().ToString("N")
                ids.Add(element.Id)
                result.Changes.Add(PreflightIssue.Caption(element) & ": given a new Id, as its own was blank or repeated.")
            End If

            Dim baseName As String = If(String.IsNullOrWhiteSpace(element.Name), TypeName(element), element.Name.Trim())
            Dim candidate As String = baseName
            Dim i As Integer = 2
            While names.Contains(candidate)
                candidate = baseName & " " & i.ToString(CultureInfo.InvariantCulture)
                i += 1
            End While
            names.Add(candidate)
            If Not String.Equals(element.Name, candidate, StringComparison.Ordinal) Then
                result.Changes.Add(String.Format(CultureInfo.InvariantCulture, "Element ""{0}"" renamed to ""{1}"".", element.Name, candidate))
                element.Name = candidate
            End If
        Next
    End Sub

    ''' <summary>
    ''' Text that overflows for some label gets the auto fit that fits it on every label, shrinking
    ''' on one line first, then wrapping. Right to left is turned on when the text is Arabic on
    ''' every label that has it; text Arabic for some samples only is left as it is.
    ''' </summary>
    Private Sub FixText(element As TextElement, data As List(Of LabelData), dpi As Integer, result As TemplateAutoFixResult)
        Dim texts As List(Of String)
        If TemplateValidator.IsFixedText(element) Then
            texts = New List(Of String) From {If(element.TextExpression, "")}
        Else
            texts = data.Select(Function(d) _resolver.Resolve(element.TextExpression, d)).ToList()
        End If
        texts = texts.Where(Function(t) Not String.IsNullOrEmpty(t)).ToList()
        If texts.Count = 0 Then Return

        If Not texts.All(Function(t) TextLayoutCheck.Fits(element, t, element.AutoFitMode, dpi)) Then
            For Each mode As TextAutoFitMode In {TextAutoFitMode.ShrinkToFit, TextAutoFitMode.ReduceFontToFit}
                If mode <> element.AutoFitMode AndAlso texts.All(Function(t) TextLayoutCheck.Fits(element, t, mode, dpi)) Then
                    element.AutoFitMode = mode
                    result.Changes.Add(PreflightIssue.Caption(element) & ": auto fit set to " & mode.ToString() & " so the text fits on every label.")
                    Exit For
                End If
            Next
        End If
        If Not element.RightToLeft AndAlso texts.All(AddressOf TextLayoutCheck.StartsArabic) Then
            element.RightToLeft = True
            result.Changes.Add(PreflightIssue.Caption(element) & ": right-to-left layout turned on for its Arabic text.")
        End If
    End Sub

    ''' <summary>
    ''' Raises a quiet zone below the minimum, then widens a linear barcode along its bars until
    ''' every sample's symbol that can fit the print area gets bars of at least the minimum width.
    ''' If a label that scanned before would no longer scan, the element is put back as it was.
    ''' </summary>
    Private Shared Sub FixBarcode(element As BarcodeElement, page As LabelPage, data As List(Of LabelData), result As TemplateAutoFixResult)
        Dim validator As New BarcodeValidator()
        Dim sizes As List(Of SymbolSize) = data.Select(Function(d) validator.MeasureSymbol(element, d)).Where(Function(s) s IsNot Nothing).ToList()
        If sizes.Count = 0 Then Return
        Dim dpi As Integer = page.Dpi
        Dim minModule As Integer = BarcodeValidator.MinDots(BarcodeValidator.MinModuleMm, dpi)
        Dim before As Boolean() = sizes.Select(Function(s) Scannable(element, s, dpi, minModule)).ToArray()
        Dim saved As Decimal() = {element.Xmm, element.Ymm, element.WidthMm, element.HeightMm, element.QuietZonePixels}
        Dim changes As New List(Of String)()

        Dim linear As Boolean = sizes.All(Function(s) s.Linear)
        Dim minQuiet As Integer = BarcodeValidator.MinDots(If(linear, BarcodeValidator.MinLinearQuietZoneMm, BarcodeValidator.MinMatrixQuietZoneMm), dpi)
        If element.VisualStyle <> BarcodeVisualStyle.CompactThermal AndAlso element.QuietZonePixels < minQuiet Then
            changes.Add(String.Format(CultureInfo.InvariantCulture, "{0}: quiet zone raised from {1} to {2} dots.", PreflightIssue.Caption(element), element.QuietZonePixels, minQuiet))
            element.QuietZonePixels = minQuiet
        End If

        If linear Then
            Dim angle As Integer = ((CInt(element.Rotation) Mod 360) + 360) Mod 360
            Dim vertical As Boolean = angle = 90 OrElse angle = 270
            Dim areaStart As Decimal = If(vertical, page.PrintMarginTopMm, page.PrintMarginLeftMm)
            Dim areaLength As Decimal = If(vertical, page.HeightMm - page.PrintMarginTopMm - page.PrintMarginBottomMm, page.WidthMm - page.PrintMarginLeftMm - page.PrintMarginRightMm)
            Dim quiet As Integer = BarcodeValidator.EffectiveQuietZone(element, sizes(0))
            ' Whole tenths of a millimetre and one more, so rounding to dots never comes up short.
            Dim needs As List(Of Decimal) = sizes.Select(Function(s) Math.Ceiling((s.Columns * minModule + 2 * quiet) * 254D / dpi) / 10D + 0.1D).Where(Function(mm) mm <= areaLength).ToList()
            Dim length As Decimal = If(vertical, element.HeightMm, element.WidthMm)
            If needs.Count > 0 AndAlso needs.Max() > length Then
                Dim target As Decimal = needs.Max()
                Dim start As Decimal = If(vertical, element.Ymm, element.Xmm) - (target - length) / 2D
                start = Math.Round(Math.Max(areaStart, Math.Min(start, areaStart + areaLength - target)), 2, MidpointRounding.AwayFromZero)
                If vertical Then
                    element.Ymm = start : element.HeightMm = target
                Else
                    element.Xmm = start : element.WidthMm = target
                End If
                changes.Add(String.Format(CultureInfo.InvariantCulture, "{0}: widened from {1:0.##} to {2:0.##} mm so its bars are at least {3:0.00} mm.",
                                          PreflightIssue.Caption(element), length, target, BarcodeValidator.MinModuleMm))
            End If
        End If

        For i As Integer = 0 To sizes.Count - 1
            If before(i) AndAlso Not Scannable(element, sizes(i), dpi, minModule) Then
                element.Xmm = saved(0) : element.Ymm = saved(1) : element.WidthMm = saved(2) : element.HeightMm = saved(3) : element.QuietZonePixels = CInt(saved(4))
                Return
            End If
        Next
        result.Changes.AddRange(changes)
    End Sub

    Private Shared Function Scannable(element As BarcodeElement, size As SymbolSize, dpi As Integer, minModule As Integer) As Boolean
        Dim width As Integer, height As Integer
        BarcodeValidator.BoxDots(element, dpi, width, height)
        Return BarcodeValidator.ModuleDots(size, width, height, BarcodeValidator.EffectiveQuietZone(element, size)) >= minModule
    End Function

    ''' <summary>
    ''' Moves the element into the page less its margins, shrinking it only when it is larger than
    ''' that area. Lines may keep a zero width or height; other elements keep at least 0.5 mm.
    ''' </summary>
    Private Shared Sub MoveInside(page As LabelPage, element As LabelElement, result As TemplateAutoFixResult)
        Dim left As Decimal = page.PrintMarginLeftMm, top As Decimal = page.PrintMarginTopMm
        Dim width As Decimal = page.WidthMm - left - page.PrintMarginRightMm
        Dim height As Decimal = page.HeightMm - top - page.PrintMarginBottomMm
        If width <= 0D OrElse height <= 0D Then
            ' The margins leave no room: the page itself is the area.
            left = 0D : top = 0D : width = page.WidthMm : height = page.HeightMm
        End If
        Dim minSize As Decimal = If(TypeOf element Is LineElement, 0D, 0.5D)
        Dim w As Decimal = Math.Min(width, Math.Max(minSize, element.WidthMm))
        Dim h As Decimal = Math.Min(height, Math.Max(minSize, element.HeightMm))
        If TypeOf element Is LineElement AndAlso w = 0D AndAlso h = 0D Then w = Math.Min(width, 1D)
        Dim x As Decimal = Math.Max(left, Math.Min(element.Xmm, left + width - w))
        Dim y As Decimal = Math.Max(top, Math.Min(element.Ymm, top + height - h))
        If x = element.Xmm AndAlso y = element.Ymm AndAlso w = element.WidthMm AndAlso h = element.HeightMm Then Return
        element.Xmm = x : element.Ymm = y : element.WidthMm = w : element.HeightMm = h
        result.Changes.Add(PreflightIssue.Caption(element) & ": moved inside the page's print area.")
    End Sub

    ''' <summary>
    ''' The names the designer gives new elements of each kind.
    ''' </summary>
    Private Shared Function TypeName(element As LabelElement) As String
        If TypeOf element Is TextElement Then Return "Text"
        If TypeOf element Is BarcodeElement Then Return "Barcode"
        If TypeOf element Is ImageElement Then Return "Image"
        If TypeOf element Is RectangleElement Then Return "Rectangle"
        If TypeOf element Is LineElement Then Return "Line"
        Return "Element"
    End Function
End Class
End Namespace
