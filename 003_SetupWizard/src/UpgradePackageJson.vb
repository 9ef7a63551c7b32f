Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Json

''' <summary>
''' manifest.json of a package folder: its version and its SQL scripts, run in the listed order.
''' For example {"PackageVersion":"1.0.0.1","Scripts":[{"ScriptType":"Table","File":"001_items.sql"}]}.
''' </summary>
<DataContract>
Public Class UpgradePackageManifest
    <DataMember> Public Property PackageVersion As String
    <DataMember> Public Property Scripts As List(Of UpgradePackageScript)
End Class

<DataContract>
Public Class UpgradePackageScript
    ''' <summary>
    ''' What the script creates or changes (Table, View, StoredProcedure, Query, Data).
    ''' </summary>
    <DataMember> Public Property ScriptType As String
    ''' <summary>
    ''' The script file, relative to the manifest's folder.
    ''' </summary>
    <DataMember> Public Property File As String
End Class

Public NotInheritable Class UpgradePackageJson
    Private Sub New()
    End Sub

    Public Shared Function LoadManifest(path As String) As UpgradePackageManifest
        Dim serializer As New DataContractJsonSerializer(GetType(UpgradePackageManifest))
        Using stream As New FileStream(path, FileMode.Open, FileAccess.Read)
            Dim manifest = CType(serializer.ReadObject(stream), UpgradePackageManifest)
            If manifest.Scripts Is Nothing Then manifest.Scripts = New List(Of UpgradePackageScript)
            Return manifest
        End Using
    End Function
End Class
