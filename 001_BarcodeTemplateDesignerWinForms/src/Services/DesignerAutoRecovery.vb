' Keeps timestamped XML copies of label templates under the local application data folder, with
' automatic snapshots in an AutoRecovery subfolder and manual or pre-save copies in a Backups
' subfolder. Each save builds a sanitized, collision-free file name, writes the serialized
' template, then prunes that folder to its newest files by last-write time. Listing scans both
' folders and deserializes each file to fill in code and name, returning entries newest first.
' RecoverySnapshot carries one listed file's path and metadata back into LoadTemplate or
' DeleteSnapshot.
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports BarcodeTemplate.Core.Models
Imports BarcodeTemplate.Core.Serialization

Namespace Services

''' <summary>
''' Describes one snapshot file as found by AddSnapshotsFromFolder; TemplateCode and TemplateName
''' stay empty when the file could not be deserialized.
''' </summary>
Public Class RecoverySnapshot
    Public Property FilePath As String = ""
    Public Property DisplayName As String = ""
    Public Property TemplateCode As String = ""
    Public Property TemplateName As String = ""
    Public Property SourceFile As String = ""
    ''' <summary>
    ''' Holds the folder label ("Auto save" or "Backup"), not the kind prefix written into the file
    ''' name.
    ''' </summary>
    Public Property SnapshotKind As String = ""
    Public Property LastWriteTime As DateTime
    Public Property SizeBytes As Long
End Class

Public Module DesignerAutoRecovery

    Private Const ProductFolderName As String = "BarcodeTemplateSuite"
    Private Const AutoSaveFolderName As String = "AutoRecovery"
    Private Const BackupFolderName As String = "Backups"
    ''' <summary>
    ''' Retention caps applied by PruneOldSnapshots after each write to the matching folder; .xml
    ''' files beyond the newest 80 or 120 are deleted.
    ''' </summary>
    Private Const MaxAutoSaveFiles As Integer = 80
    Private Const MaxBackupFiles As Integer = 120

    ''' <summary>
    ''' Creating the folder on every call lets callers write into it without checking first.
    ''' </summary>
    Public Function RootFolder() As String
        Dim root As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), ProductFolderName)
        Directory.CreateDirectory(root)
        Return root
    End Function

    Public Function AutoSaveFolder() As String
        Return EnsureFolder(Path.Combine(RootFolder(), AutoSaveFolderName))
    End Function

    Public Function BackupFolder() As String
        Return EnsureFolder(Path.Combine(RootFolder(), BackupFolderName))
    End Function

    ''' <summary>
    ''' Reads and deserializes every snapshot in both folders, so the cost grows with their
    ''' contents.
    ''' </summary>
    Public Function HasRecoverableSnapshots() As Boolean
        Return ListSnapshots().Count > 0
    End Function

    ''' <summary>
    ''' The file just written has the newest write time, so the pruning that follows keeps it.
    ''' </summary>
    Public Function SaveAutoSnapshot(template As LabelTemplate, serializer As XmlTemplateSerializer, sourceFileName As String) As String
        Dim savedPath As String = SaveSnapshot(template, serializer, sourceFileName, AutoSaveFolder(), "autosave")
        PruneOldSnapshots(AutoSaveFolder(), MaxAutoSaveFiles)
        Return savedPath
    End Function

    Public Function SaveManualSnapshot(template As LabelTemplate, serializer As XmlTemplateSerializer, sourceFileName As String, snapshotKind As String) As String
        ' A blank kind falls back to "manual"; otherwise it is trimmed, e.g. " pre-import "
        ' becomes "pre-import", which SanitizeFileName then turns into the file name prefix.
        Dim kind As String = If(String.IsNullOrWhiteSpace(snapshotKind), "manual", snapshotKind.Trim())
        Dim savedPath As String = SaveSnapshot(template, serializer, sourceFileName, BackupFolder(), kind)
        PruneOldSnapshots(BackupFolder(), MaxBackupFiles)
        Return savedPath
    End Function

    ''' <summary>
    ''' Does nothing for a blank name or a missing file; otherwise copies it into Backups as
    ''' &lt;base&gt;_yyyyMMdd_HHmmss_before-save.xml, and File.Copy without overwrite relies on
    ''' MakeUniquePath to pick a free name.
    ''' </summary>
    Public Sub BackupExistingTemplateFile(fileName As String)
        If String.IsNullOrWhiteSpace(fileName) OrElse Not File.Exists(fileName) Then
            Return
        End If

        Dim baseName As String = SanitizeFileName(Path.GetFileNameWithoutExtension(fileName))
        Dim backupName As String = String.Format(CultureInfo.InvariantCulture, "{0}_{1:yyyyMMdd_HHmmss}_before-save.xml", baseName, DateTime.Now)
        Dim backupPath As String = MakeUniquePath(Path.Combine(BackupFolder(), backupName))
        File.Copy(fileName, backupPath, False)
        PruneOldSnapshots(BackupFolder(), MaxBackupFiles)
    End Sub

    Public Function ListSnapshots() As List(Of RecoverySnapshot)
        Dim items As New List(Of RecoverySnapshot)()
        AddSnapshotsFromFolder(items, AutoSaveFolder(), "Auto save")
        AddSnapshotsFromFolder(items, BackupFolder(), "Backup")
        ' Sorting by local LastWriteTime across both folders interleaves auto saves and backups.
        Return items.OrderByDescending(Function(item) item.LastWriteTime).ToList()
    End Function

    ''' <summary>
    ''' Unlike listing, read and deserialization errors here propagate to the caller.
    ''' </summary>
    Public Function LoadTemplate(snapshot As RecoverySnapshot, serializer As XmlTemplateSerializer) As LabelTemplate
        If snapshot Is Nothing Then
            Throw New ArgumentNullException(NameOf(snapshot))
        End If

        If serializer Is Nothing Then
            Throw New ArgumentNullException(NameOf(serializer))
        End If

        Return serializer.Deserialize(File.ReadAllText(snapshot.FilePath))
    End Function

    ''' <summary>
    ''' Null snapshots, blank paths and files already gone are ignored.
    ''' </summary>
    Public Sub DeleteSnapshot(snapshot As RecoverySnapshot)
        If snapshot IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(snapshot.FilePath) AndAlso File.Exists(snapshot.FilePath) Then
            File.Delete(snapshot.FilePath)
        End If
    End Sub

    Public Sub OpenRecoveryFolder()
        Dim root As String = RootFolder()
        Directory.CreateDirectory(root)
        System.Diagnostics.Process.Start(root)
    End Sub

    ''' <summary>
    ''' Arguments are validated before any disk work, and the folder is created again in case it was
    ''' removed after its path was resolved.
    ''' </summary>
    Private Function SaveSnapshot(template As LabelTemplate, serializer As XmlTemplateSerializer, sourceFileName As String, folder As String, snapshotKind As String) As String
        If template Is Nothing Then
            Throw New ArgumentNullException(NameOf(template))
        End If

        If serializer Is Nothing Then
            Throw New ArgumentNullException(NameOf(serializer))
        End If

        Directory.CreateDirectory(folder)

        Dim code As String = SafeTemplateCode(template, sourceFileName)
        Dim sourcePart As String = "unsaved"
        If Not String.IsNullOrWhiteSpace(sourceFileName) Then
            sourcePart = SanitizeFileName(Path.GetFileNameWithoutExtension(sourceFileName))
        End If

        ' E.g. kind "autosave", TemplateCode "LBL 01" and source "C:\Work\shelf tag.xml" give
        ' sourcePart "shelf_tag", then "autosave_LBL_01_shelf_tag_yyyyMMdd_HHmmss.xml"; an unsaved
        ' template uses "unsaved" as the source part.
        Dim fileName As String = String.Format(CultureInfo.InvariantCulture, "{0}_{1}_{2:yyyyMMdd_HHmmss}.xml", SanitizeFileName(snapshotKind), SanitizeFileName(code & "_" & sourcePart), DateTime.Now)
        Dim snapshotPath As String = MakeUniquePath(Path.Combine(folder, fileName))

        ' Serialize runs before the file is opened, so if it throws, nothing is written and the
        ' exception reaches the caller.
        File.WriteAllText(snapshotPath, serializer.Serialize(template))
        Return snapshotPath
    End Function

    ''' <summary>
    ''' One serializer is created per folder, and each file is read in full only to extract its code
    ''' and name.
    ''' </summary>
    Private Sub AddSnapshotsFromFolder(items As List(Of RecoverySnapshot), folder As String, kind As String)
        If items Is Nothing OrElse String.IsNullOrWhiteSpace(folder) OrElse Not Directory.Exists(folder) Then
            Return
        End If

        Dim serializer As New XmlTemplateSerializer()

        For Each filePath As String In Directory.GetFiles(folder, "*.xml")
            Try
                ' The outer catch skips a file whose metadata or read fails, e.g. one deleted
                ' between GetFiles and this point.
                Dim info As New FileInfo(filePath)
                Dim template As LabelTemplate = Nothing

                ' Parse failures are caught separately so a corrupt or foreign XML file still
                ' appears in the list with empty code and name.
                Try
                    template = serializer.Deserialize(File.ReadAllText(filePath))
                Catch
                    template = Nothing
                End Try

                Dim code As String = ""
                Dim name As String = ""
                If template IsNot Nothing Then
                    code = If(template.TemplateCode, "")
                    ' Prefers TemplateNameEn unless it is blank, then TemplateNameAr, then an
                    ' empty string.
                    name = If(String.IsNullOrWhiteSpace(template.TemplateNameEn), If(template.TemplateNameAr, ""), template.TemplateNameEn)
                End If

                items.Add(New RecoverySnapshot() With {
                    .FilePath = filePath,
                    .DisplayName = Path.GetFileName(filePath),
                    .TemplateCode = code,
                    .TemplateName = name,
                    .SourceFile = SourceFromFileName(filePath),
                    .SnapshotKind = kind,
                    .LastWriteTime = info.LastWriteTime,
                    .SizeBytes = info.Length
                })
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Only reformats the stored file name, e.g. "autosave_LBL_01_shelf_tag_&lt;stamp&gt;.xml"
    ''' reads as "autosave LBL 01 shelf tag &lt;stamp&gt;".
    ''' </summary>
    Private Function SourceFromFileName(fileName As String) As String
        If String.IsNullOrWhiteSpace(fileName) Then Return ""
        Dim baseName As String = Path.GetFileNameWithoutExtension(fileName)
        If String.IsNullOrWhiteSpace(baseName) Then Return ""
        Return baseName.Replace("_", " ")
    End Function

    ''' <summary>
    ''' Falls back from the trimmed TemplateCode to the source file's base name, then to "Untitled".
    ''' </summary>
    Private Function SafeTemplateCode(template As LabelTemplate, sourceFileName As String) As String
        If template IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(template.TemplateCode) Then
            Return template.TemplateCode.Trim()
        End If
        If Not String.IsNullOrWhiteSpace(sourceFileName) Then
            Return Path.GetFileNameWithoutExtension(sourceFileName)
        End If
        Return "Untitled"
    End Function

    ''' <summary>
    ''' Appends _2, _3 and so on before the extension until a free name is found: if x.xml exists it
    ''' tries x_2.xml, and if that exists too, x_3.xml.
    ''' </summary>
    Private Function MakeUniquePath(candidatePath As String) As String
        If String.IsNullOrWhiteSpace(candidatePath) OrElse Not File.Exists(candidatePath) Then
            Return candidatePath
        End If

        Dim folder As String = Path.GetDirectoryName(candidatePath)
        Dim nameOnly As String = Path.GetFileNameWithoutExtension(candidatePath)
        Dim ext As String = Path.GetExtension(candidatePath)
        Dim index As Integer = 2
        Dim uniquePath As String = Path.Combine(folder, nameOnly & "_" & index.ToString(CultureInfo.InvariantCulture) & ext)

        While File.Exists(uniquePath)
            index += 1
            uniquePath = Path.Combine(folder, nameOnly & "_" & index.ToString(CultureInfo.InvariantCulture) & ext)
        End While

        Return uniquePath
    End Function

    ''' <summary>
    ''' Blank input becomes "template"; otherwise invalid file-name characters and spaces become
    ''' underscores and the result is cut to 90 characters, e.g. " A/B  C " trims to "A/B  C",
    ''' becomes "A_B__C" and collapses to "A_B_C".
    ''' </summary>
    Private Function SanitizeFileName(value As String) As String
        Dim result As String = If(String.IsNullOrWhiteSpace(value), "template", value.Trim())

        For Each ch As Char In Path.GetInvalidFileNameChars()
            result = result.Replace(ch, "_"c)
        Next

        result = result.Replace(" "c, "_"c)

        ' A single Replace pass turns "____" into "__", so it repeats until no double underscore
        ' is left.
        While result.Contains("__")
            result = result.Replace("__", "_")
        End While

        If result.Length > 90 Then
            result = result.Substring(0, 90)
        End If

        Return result
    End Function

    Private Function EnsureFolder(folder As String) As String
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' Orders by UTC last-write time, newest first, and deletes everything after the first
    ''' maxFiles; a file that cannot be deleted, such as a locked one, is left without stopping the
    ''' save. Before-save copies share the Backups cap with manual snapshots.
    ''' </summary>
    Private Sub PruneOldSnapshots(folder As String, maxFiles As Integer)
        If String.IsNullOrWhiteSpace(folder) OrElse maxFiles <= 0 OrElse Not Directory.Exists(folder) Then
            Return
        End If

        Dim files As List(Of FileInfo) = Directory.GetFiles(folder, "*.xml").
            Select(Function(filePath) New FileInfo(filePath)).
            OrderByDescending(Function(info) info.LastWriteTimeUtc).
            ToList()

        For Each info As FileInfo In files.Skip(maxFiles)
            Try
                info.Delete()
            Catch
            End Try
        Next
    End Sub

End Module

End Namespace
