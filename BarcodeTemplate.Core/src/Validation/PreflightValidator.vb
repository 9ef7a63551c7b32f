Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Rendering

Namespace Validation
''' <summary>
''' Prints the template in the mind's eye with every sample: the template-level findings once,
''' then for each sample each visible barcode and each text that takes variables.
''' </summary>
Public Class PreflightValidator
    Private ReadOnly _resolver As New TemplateVariableResolver()

    Public Function Run(template As LabelTemplate, samples As IEnumerable(Of PreflightSample)) As PreflightReport
        ' A null sample list counts as empty and null entries are dropped, so the report's sample
        ' count covers only the samples actually checked.
        Dim sampleList As List(Of PreflightSample) = If(samples, Enumerable.Empty(Of PreflightSample)()).Where(Function(s) s IsNot Nothing).ToList()
        Dim report As New PreflightReport(sampleList.Count)
        ' Template-level findings come first and only once; a null template still yields its "No
        ' template loaded." error before the early return below.
        report.Issues.AddRange(New TemplateValidator().Check(template))
        If template Is Nothing OrElse template.Elements Is Nothing Then Return report

        ' A missing or non-positive page DPI falls back to the default, so the per-sample checks
        ' still run on a broken page.
        Dim dpi As Integer = TemplateValidator.EffectiveDpi(template)
        Dim barcodeValidator As New BarcodeValidator()
        For Each sample As PreflightSample In sampleList
            Dim data As LabelData = sample.ToLabelData()
            For Each element As LabelElement In template.Elements
                If element Is Nothing OrElse Not element.Visible Then Continue For
                Dim found As New List(Of PreflightIssue)()
                If TypeOf element Is BarcodeElement Then
                    For Each issue As PreflightIssue In barcodeValidator.Check(DirectCast(element, BarcodeElement), data, dpi)
                        ' BarcodeValidator builds its issues without an element, so each is
                        ' rebuilt with the element and Create puts the caption in front, e.g.
                        ' "Barcode: The barcode value is empty."
                        found.Add(PreflightIssue.Create(issue.Severity, issue.Category, element, issue.Message))
                    Next
                ElseIf TypeOf element Is TextElement Then
                    Dim text As TextElement = DirectCast(element, TextElement)
                    ' Fixed text was already checked once by TemplateValidator.Check, so only text
                    ' with variables is checked here, with the value resolved for this sample.
                    If Not TemplateValidator.IsFixedText(text) Then found.AddRange(TemplateValidator.CheckText(text, _resolver.Resolve(text.TextExpression, data), dpi))
                End If
                For Each issue As PreflightIssue In found
                    ' Neither validator knows the sample, so its name is stamped here; a blank
                    ' SampleName marks a template-level finding.
                    issue.SampleName = If(sample.Name, "")
                    report.Issues.Add(issue)
                Next
            Next
        Next
        Return report
    End Function
End Class
End Namespace
