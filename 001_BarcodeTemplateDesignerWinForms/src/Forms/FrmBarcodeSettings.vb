' A dialog that loads a BarcodeElement's settings into its controls and, when OK is pressed and
' the value expression is not blank, writes the edited settings back onto that same element. Each
' constructor calls LoadFromElement, which fills the combo lists first and then selects the
' element's values. The selection helpers append any value that is not already listed, so a saved
' setting is kept even when the list does not hold it. The expression menu only fills the text
' box. The element changes only in ApplyToElement, which runs when OK is clicked.
Imports System.Globalization
Imports BarcodeTemplate.Core.Models
Imports BarcodeGenerator
Namespace Forms
Public Class FrmBarcodeSettings
    ''' <summary>
    ''' The element is edited in place, so a caller holding the same reference sees the new values
    ''' once OK succeeds; Cancel or closing the dialog leaves it untouched.
    ''' </summary>
    Private ReadOnly _element As BarcodeElement

    Public Sub New()
        InitializeComponent()
        Me._element = New BarcodeElement()
        Me.LoadFromElement()
    End Sub

    Public Sub New(ByVal element As BarcodeElement)
        InitializeComponent()
        ' A Nothing argument falls back to a default element, so loading and applying never
        ' dereference Nothing.
        Me._element = If(element, New BarcodeElement())
        Me.LoadFromElement()
    End Sub

    Private Sub LoadFromElement()
        ' The lists must be filled before the Select calls below, because those calls search the
        ' items and would otherwise append every value as a new entry.
        Me.PopulateAutoDetectModeCombo()
        Me.PopulateSymbologyCombo()
        Me.PopulateVisualStyleCombo()
        Me.PopulateRotationCombo()
        Me.PopulateFontCombo()

        Me._txtValueExpression.Text = If(Me._element.ValueExpression, "")
        Me.SelectComboItem(Me._cmbAutoDetectMode, Me._element.AutoDetectMode)
        Me.SelectComboItem(Me._cmbSymbology, Me._element.Symbology)
        Me.SelectComboItem(Me._cmbVisualStyle, Me._element.VisualStyle)
        Me._chkShowText.Checked = Me._element.ShowText
        Me.SetNumericValue(Me._nudQuietZone, Me._element.QuietZonePixels)
        Me._chkAutoCheckDigit.Checked = Me._element.AutoCheckDigit
        Me.SelectFontName(Me._element.FontName)
        ' A stored size of zero or less is raised to 1 before SetNumericValue clamps it to the
        ' editor's range.
        Me.SetNumericValue(Me._nudFontSize, Math.Max(1F, Me._element.FontSize))
        Me.SelectComboItem(Me._cmbRotation, Me._element.Rotation)
    End Sub

    Private Sub PopulateAutoDetectModeCombo()
        Me._cmbAutoDetectMode.Items.Clear()
        For Each value In [Enum].GetValues(GetType(BarcodeAutoDetectMode))
            Me._cmbAutoDetectMode.Items.Add(CType(value, BarcodeAutoDetectMode))
        Next
    End Sub

    Private Sub PopulateSymbologyCombo()
        Me._cmbSymbology.Items.Clear()
        For Each value In FrmBarcodeSettings.SupportedBarcodeTypes()
            Me._cmbSymbology.Items.Add(value)
        Next
    End Sub

    Private Sub PopulateVisualStyleCombo()
        Me._cmbVisualStyle.Items.Clear()
        For Each value In [Enum].GetValues(GetType(BarcodeVisualStyle))
            Me._cmbVisualStyle.Items.Add(CType(value, BarcodeVisualStyle))
        Next
    End Sub

    ''' <summary>
    ''' The symbology list is fixed rather than every enum value; an element whose symbology is not
    ''' listed still shows, because SelectComboItem appends it.
    ''' </summary>
    Private Shared Function SupportedBarcodeTypes() As BarcodeType()
        Return New BarcodeType() {
            BarcodeType.Auto,
            BarcodeType.Code128,
            BarcodeType.EAN13,
            BarcodeType.EAN8,
            BarcodeType.UPCA,
            BarcodeType.UPCE,
            BarcodeType.ITF14,
            BarcodeType.Code39,
            BarcodeType.Code93,
            BarcodeType.Codabar,
            BarcodeType.QRCode,
            BarcodeType.Aztec,
            BarcodeType.DataMatrix,
            BarcodeType.PDF417,
            BarcodeType.MaxiCode
        }
    End Function

    Private Sub PopulateRotationCombo()
        Me._cmbRotation.Items.Clear()
        For Each value In [Enum].GetValues(GetType(ElementRotation))
            Me._cmbRotation.Items.Add(CType(value, ElementRotation))
        Next
    End Sub

    Private Sub PopulateFontCombo()
        Me._cmbFont.Items.Clear()
        Dim fontNames = New List(Of String)()
        Try
            ' Any exception while listing installed fonts is swallowed, and the fallback list
            ' below is used if no names were collected.
            For Each family In FontFamily.Families
                If family IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(family.Name) Then
                    fontNames.Add(family.Name)
                End If
            Next
        Catch
        End Try

        If fontNames.Count = 0 Then
            fontNames.AddRange(New String() {"Arial", "Tahoma", "Calibri", "Segoe UI", "Times New Roman", "Courier New"})
        End If

        ' Duplicates are removed without regard to case, keeping the first spelling, and the rest
        ' are sorted by current culture, so "arial" after "Arial" is dropped.
        Dim distinctNames = fontNames.Distinct(StringComparer.OrdinalIgnoreCase).OrderBy(Function(name) name, StringComparer.CurrentCultureIgnoreCase).ToArray()
        Me._cmbFont.Items.AddRange(distinctNames)
    End Sub

    Private Sub SelectFontName(ByVal fontName As String)
        ' A blank name selects Arial, and a name that is not installed is appended at the end, so
        ' a saved font survives a round trip.
        Dim target = If(String.IsNullOrWhiteSpace(fontName), "Arial", fontName.Trim())
        Dim index = FindComboItemIndex(Me._cmbFont, target)
        If index < 0 Then
            Me._cmbFont.Items.Add(target)
            index = Me._cmbFont.Items.Count - 1
        End If

        Me._cmbFont.SelectedIndex = index
    End Sub

    Private Shared Function FindComboItemIndex(ByVal combo As ComboBox, ByVal value As String) As Integer
        For index = 0 To combo.Items.Count - 1
            ' Items are compared as text, ignoring case under the current culture.
            If String.Equals(Convert.ToString(combo.Items(index), CultureInfo.CurrentCulture), value, StringComparison.CurrentCultureIgnoreCase) Then
                Return index
            End If
        Next

        Return -1
    End Function

    Private Shared Sub SelectComboItem(ByVal combo As ComboBox, ByVal value As Object)
        If combo Is Nothing Then
            Exit Sub
        End If

        For index = 0 To combo.Items.Count - 1
            ' Shared Equals compares the boxed enum values by value, so a boxed Code128 item
            ' matches the element's Code128.
            If Equals(combo.Items(index), value) Then
                combo.SelectedIndex = index
                Exit Sub
            End If
        Next

        combo.Items.Add(value)
        combo.SelectedIndex = combo.Items.Count - 1
    End Sub

    Private Shared Sub SetNumericValue(ByVal editor As NumericUpDown, ByVal value As Decimal)
        If editor Is Nothing Then
            Exit Sub
        End If

        ' The value is clamped and then rounded to the editor's decimal places; with range 0 to 50
        ' and no decimals, 80 becomes 50 and 2.5 becomes 3.
        Dim clampedValue As Decimal = Math.Max(editor.Minimum, Math.Min(editor.Maximum, value))
        editor.Value = Math.Round(clampedValue, editor.DecimalPlaces, MidpointRounding.AwayFromZero)
    End Sub

    Private Sub btnExpressionBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _btnExpressionBrowse.Click
        Dim menu = New ContextMenuStrip()
        Me.AddExpressionMenuItem(menu, "Barcode", "{Barcode}")
        Me.AddExpressionMenuItem(menu, "Product Name", "{ProductName}")
        Me.AddExpressionMenuItem(menu, "Price", "{Price}")
        Me.AddExpressionMenuItem(menu, "Currency", "{Currency}")
        ' A new menu is built on each click, so it is disposed once closed and any item click has run.
        AddHandler menu.Closed, Sub(menuSender As Object, args As ToolStripDropDownClosedEventArgs) Me.BeginInvoke(New MethodInvoker(AddressOf menu.Dispose))
        ' The menu opens just under the button's bottom-left corner.
        menu.Show(Me._btnExpressionBrowse, New Point(0, Me._btnExpressionBrowse.Height))
    End Sub

    Private Sub AddExpressionMenuItem(ByVal menu As ContextMenuStrip, ByVal caption As String, ByVal expression As String)
        Dim item = New ToolStripMenuItem(caption & "  " & expression)
        ' Each handler captures its own expression, so clicking an item replaces the text box
        ' content with that item's placeholder.
        AddHandler item.Click, Sub(sender As Object, args As EventArgs)
                                    Me._txtValueExpression.Text = expression
                                End Sub
        menu.Items.Add(item)
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _btnOK.Click
        ' When validation fails, the dialog stays open with focus on the expression box and
        ' nothing is closed.
        If Me.ApplyToElement() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Function ApplyToElement() As Boolean
        ' The expression is stored trimmed, so surrounding spaces never reach the element.
        Dim valueExpression As String = Me._txtValueExpression.Text.Trim()
        If String.IsNullOrWhiteSpace(valueExpression) Then
            MessageBox.Show(Me, "Barcode value expression is required.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me._txtValueExpression.Focus()
            Return False
        End If

        Me._element.ValueExpression = valueExpression
        ' A combo with no selection leaves the element's current value unchanged.
        If Not Me._cmbAutoDetectMode.SelectedItem Is Nothing Then
            Me._element.AutoDetectMode = CType(Me._cmbAutoDetectMode.SelectedItem, BarcodeAutoDetectMode)
        End If

        If Not Me._cmbSymbology.SelectedItem Is Nothing Then
            Me._element.Symbology = CType(Me._cmbSymbology.SelectedItem, BarcodeType)
        End If

        If Not Me._cmbVisualStyle.SelectedItem Is Nothing Then
            Me._element.VisualStyle = CType(Me._cmbVisualStyle.SelectedItem, BarcodeVisualStyle)
        End If

        Me._element.ShowText = Me._chkShowText.Checked
        ' Convert.ToInt32 rounds a decimal to the nearest integer, with ties going to the even
        ' number, so 2.5 becomes 2.
        Me._element.QuietZonePixels = Convert.ToInt32(Me._nudQuietZone.Value)
        Me._element.AutoCheckDigit = Me._chkAutoCheckDigit.Checked
        ' With no selected item this yields an empty string, so typed text is used next, and Arial
        ' is used last.
        Dim selectedFontName As String = Convert.ToString(Me._cmbFont.SelectedItem, CultureInfo.CurrentCulture)
        If String.IsNullOrWhiteSpace(selectedFontName) Then
            selectedFontName = Me._cmbFont.Text
        End If

        Me._element.FontName = If(String.IsNullOrWhiteSpace(selectedFontName), "Arial", selectedFontName)
        Me._element.FontSize = Convert.ToSingle(Me._nudFontSize.Value)
        If Not Me._cmbRotation.SelectedItem Is Nothing Then
            Me._element.Rotation = CType(Me._cmbRotation.SelectedItem, ElementRotation)
        End If

        Return True
    End Function

End Class
End Namespace
