Imports System.Globalization
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Data.SqlServer
Imports BarcodeTemplate.Data.SqlServer.Models
Imports BarcodeTemplate.Designer.WinForms.Services

Namespace Forms
''' <summary>
''' The SQL template browser: lists the company's templates, opens the one the user picks as
''' SelectedTemplate, and saves the designer's current template. The connection string and
''' company code come from DesignerSettings, or from the ERP's saved SolviLor connection.
''' </summary>
Public Class FrmTemplateList
    Inherits Form

    ''' <summary>
    ''' The designer's template as handed in; only SaveCurrentTemplate reads it, and the form never
    ''' replaces it, so saving writes exactly what the designer is editing.
    ''' </summary>
    Private ReadOnly _currentTemplate As LabelTemplate

    ''' <summary>
    ''' Set only by OpenSelectedTemplate, which closes with DialogResult.OK only when Load returned
    ''' a template; a caller should read it only after an OK result.
    ''' </summary>
    Public Property SelectedTemplate As LabelTemplate
    ''' <summary>
    ''' True once the current template was saved here, so the designer can mark it clean.
    ''' </summary>
    Public Property CurrentTemplateSaved As Boolean

    ''' <summary>
    ''' The constructor fills the form but does not query SQL; the first list load waits for the
    ''' Shown event, so construction does not touch the database.
    ''' </summary>
    Public Sub New(currentTemplate As LabelTemplate)
        InitializeComponent()
        _currentTemplate = currentTemplate

        ' The combo holds the enum values themselves, in declaration order, so SelectedItem can be
        ' cast straight back to PrinterMode when saving.
        For Each value In [Enum].GetValues(GetType(PrinterMode))
            _cmbPrinterMode.Items.Add(CType(value, PrinterMode))
        Next
        ' The first enum value is the save mode until a list row is picked; selecting a row then
        ' copies that record's mode here.
        _cmbPrinterMode.SelectedIndex = 0

        Dim settings As DesignerSettings = DesignerSettings.Load()
        _txtConnection.Text = settings.SqlConnectionString
        _txtCompanyCode.Text = settings.CompanyCode
        ' The saved connection is tried only when DesignerSettings gives a blank connection
        ' string, so a stored setting always wins.
        If String.IsNullOrWhiteSpace(_txtConnection.Text) Then LoadSolviLorConnection()
        UpdateButtons()
    End Sub

    Private Sub FrmTemplateList_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Passing False keeps this automatic first load quiet: a failure shows only in the status
        ' line, with no message box.
        If Not String.IsNullOrWhiteSpace(_txtConnection.Text) Then RefreshTemplates(False)
    End Sub

    Private Sub LoadSolviLorConnection()
        Dim connectionString As String = ""
        Dim displayName As String = ""
        Dim errorMessage As String = ""
        ' The adapter fills the three ByRef strings; on failure only errorMessage is used, and the
        ' connection box keeps its old text.
        If SolviLorConnectionAdapter.TryLoadSavedConnection(connectionString, displayName, errorMessage) Then
            _txtConnection.Text = connectionString
            _lblStatus.Text = "Using " & displayName
        Else
            _lblStatus.Text = errorMessage
        End If
    End Sub

    ''' <summary>
    ''' A new repository and connection factory are built on every call from the trimmed text box,
    ''' so edits to the connection text take effect on the next list, open or save.
    ''' </summary>
    Private Function CreateRepository() As TemplateRepository
        Return New TemplateRepository(New ConnectionFactory(_txtConnection.Text.Trim()), Nothing)
    End Function

    ''' <summary>
    ''' Lists the company's templates. A connection that works is kept in DesignerSettings; a
    ''' failure is shown in the status line, and in a message box when the user asked for it.
    ''' </summary>
    Private Sub RefreshTemplates(showErrorBox As Boolean)
        ' Clearing happens before the query, so a failed listing leaves an empty list and, through
        ' the Finally block, a disabled Open button.
        _lstTemplates.Items.Clear()
        Try
            Cursor = Cursors.WaitCursor
            For Each record As TemplateRecord In CreateRepository().List(_txtCompanyCode.Text)
                Dim item As New ListViewItem(record.TemplateCode)
                item.SubItems.Add(record.TemplateNameEn)
                item.SubItems.Add(record.TemplateNameAr)
                item.SubItems.Add(record.PrinterMode.ToString())
                item.SubItems.Add(record.UpdatedAt.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture))
                ' The record rides in Tag so SelectedRecord can recover company and template codes
                ' without re-reading the columns.
                item.Tag = record
                _lstTemplates.Items.Add(item)
            Next
            ' Settings are written only after the whole list loaded without an exception, so a
            ' connection or company code that fails is never stored.
            DesignerSettings.Save(New DesignerSettings() With {.SqlConnectionString = _txtConnection.Text.Trim(), .CompanyCode = _txtCompanyCode.Text.Trim()})
            _lblStatus.Text = _lstTemplates.Items.Count.ToString(CultureInfo.InvariantCulture) & " template(s) for company '" & _txtCompanyCode.Text.Trim() & "'."
        Catch ex As Exception
            ShowError("Template list failed: " & ex.Message, showErrorBox)
        Finally
            Cursor = Cursors.Default
            UpdateButtons()
        End Try
    End Sub

    Private Sub ShowError(message As String, showErrorBox As Boolean)
        _lblStatus.Text = message
        If showErrorBox Then MessageBox.Show(Me, message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Returns Nothing when no row is selected or the row's Tag is not a TemplateRecord; with
    ''' several rows selected, only the first counts.
    ''' </summary>
    Private Function SelectedRecord() As TemplateRecord
        If _lstTemplates.SelectedItems.Count = 0 Then Return Nothing
        Return TryCast(_lstTemplates.SelectedItems(0).Tag, TemplateRecord)
    End Function

    Private Sub UpdateButtons()
        _btnOpen.Enabled = SelectedRecord() IsNot Nothing
    End Sub

    ''' <summary>
    ''' The load uses the company code stored in the record, not the text box, so editing the
    ''' company field after listing does not change which template opens.
    ''' </summary>
    Private Sub OpenSelectedTemplate()
        Dim record As TemplateRecord = SelectedRecord()
        If record Is Nothing Then Return
        Try
            SelectedTemplate = CreateRepository().Load(record.CompanyCode, record.TemplateCode)
            ' A missing template leaves the dialog open with an error box, and SelectedTemplate is
            ' left as Nothing.
            If SelectedTemplate Is Nothing Then
                ShowError("Template '" & record.TemplateCode & "' no longer exists.", True)
                Return
            End If
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            ShowError("Template could not be opened: " & ex.Message, True)
        End Try
    End Sub

    Private Sub SaveCurrentTemplate()
        ' Saving is refused before any SQL work when the template code is blank or whitespace.
        If String.IsNullOrWhiteSpace(_currentTemplate.TemplateCode) Then
            ShowError("The current template has no template code. Set it in Template Settings first.", True)
            Return
        End If
        Try
            CreateRepository().Save(_txtCompanyCode.Text, _currentTemplate, CType(_cmbPrinterMode.SelectedItem, PrinterMode))
            ' The flag is set before the list is refreshed. RefreshTemplates handles its own
            ' errors with a box, so a failed refresh still counts as saved, and the status line is
            ' then overwritten with the saved message.
            CurrentTemplateSaved = True
            RefreshTemplates(True)
            _lblStatus.Text = "Saved template '" & _currentTemplate.TemplateCode & "' for company '" & _txtCompanyCode.Text.Trim() & "'."
        Catch ex As Exception
            ShowError("Template could not be saved: " & ex.Message, True)
        End Try
    End Sub

    Private Sub btnUseSolviLor_Click(sender As Object, e As EventArgs) Handles _btnUseSolviLor.Click
        LoadSolviLorConnection()
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles _btnRefresh.Click
        RefreshTemplates(True)
    End Sub

    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles _btnOpen.Click
        OpenSelectedTemplate()
    End Sub

    Private Sub lstTemplates_DoubleClick(sender As Object, e As EventArgs) Handles _lstTemplates.DoubleClick
        OpenSelectedTemplate()
    End Sub

    Private Sub lstTemplates_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _lstTemplates.SelectedIndexChanged
        Dim record As TemplateRecord = SelectedRecord()
        ' Saving back keeps the printer mode of the template picked in the list.
        If record IsNot Nothing Then _cmbPrinterMode.SelectedItem = record.PrinterMode
        UpdateButtons()
    End Sub

    Private Sub btnSaveCurrent_Click(sender As Object, e As EventArgs) Handles _btnSaveCurrent.Click
        SaveCurrentTemplate()
    End Sub
End Class
End Namespace
