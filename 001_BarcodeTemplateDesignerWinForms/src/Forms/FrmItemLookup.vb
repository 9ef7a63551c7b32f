Imports System.Globalization
Imports BarcodeTemplate.Core.Data
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Rendering
Imports BarcodeTemplate.Data.SqlServer
Imports BarcodeTemplate.Designer.WinForms.Services

Namespace Forms
''' <summary>
''' Searches the ERP items by barcode, item code or name, on the connection and company code the
''' template browser keeps in DesignerSettings (or the ERP's saved SolviLor connection), previews
''' the template with the selected item and returns it as SelectedData.
''' </summary>
Public Class FrmItemLookup
    Inherits Form

    Private ReadOnly _template As LabelTemplate
    Private ReadOnly _renderer As ILabelRenderer = New BitmapLabelRenderer()
    Private ReadOnly _connectionString As String = ""
    Private ReadOnly _companyCode As String = ""

    Public Property SelectedData As LabelData

    ''' <summary>
    ''' The search box starts with currentData.Barcode, but no search runs here, so the list starts
    ''' empty and Select stays disabled until Search is clicked.
    ''' </summary>
    Public Sub New(template As LabelTemplate, currentData As LabelData)
        InitializeComponent()
        _template = template

        Dim settings As DesignerSettings = DesignerSettings.Load()
        _connectionString = settings.SqlConnectionString
        _companyCode = settings.CompanyCode
        ' Only a blank connection string from the settings falls back to the ERP's saved
        ' connection. The status label then shows which connection is used, or why there is none.
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Dim displayName As String = ""
            Dim errorMessage As String = ""
            If SolviLorConnectionAdapter.TryLoadSavedConnection(_connectionString, displayName, errorMessage) Then
                _lblStatus.Text = "Using " & displayName
            Else
                _lblStatus.Text = "No SQL connection is set. Set one in Templates. " & errorMessage
            End If
        End If

        _txtSearch.Text = currentData.Barcode
        UpdateButtons()
    End Sub

    ''' <summary>
    ''' The list is cleared before the query, so a failed search leaves it empty. A new repository
    ''' is built on each search, using the company code and the search text as typed.
    ''' </summary>
    Private Sub SearchItems()
        _lstItems.Items.Clear()
        Try
            Cursor = Cursors.WaitCursor
            Dim repository As New ItemLookupRepository(New ConnectionFactory(_connectionString))
            For Each data As LabelData In repository.Search(_companyCode, _txtSearch.Text)
                Dim item As New ListViewItem(data.Barcode)
                item.SubItems.Add(data.ItemCode)
                item.SubItems.Add(data.ProductName)
                item.SubItems.Add(data.ProductNameAr)
                ' The price is shown with three decimals in the invariant culture, so 2.5 appears
                ' as "2.500".
                item.SubItems.Add(data.Price.ToString("0.000", CultureInfo.InvariantCulture))
                item.SubItems.Add(data.Currency)
                item.Tag = data
                _lstItems.Items.Add(item)
            Next
            _lblStatus.Text = _lstItems.Items.Count.ToString(CultureInfo.InvariantCulture) & " item(s) found."
            ' Selecting the first row raises SelectedIndexChanged, which enables Select and
            ' renders its preview.
            If _lstItems.Items.Count > 0 Then _lstItems.Items(0).Selected = True
        Catch ex As Exception
            _lblStatus.Text = "Item search failed: " & ex.Message
            MessageBox.Show(Me, _lblStatus.Text, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The Finally block restores the cursor and rechecks the Select button whether the
            ' search worked or failed.
            Cursor = Cursors.Default
            UpdateButtons()
        End Try
    End Sub

    ''' <summary>
    ''' Only the first selected row counts. Its Tag holds the LabelData that SearchItems stored.
    ''' </summary>
    Private Function SelectedItemData() As LabelData
        If _lstItems.SelectedItems.Count = 0 Then Return Nothing
        Return TryCast(_lstItems.SelectedItems(0).Tag, LabelData)
    End Function

    Private Sub UpdateButtons()
        _btnSelect.Enabled = SelectedItemData() IsNot Nothing
    End Sub

    ''' <summary>
    ''' The previous image is kept until the new one is in place and only then disposed, so the
    ''' picture box never shows a disposed image. With no selection the preview is cleared.
    ''' </summary>
    Private Sub RenderPreview()
        Dim data As LabelData = SelectedItemData()
        Dim oldImage As Image = _picPreview.Image
        _picPreview.Image = If(data Is Nothing, Nothing, _renderer.Render(_template, data))
        If oldImage IsNot Nothing Then oldImage.Dispose()
    End Sub

    ''' <summary>
    ''' The Select button and a double-click both end here. Without a selection nothing happens,
    ''' SelectedData keeps its value and the dialog stays open.
    ''' </summary>
    Private Sub UseSelectedItem()
        Dim data As LabelData = SelectedItemData()
        If data Is Nothing Then Return
        SelectedData = data
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles _btnSearch.Click
        SearchItems()
    End Sub

    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles _btnSelect.Click
        UseSelectedItem()
    End Sub

    Private Sub lstItems_DoubleClick(sender As Object, e As EventArgs) Handles _lstItems.DoubleClick
        UseSelectedItem()
    End Sub

    Private Sub lstItems_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _lstItems.SelectedIndexChanged
        UpdateButtons()
        RenderPreview()
    End Sub
End Class
End Namespace
