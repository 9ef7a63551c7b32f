Imports BarcodeGenerator
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Rendering
Imports Generator = BarcodeGenerator.BarcodeGenerator

Namespace Validation
''' <summary>
''' Checks one barcode element filled with one label's data, as BitmapLabelRenderer would draw
''' it: the value its symbology must accept, the symbol fitting its box, and bars and quiet zone
''' wide enough to scan at the page's DPI. Messages leave out the element's name; the designer
''' puts it in front.
''' </summary>
Public Class BarcodeValidator
    ''' <summary>
    ''' Narrowest bar (module) that scans reliably: 2 dots at 203 dpi, 3 at 300, 6 at 600.
    ''' </summary>
    Friend Const MinModuleMm As Decimal = 0.25D
    ''' <summary>
    ''' Blank space each side of a linear symbol, so a scanner does not read into neighbouring print.
    ''' </summary>
    Friend Const MinLinearQuietZoneMm As Decimal = 1D
    Friend Const MinMatrixQuietZoneMm As Decimal = 0.5D

    Private ReadOnly _resolver As New TemplateVariableResolver()

    ''' <summary>
    ''' The element alone does not know its page, so sizes are judged at the default 203 dpi.
    ''' </summary>
    Public Function Validate(element As BarcodeElement, data As LabelData) As ValidationResult
        Return ValidationResult.FromIssues(Check(element, data, New LabelPage().Dpi))
    End Function

    Friend Function Check(element As BarcodeElement, data As LabelData, dpi As Integer) As List(Of PreflightIssue)
        Dim issues As New List(Of PreflightIssue)()
        If element Is Nothing Then
            issues.Add(Issue(PreflightIssueSeverity.Error, "No barcode element."))
            Return issues
        End If
        dpi = Math.Max(1, dpi)
        Dim value As String = _resolver.Resolve(element.ValueExpression, data)
        If String.IsNullOrWhiteSpace(value) Then
            issues.Add(Issue(PreflightIssueSeverity.Error, "The barcode value is empty."))
            Return issues
        End If

        Dim symbology As BarcodeType = element.EffectiveSymbology(value)
        Dim box As Size = BitmapLabelRenderer.ContentSize(element, dpi)
        Dim options As BarcodeOptions = BitmapLabelRenderer.CreateBarcodeOptions(element, box, dpi)
        Dim accepted As BarcodeResponse(Of Boolean) = Generator.Validate(value, symbology, options)
        If Not accepted.Success Then
            issues.Add(Issue(PreflightIssueSeverity.Error, String.Format(CultureInfo.InvariantCulture, "{0} refuses the value ""{1}"": {2}", symbology, value, accepted.ErrorInfo.Message)))
            Return issues
        End If
        For Each warning As String In accepted.Warnings
            issues.Add(Issue(PreflightIssueSeverity.Warning, warning))
        Next

        ' The same drawing the renderer makes; when it fails the label shows an error box.
        Dim drawn As BarcodeResponse(Of Byte()) = Generator.GeneratePngBytes(value, symbology, options)
        If Not drawn.Success Then
            issues.Add(Issue(PreflightIssueSeverity.Error, "The barcode does not fit its box: " & drawn.ErrorInfo.Message))
            Return issues
        End If

        Dim size As SymbolSize = MeasureSymbol(element, data)
        If size Is Nothing Then Return issues
        ' The quiet zone the generator draws: CompactThermal caps a linear one at 4 dots.
        Dim quiet As Integer = Math.Max(0, element.QuietZonePixels)
        If size.Linear AndAlso element.VisualStyle = BarcodeVisualStyle.CompactThermal Then quiet = Math.Min(quiet, 4)
        Dim barDots As Integer = ModuleDots(size, box, quiet)
        If barDots < MinDots(MinModuleMm, dpi) Then
            issues.Add(Issue(PreflightIssueSeverity.Warning, String.Format(CultureInfo.InvariantCulture,
                "Bars are {0:0.00} mm wide ({1} dot(s) at {2} dpi); at least {3:0.00} mm is needed to scan reliably. Widen the barcode.",
                barDots * 25.4D / dpi, barDots, dpi, MinModuleMm)))
        End If
        Dim minQuiet As Decimal = If(size.Linear, MinLinearQuietZoneMm, MinMatrixQuietZoneMm)
        ' CompactThermal caps the quiet zone on purpose.
        If element.VisualStyle <> BarcodeVisualStyle.CompactThermal AndAlso quiet < MinDots(minQuiet, dpi) Then
            issues.Add(Issue(PreflightIssueSeverity.Warning, String.Format(CultureInfo.InvariantCulture,
                "The quiet zone is {0:0.00} mm; at least {1:0.##} mm of blank space each side keeps scanners from reading into nearby print.",
                quiet * 25.4D / dpi, minQuiet)))
        End If
        Return issues
    End Function

    ''' <summary>
    ''' Modules of the symbol for the element's resolved value: bars across for a linear code,
    ''' columns and rows for a matrix code. Nothing when the value is refused.
    ''' </summary>
    Friend Function MeasureSymbol(element As BarcodeElement, data As LabelData) As SymbolSize
        Dim value As String = _resolver.Resolve(element.ValueExpression, data)
        If String.IsNullOrWhiteSpace(value) Then Return Nothing
        Dim pattern As BarcodeResponse(Of String) = Generator.GenerateRawPattern(value, element.EffectiveSymbology(value), BitmapLabelRenderer.CreateBarcodeOptions(element, New Size(1, 1), 96))
        If Not pattern.Success OrElse String.IsNullOrEmpty(pattern.Value) Then Return Nothing
        Dim rows As String() = pattern.Value.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Return New SymbolSize() With {.Linear = rows.Length = 1, .Columns = rows(0).Length, .Rows = rows.Length}
    End Function

    ''' <summary>
    ''' Whole dots per module, as the generator lays the symbol out: bars share the width, and a
    ''' matrix keeps square modules. The human-readable text band is not counted.
    ''' </summary>
    Friend Shared Function ModuleDots(size As SymbolSize, box As Size, quiet As Integer) As Integer
        Dim across As Integer = Math.Max(0, box.Width - 2 * quiet) \ size.Columns
        If size.Linear Then Return across
        Return Math.Min(across, Math.Max(0, box.Height - 2 * quiet) \ size.Rows)
    End Function

    ''' <summary>
    ''' Whole dots covering at least mm: 0.25 mm is 2 dots at 203 dpi.
    ''' </summary>
    Friend Shared Function MinDots(mm As Decimal, dpi As Integer) As Integer
        Return CInt(Math.Ceiling(mm * dpi / 25.4D - 0.01D))
    End Function

    Private Shared Function Issue(severity As PreflightIssueSeverity, message As String) As PreflightIssue
        Return PreflightIssue.Create(severity, "Barcode", Nothing, message)
    End Function
End Class

''' <summary>
''' Module counts of an encoded symbol; Rows is 1 for a linear code.
''' </summary>
Friend Class SymbolSize
    Friend Linear As Boolean
    Friend Columns As Integer
    Friend Rows As Integer
End Class
End Namespace
