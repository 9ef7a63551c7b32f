Imports BarcodeGenerator
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Rendering

Namespace Validation
''' <summary>
''' Mends in place what the preflight QA dialog offers to: right to left for Arabic text, repeated
''' Ids and names, DPI and page defaults, unlocked decorative borders and barcode quiet zones.
''' Whatever the preflight still finds afterwards is listed in Warnings.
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
        For Each element As LabelElement In template.Elements
            If element Is Nothing OrElse Not element.Visible Then Continue For
            If TypeOf element Is TextElement Then
                FixRightToLeft(DirectCast(element, TextElement), data, result)
            ElseIf TypeOf element Is BarcodeElement Then
                FixQuietZone(DirectCast(element, BarcodeElement), template.Page.Dpi, data, result)
            ElseIf TypeOf element Is RectangleElement AndAlso Not element.Locked AndAlso String.IsNullOrWhiteSpace(DirectCast(element, RectangleElement).FillColor) Then
                element.Locked = True
                result.Changes.Add(PreflightIssue.Caption(element) & ": border locked so it cannot be moved by accident.")
            End If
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
    ''' Right to left is turned on when the text is Arabic on every label that has it; text Arabic
    ''' for some samples only is left as it is.
    ''' </summary>
    Private Sub FixRightToLeft(element As TextElement, data As List(Of LabelData), result As TemplateAutoFixResult)
        If element.RightToLeft Then Return
        Dim texts As List(Of String)
        If TemplateValidator.IsFixedText(element) Then
            texts = New List(Of String) From {If(element.TextExpression, "")}
        Else
            texts = data.Select(Function(d) _resolver.Resolve(element.TextExpression, d)).ToList()
        End If
        texts = texts.Where(Function(t) Not String.IsNullOrEmpty(t)).ToList()
        If texts.Count > 0 AndAlso texts.All(AddressOf TemplateValidator.StartsArabic) Then
            element.RightToLeft = True
            result.Changes.Add(PreflightIssue.Caption(element) & ": right-to-left layout turned on for its Arabic text.")
        End If
    End Sub

    ''' <summary>
    ''' Raises a quiet zone below the minimum, unless the wider zone would leave a sample's bars,
    ''' wide enough to scan before, too narrow.
    ''' </summary>
    Private Shared Sub FixQuietZone(element As BarcodeElement, dpi As Integer, data As List(Of LabelData), result As TemplateAutoFixResult)
        If element.VisualStyle = BarcodeVisualStyle.CompactThermal Then Return
        Dim validator As New BarcodeValidator()
        Dim sizes As List(Of SymbolSize) = data.Select(Function(d) validator.MeasureSymbol(element, d)).Where(Function(s) s IsNot Nothing).ToList()
        If sizes.Count = 0 Then Return
        Dim minQuiet As Integer = BarcodeValidator.MinDots(If(sizes.All(Function(s) s.Linear), BarcodeValidator.MinLinearQuietZoneMm, BarcodeValidator.MinMatrixQuietZoneMm), dpi)
        If element.QuietZonePixels >= minQuiet Then Return

        Dim box As Size = BitmapLabelRenderer.ContentSize(element, dpi)
        Dim minModule As Integer = BarcodeValidator.MinDots(BarcodeValidator.MinModuleMm, dpi)
        If sizes.Any(Function(s) BarcodeValidator.ModuleDots(s, box, element.QuietZonePixels) >= minModule AndAlso
                                 BarcodeValidator.ModuleDots(s, box, minQuiet) < minModule) Then Return
        result.Changes.Add(String.Format(CultureInfo.InvariantCulture, "{0}: quiet zone raised from {1} to {2} dots.", PreflightIssue.Caption(element), element.QuietZonePixels, minQuiet))
        element.QuietZonePixels = minQuiet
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
