' A settings dialog that shows a LabelTemplate's code, names and page settings in its editors and
' writes edited values back only when OK passes validation. Values flow out through
' LoadFromTemplate at construction and back through ApplyToTemplate on OK. The held template is
' edited in place. A blank code, an unparsable or non-positive DPI, or an unreadable background
' color stops the write before any field changes.
Imports System.Globalization
Imports System.Windows.Forms
Imports BarcodeTemplate.Core.Models

Namespace Forms
Public Class FrmTemplateSettings
    Private ReadOnly _template As LabelTemplate

    Public Sub New()
        InitializeComponent()
        _template = New LabelTemplate()
        LoadFromTemplate()
    End Sub

    Public Sub New(template As LabelTemplate)
        InitializeComponent()
        ' A Nothing argument is replaced by a new template, so a caller can only observe edits on
        ' a template it passed in.
        _template = If(template, New LabelTemplate())
        If _template.Page Is Nothing Then _template.Page = New LabelPage()
        LoadFromTemplate()
    End Sub

    Private Sub LoadFromTemplate()
        ' The list is rebuilt before SetDpi so that standard values are found and only a
        ' nonstandard DPI gets appended.
        PopulateDpiList()

        _txtTemplateCode.Text = If(_template.TemplateCode, "")
        _txtNameEn.Text = If(_template.TemplateNameEn, "")
        _txtNameAr.Text = If(_template.TemplateNameAr, "")
        ' The fallback page only supplies default values for display and is not attached to the
        ' template.
        Dim page As LabelPage = If(_template.Page, New LabelPage())
        SetNumericValue(_nudWidth, page.WidthMm)
        SetNumericValue(_nudHeight, page.HeightMm)
        SetDpi(page.Dpi)
        _chkRespectPrintableArea.Checked = page.RespectPrinterPrintableArea
        SetNumericValue(_nudPrintMarginLeft, page.PrintMarginLeftMm)
        SetNumericValue(_nudPrintMarginTop, page.PrintMarginTopMm)
        SetNumericValue(_nudPrintMarginRight, page.PrintMarginRightMm)
        SetNumericValue(_nudPrintMarginBottom, page.PrintMarginBottomMm)
        ' A blank stored color is shown as white, matching the fallback used when saving.
        _txtBackgroundColor.Text = If(String.IsNullOrWhiteSpace(page.BackgroundColor), "#FFFFFF", page.BackgroundColor)
        _chkGuideBorder.Checked = page.ShowGuideBorder
        SetNumericValue(_nudGuideBorder, page.GuideBorderThicknessDots)
    End Sub

    Private Sub PopulateDpiList()
        _cmbDpi.Items.Clear()
        _cmbDpi.Items.AddRange(New Object() {"203", "300", "600"})
    End Sub

    Private Sub SetDpi(dpi As Integer)
        Dim value As String = dpi.ToString(CultureInfo.InvariantCulture)
        ' Items are strings, so the lookup uses the invariant text: 300 selects the existing
        ' "300", while 400 is appended as a fourth item and selected.
        Dim index As Integer = _cmbDpi.Items.IndexOf(value)
        If index < 0 Then
            _cmbDpi.Items.Add(value)
            index = _cmbDpi.Items.Count - 1
        End If
        _cmbDpi.SelectedIndex = index
    End Sub

    Private Shared Sub SetNumericValue(editor As NumericUpDown, value As Decimal)
        If editor Is Nothing Then Return
        ' NumericUpDown.Value throws outside Minimum..Maximum, so the value is clamped first and
        ' then rounded to the editor's DecimalPlaces, e.g. 12.345 with two places becomes 12.35.
        Dim adjusted As Decimal = Math.Max(editor.Minimum, Math.Min(editor.Maximum, value))
        editor.Value = Math.Round(adjusted, editor.DecimalPlaces, MidpointRounding.AwayFromZero)
    End Sub

    Private Sub btnPickBackground_Click(sender As Object, e As EventArgs) Handles _btnPickBackground.Click
        Using dialog As New ColorDialog()
            ' Unreadable text opens the picker on white instead of raising an error.
            dialog.Color = ParseColor(_txtBackgroundColor.Text, Color.White)
            dialog.FullOpen = True
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                _txtBackgroundColor.Text = ColorTranslator.ToHtml(dialog.Color)
            End If
        End Using
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles _btnOK.Click
        ' On failed validation the dialog stays open with focus on the offending field.
        If ApplyToTemplate() Then
            DialogResult = DialogResult.OK
            Close()
        End If
    End Sub

    Private Function ApplyToTemplate() As Boolean
        If _template.Page Is Nothing Then _template.Page = New LabelPage()

        Dim templateCode As String = _txtTemplateCode.Text.Trim()
        If String.IsNullOrWhiteSpace(templateCode) Then
            MessageBox.Show(Me, "Template code is required.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            _txtTemplateCode.Focus()
            Return False
        End If

        Dim dpi As Integer
        ' An empty selection converts to an empty string, which fails the parse.
        If Not Integer.TryParse(Convert.ToString(_cmbDpi.SelectedItem, CultureInfo.InvariantCulture), dpi) OrElse dpi <= 0 Then
            MessageBox.Show(Me, "Select a valid DPI value.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            _cmbDpi.Focus()
            Return False
        End If

        ' Blank text saves as white, while unreadable text comes back empty and triggers the
        ' warning below.
        Dim backgroundColor As String = NormalizeColor(_txtBackgroundColor.Text, "#FFFFFF")
        If String.IsNullOrWhiteSpace(backgroundColor) Then
            MessageBox.Show(Me, "Background color must be a valid HTML color, for example #FFFFFF.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            _txtBackgroundColor.Focus()
            Return False
        End If

        ' Assignments start only after all checks pass, so a rejected OK leaves the template
        ' untouched.
        _template.TemplateCode = templateCode
        _template.TemplateNameEn = _txtNameEn.Text.Trim()
        _template.TemplateNameAr = _txtNameAr.Text.Trim()
        ' Sizes and margins are stored at two decimals whatever precision the editors allow.
        _template.Page.WidthMm = Math.Round(_nudWidth.Value, 2, MidpointRounding.AwayFromZero)
        _template.Page.HeightMm = Math.Round(_nudHeight.Value, 2, MidpointRounding.AwayFromZero)
        _template.Page.Dpi = dpi
        _template.Page.RespectPrinterPrintableArea = _chkRespectPrintableArea.Checked
        _template.Page.PrintMarginLeftMm = Math.Round(_nudPrintMarginLeft.Value, 2, MidpointRounding.AwayFromZero)
        _template.Page.PrintMarginTopMm = Math.Round(_nudPrintMarginTop.Value, 2, MidpointRounding.AwayFromZero)
        _template.Page.PrintMarginRightMm = Math.Round(_nudPrintMarginRight.Value, 2, MidpointRounding.AwayFromZero)
        _template.Page.PrintMarginBottomMm = Math.Round(_nudPrintMarginBottom.Value, 2, MidpointRounding.AwayFromZero)
        _template.Page.BackgroundColor = backgroundColor
        _template.Page.ShowGuideBorder = _chkGuideBorder.Checked
        ' Convert.ToInt32 on a Decimal rounds halves to even, so 2.5 becomes 2.
        _template.Page.GuideBorderThicknessDots = Convert.ToInt32(_nudGuideBorder.Value)
        Return True
    End Function

    ''' <summary>
    ''' ColorTranslator.FromHtml throws on unrecognized text, and the catch turns any failure into
    ''' the fallback.
    ''' </summary>
    Private Shared Function ParseColor(value As String, fallback As Color) As Color
        If String.IsNullOrWhiteSpace(value) Then Return fallback
        Try
            Return ColorTranslator.FromHtml(value)
        Catch
            Return fallback
        End Try
    End Function

    Private Shared Function NormalizeColor(value As String, fallback As String) As String
        If String.IsNullOrWhiteSpace(value) Then Return fallback
        Try
            ' The round trip canonicalizes input, so "#fff" is saved as "#FFFFFF".
            Return ColorTranslator.ToHtml(ColorTranslator.FromHtml(value.Trim()))
        Catch
            Return String.Empty
        End Try
    End Function
End Class
End Namespace
