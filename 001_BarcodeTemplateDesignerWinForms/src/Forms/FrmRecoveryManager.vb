Imports System.Globalization
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Serialization
Imports BarcodeTemplate.Designer.WinForms.Services

Namespace Forms
''' <summary>
''' Lists the auto-recovery and backup snapshots that DesignerAutoRecovery keeps, and hands the
''' one the user restores back to the designer as SelectedTemplate.
''' </summary>
Public Class FrmRecoveryManager
    Inherits Form

    ''' <summary>
    ''' This is set only when LoadTemplate returns in RestoreSelectedSnapshot, just before the
    ''' dialog closes with OK.
    ''' </summary>
    Public Property SelectedTemplate As LabelTemplate

    Public Sub New()
        InitializeComponent()
        LoadSnapshots()
    End Sub

    ''' <summary>
    ''' The list is rebuilt from scratch here and again after every delete. Rows keep the order
    ''' ListSnapshots returns, since nothing is sorted here.
    ''' </summary>
    Private Sub LoadSnapshots()
        _lstSnapshots.Items.Clear()

        For Each snapshot As RecoverySnapshot In DesignerAutoRecovery.ListSnapshots()
            Dim item As New ListViewItem(snapshot.SnapshotKind)
            item.SubItems.Add(snapshot.TemplateCode)
            item.SubItems.Add(snapshot.TemplateName)
            item.SubItems.Add(snapshot.LastWriteTime.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture))
            ' The size is shown in KB with one decimal: 2560 bytes gives "2.5 KB".
            item.SubItems.Add((snapshot.SizeBytes / 1024D).ToString("0.0", CultureInfo.InvariantCulture) & " KB")
            item.SubItems.Add(snapshot.DisplayName)
            item.Tag = snapshot
            _lstSnapshots.Items.Add(item)
        Next

        _lblSummary.Text = _lstSnapshots.Items.Count.ToString(CultureInfo.InvariantCulture) & " snapshot(s), newest first, in " & DesignerAutoRecovery.RootFolder()
        UpdateButtons()
    End Sub

    Private Function SelectedSnapshot() As RecoverySnapshot
        If _lstSnapshots.SelectedItems.Count = 0 Then Return Nothing
        Return TryCast(_lstSnapshots.SelectedItems(0).Tag, RecoverySnapshot)
    End Function

    ''' <summary>
    ''' Restore and Delete are enabled together, only while a row holding a snapshot is selected.
    ''' </summary>
    Private Sub UpdateButtons()
        Dim hasSelection As Boolean = SelectedSnapshot() IsNot Nothing
        _btnRestore.Enabled = hasSelection
        _btnDelete.Enabled = hasSelection
    End Sub

    ''' <summary>
    ''' If LoadTemplate throws, SelectedTemplate stays unchanged and the dialog stays open after the
    ''' error message.
    ''' </summary>
    Private Sub RestoreSelectedSnapshot()
        Dim snapshot As RecoverySnapshot = SelectedSnapshot()
        If snapshot Is Nothing Then Return

        Try
            SelectedTemplate = DesignerAutoRecovery.LoadTemplate(snapshot, New XmlTemplateSerializer())
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            MessageBox.Show(Me, "The snapshot could not be restored: " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnRestore_Click(sender As Object, e As EventArgs) Handles _btnRestore.Click
        RestoreSelectedSnapshot()
    End Sub

    Private Sub lstSnapshots_DoubleClick(sender As Object, e As EventArgs) Handles _lstSnapshots.DoubleClick
        RestoreSelectedSnapshot()
    End Sub

    Private Sub lstSnapshots_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _lstSnapshots.SelectedIndexChanged
        UpdateButtons()
    End Sub

    ''' <summary>
    ''' A delete needs a Yes answer. The list is reloaded even when the delete fails, so it shows
    ''' what ListSnapshots now returns.
    ''' </summary>
    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles _btnDelete.Click
        Dim snapshot As RecoverySnapshot = SelectedSnapshot()
        If snapshot Is Nothing Then Return
        If MessageBox.Show(Me, "Delete snapshot " & snapshot.DisplayName & "?", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

        Try
            DesignerAutoRecovery.DeleteSnapshot(snapshot)
        Catch ex As Exception
            MessageBox.Show(Me, "The snapshot could not be deleted: " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        LoadSnapshots()
    End Sub

    ''' <summary>
    ''' A failure to open the folder only shows a message and leaves the dialog as it was.
    ''' </summary>
    Private Sub btnOpenFolder_Click(sender As Object, e As EventArgs) Handles _btnOpenFolder.Click
        Try
            DesignerAutoRecovery.OpenRecoveryFolder()
        Catch ex As Exception
            MessageBox.Show(Me, "The recovery folder could not be opened: " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
End Namespace
