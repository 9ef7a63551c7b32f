Imports System.Drawing.Text
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Rendering

Namespace Validation
''' <summary>
''' Checks what a template gets wrong whatever it is filled with: its code, page and margins,
''' element names and Ids, elements off the page or in its print margins, and fixed text that
''' cannot fit. Barcodes depend on the data and are left to BarcodeValidator; hidden elements are
''' not printed, so only their names and Ids are checked.
''' </summary>
Public Class TemplateValidator
    ''' <summary>
    ''' The resolutions the template settings offer.
    ''' </summary>
    Friend Shared ReadOnly StandardDpis As Integer() = {203, 300, 600}

    Public Function Validate(template As LabelTemplate) As ValidationResult
        Return ValidationResult.FromIssues(Check(template))
    End Function

    Friend Function Check(template As LabelTemplate) As List(Of PreflightIssue)
        Dim issues As New List(Of PreflightIssue)()
        If template Is Nothing Then
            issues.Add(PreflightIssue.Create(PreflightIssueSeverity.Error, "Template", Nothing, "No template loaded."))
            Return issues
        End If
        If String.IsNullOrWhiteSpace(template.TemplateCode) Then
            issues.Add(PreflightIssue.Create(PreflightIssueSeverity.Error, "Template", Nothing, "Template code is required."))
        End If

        Dim page As LabelPage = template.Page
        Dim pageOk As Boolean = False
        If page Is Nothing Then
            issues.Add(PreflightIssue.Create(PreflightIssueSeverity.Error, "Page", Nothing, "The template has no page settings."))
        Else
            If page.WidthMm <= 0D OrElse page.HeightMm <= 0D Then
                issues.Add(PreflightIssue.Create(PreflightIssueSeverity.Error, "Page", Nothing, "Page width and height must be greater than zero."))
            Else
                pageOk = True
            End If
            If page.Dpi <= 0 Then
                issues.Add(PreflightIssue.Create(PreflightIssueSeverity.Error, "Page", Nothing, "Page DPI must be greater than zero."))
            ElseIf Not StandardDpis.Contains(page.Dpi) Then
                issues.Add(PreflightIssue.Create(PreflightIssueSeverity.Warning, "Page", Nothing,
                    String.Format(CultureInfo.InvariantCulture, "Page DPI {0} is not a label printer resolution (203, 300 or 600).", page.Dpi)))
            End If
            If Math.Min(Math.Min(page.PrintMarginLeftMm, page.PrintMarginRightMm), Math.Min(page.PrintMarginTopMm, page.PrintMarginBottomMm)) < 0D Then
                issues.Add(PreflightIssue.Create(PreflightIssueSeverity.Warning, "Page", Nothing, "Print margins cannot be negative."))
            ElseIf pageOk AndAlso (page.PrintMarginLeftMm + page.PrintMarginRightMm >= page.WidthMm OrElse page.PrintMarginTopMm + page.PrintMarginBottomMm >= page.HeightMm) Then
                issues.Add(PreflightIssue.Create(PreflightIssueSeverity.Error, "Page", Nothing, "The print margins leave no room on the page."))
            End If
        End If
        If template.Elements Is Nothing Then Return issues

        Dim dpi As Integer = EffectiveDpi(template)
        Dim names As New Dictionary(Of String, LabelElement)(StringComparer.OrdinalIgnoreCase)
        Dim ids As New Dictionary(Of String, LabelElement)(StringComparer.OrdinalIgnoreCase)
        For Each element As LabelElement In template.Elements
            If element Is Nothing Then Continue For
            If String.IsNullOrWhiteSpace(element.Name) Then
                issues.Add(PreflightIssue.Create(PreflightIssueSeverity.Warning, "Names", element, "The element has no name."))
            ElseIf names.ContainsKey(element.Name.Trim()) Then
                issues.Add(PreflightIssue.Create(PreflightIssueSeverity.Warning, "Names", element, "Another element has the same name."))
            Else
                names.Add(element.Name.Trim(), element)
            End If
            If Not String.IsNullOrWhiteSpace(element.Id) Then
                If ids.ContainsKey(element.Id) Then
                    issues.Add(PreflightIssue.Create(PreflightIssueSeverity.Warning, "Names", element, "Shares its Id with " & PreflightIssue.Caption(ids(element.Id)) & "."))
                Else
                    ids.Add(element.Id, element)
                End If
            End If

            If Not element.Visible Then Continue For
            If pageOk Then CheckBounds(page, element, issues)
            If TypeOf element Is TextElement Then
                Dim text As TextElement = DirectCast(element, TextElement)
                If String.IsNullOrWhiteSpace(text.TextExpression) Then
                    issues.Add(PreflightIssue.Create(PreflightIssueSeverity.Warning, "Text", element, "The text element has no text."))
                ElseIf IsFixedText(text) Then
                    issues.AddRange(CheckText(text, text.TextExpression, dpi))
                End If
            ElseIf TypeOf element Is RectangleElement AndAlso Not element.Locked AndAlso String.IsNullOrWhiteSpace(DirectCast(element, RectangleElement).FillColor) Then
                issues.Add(PreflightIssue.Create(PreflightIssueSeverity.Info, "Layout", element, "The border is not locked, so a stray drag can move it."))
            End If
        Next
        Return issues
    End Function

    ''' <summary>
    ''' Fit and Arabic layout of one text as it will be printed.
    ''' </summary>
    Friend Shared Function CheckText(element As TextElement, text As String, dpi As Integer) As List(Of PreflightIssue)
        Dim issues As New List(Of PreflightIssue)()
        If String.IsNullOrEmpty(text) Then Return issues
        Dim sizePt As Single
        If Not Fits(element, text, dpi, sizePt) Then
            Dim advice As String = If(element.AutoFitMode = TextAutoFitMode.None, "turn on auto fit or enlarge the box", "enlarge the box or shorten the text")
            issues.Add(PreflightIssue.Create(PreflightIssueSeverity.Warning, "Text", element, String.Format(CultureInfo.InvariantCulture,
                "The text ""{0}"" does not fit its box at {1:0.#} pt; {2}.", text, sizePt, advice)))
        End If
        If Not element.RightToLeft AndAlso StartsArabic(text) Then
            issues.Add(PreflightIssue.Create(PreflightIssueSeverity.Info, "Text", element, "Arabic text is laid out left to right; turn on Right to left."))
        End If
        Return issues
    End Function

    ''' <summary>
    ''' Whether the text fits its box as BitmapLabelRenderer draws it, and the point size it is
    ''' drawn at. At 90 and 270 degrees the box is turned.
    ''' </summary>
    Private Shared Function Fits(element As TextElement, text As String, dpi As Integer, ByRef sizePt As Single) As Boolean
        Dim box As Size = BitmapLabelRenderer.ContentSize(element, dpi)
        sizePt = Math.Max(1.0F, element.FontSizePt)
        If box.Width <= 0 OrElse box.Height <= 0 Then Return False
        Using bitmap As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bitmap), format As StringFormat = BitmapLabelRenderer.CreateTextFormat(element, element.AutoFitMode)
            g.PageUnit = GraphicsUnit.Pixel
            g.TextRenderingHint = TextRenderingHint.AntiAliasGridFit
            Dim result As Boolean
            sizePt = BitmapLabelRenderer.FitFontSize(g, text, element, element.AutoFitMode, format, box, dpi, result)
            Return result
        End Using
    End Function

    ''' <summary>
    ''' True when the first letter is Arabic script, as in an Arabic product name or currency.
    ''' </summary>
    Friend Shared Function StartsArabic(text As String) As Boolean
        For Each c As Char In If(text, "")
            If Char.IsLetter(c) Then
                Return (c >= ChrW(&H600) AndAlso c <= ChrW(&H6FF)) OrElse (c >= ChrW(&H750) AndAlso c <= ChrW(&H77F)) OrElse
                       (c >= ChrW(&HFB50) AndAlso c <= ChrW(&HFDFF)) OrElse (c >= ChrW(&HFE70) AndAlso c <= ChrW(&HFEFF))
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Text without variables reads the same on every label, so it is checked once here.
    ''' </summary>
    Friend Shared Function IsFixedText(element As TextElement) As Boolean
        Return String.Equals(New TemplateVariableResolver().Resolve(element.TextExpression, New LabelData()), If(element.TextExpression, ""), StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' The page's DPI, or the default 203 when it has none.
    ''' </summary>
    Friend Shared Function EffectiveDpi(template As LabelTemplate) As Integer
        If template Is Nothing OrElse template.Page Is Nothing OrElse template.Page.Dpi <= 0 Then Return New LabelPage().Dpi
        Return template.Page.Dpi
    End Function

    ''' <summary>
    ''' A line may be 0 wide or 0 high, other elements need both sizes. Off the page is an error,
    ''' since the part outside is cut; inside the margins only a warning.
    ''' </summary>
    Private Shared Sub CheckBounds(page As LabelPage, element As LabelElement, issues As List(Of PreflightIssue))
        Dim isLine As Boolean = TypeOf element Is LineElement
        If element.WidthMm < 0D OrElse element.HeightMm < 0D OrElse (isLine AndAlso element.WidthMm = 0D AndAlso element.HeightMm = 0D) OrElse
           (Not isLine AndAlso (element.WidthMm = 0D OrElse element.HeightMm = 0D)) Then
            issues.Add(PreflightIssue.Create(PreflightIssueSeverity.Error, "Layout", element, "The element has no width or height."))
            Return
        End If
        Dim right As Decimal = element.Xmm + element.WidthMm
        Dim bottom As Decimal = element.Ymm + element.HeightMm
        If element.Xmm < 0D OrElse element.Ymm < 0D OrElse right > page.WidthMm OrElse bottom > page.HeightMm Then
            issues.Add(PreflightIssue.Create(PreflightIssueSeverity.Error, "Layout", element, "The element extends beyond the page."))
        ElseIf element.Xmm < page.PrintMarginLeftMm OrElse element.Ymm < page.PrintMarginTopMm OrElse
               right > page.WidthMm - page.PrintMarginRightMm OrElse bottom > page.HeightMm - page.PrintMarginBottomMm Then
            issues.Add(PreflightIssue.Create(PreflightIssueSeverity.Warning, "Layout", element, "The element reaches into the print margins."))
        End If
    End Sub
End Class
End Namespace
