' Stand-in for Microsoft SQL Server (part of SqlServerStandIn): the server's list of databases.
' Each database is one SQLite file in the data folder; catalog.txt keeps their ids and names so
' that DB_ID, DB_NAME, sys.databases and sys.master_files stay the same between runs.
Imports System.Globalization
Imports System.IO
Imports Mono.Data.Sqlite

Friend NotInheritable Class DatabaseEntry
    Public Id As Integer
    Public Name As String
    ''' <summary>Set by DROP DATABASE: connections still on it get error 911.</summary>
    Public Dropped As Boolean
End Class

Friend NotInheritable Class DatabaseCatalog
    Private Shared ReadOnly SystemNames As String() = {"master", "tempdb", "model", "msdb"}
    Private ReadOnly _folder As String
    Private ReadOnly _entries As New List(Of DatabaseEntry)
    Private ReadOnly _lock As New Object()

    ''' <summary>The one catalog of this server process; the SQLite function behind DB_ID and DB_NAME reads it.</summary>
    Public Shared Current As DatabaseCatalog

    Public Sub New(folder As String)
        _folder = Path.GetFullPath(folder)
        Directory.CreateDirectory(_folder)
        Dim listFile = Path.Combine(_folder, "catalog.txt")
        If File.Exists(listFile) Then
            For Each line In File.ReadAllLines(listFile)
                Dim parts = line.Split(ControlChars.Tab)
                _entries.Add(New DatabaseEntry With {.Id = Integer.Parse(parts(0), CultureInfo.InvariantCulture), .Name = parts(1)})
            Next
        End If
        For i = 0 To SystemNames.Length - 1
            If Find(SystemNames(i)) Is Nothing Then _entries.Add(New DatabaseEntry With {.Id = i + 1, .Name = SystemNames(i)})
        Next
        Save()
    End Sub

    Public Function Find(name As String) As DatabaseEntry
        SyncLock _lock
            Return _entries.FirstOrDefault(Function(e) String.Equals(e.Name, name, StringComparison.OrdinalIgnoreCase))
        End SyncLock
    End Function

    Public Function Snapshot() As List(Of DatabaseEntry)
        SyncLock _lock
            Return _entries.OrderBy(Function(e) e.Id).ToList()
        End SyncLock
    End Function

    ''' <summary>The database's file: its name made safe for a file name, and its id.</summary>
    Public Function PathOf(entry As DatabaseEntry) As String
        Dim safe = New String(entry.Name.Select(Function(c) If(Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "-"c, c, "_"c)).ToArray())
        Return Path.Combine(_folder, safe & "_" & entry.Id.ToString(CultureInfo.InvariantCulture) & ".sqlite")
    End Function

    Public Function Create(name As String) As DatabaseEntry
        SyncLock _lock
            If Find(name) IsNot Nothing Then
                Throw New SqlServerError(1801, 16, "Database '" & name & "' already exists. Choose a different database name.")
            End If
            Dim entry As New DatabaseEntry With {.Id = _entries.Max(Function(e) e.Id) + 1, .Name = name}
            SqliteConnection.CreateFile(PathOf(entry))
            _entries.Add(entry)
            Save()
            Return entry
        End SyncLock
    End Function

    Public Sub Drop(name As String)
        SyncLock _lock
            Dim entry = Find(name)
            If entry Is Nothing OrElse entry.Id <= SystemNames.Length Then
                Throw New SqlServerError(3701, 11, "Cannot drop the database '" & name & "', because it does not exist or you do not have permission.")
            End If
            entry.Dropped = True
            _entries.Remove(entry)
            Save()
            File.Delete(PathOf(entry))
            File.Delete(PathOf(entry) & "-journal")
        End SyncLock
    End Sub

    Private Sub Save()
        File.WriteAllLines(Path.Combine(_folder, "catalog.txt"), _entries.Select(Function(e) e.Id.ToString(CultureInfo.InvariantCulture) & ControlChars.Tab & e.Name))
    End Sub
End Class

''' <summary>DB_ID(name) and DB_NAME(id), which SqliteTranslator writes as tsql_database('DB_ID', name) and tsql_database('DB_NAME', id).</summary>
<SqliteFunction(Name:="tsql_database", Arguments:=2, FuncType:=FunctionType.Scalar)>
Friend NotInheritable Class DatabaseFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If TypeOf args(1) Is DBNull Then Return DBNull.Value
        Dim key = Convert.ToString(args(1), CultureInfo.InvariantCulture)
        Dim byId = CStr(args(0)) = "DB_NAME"
        Dim entry = DatabaseCatalog.Current.Snapshot().FirstOrDefault(Function(e) If(byId, e.Id.ToString(CultureInfo.InvariantCulture) = key, String.Equals(e.Name, key, StringComparison.OrdinalIgnoreCase)))
        If entry Is Nothing Then Return DBNull.Value
        Return If(byId, CObj(entry.Name), CLng(entry.Id))
    End Function
End Class
