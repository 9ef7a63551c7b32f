' Stand-in for Microsoft SQL Server (part of SqlServerStandIn): the server's list of databases.
' Each database is one SQLite file in the data folder; catalog.txt keeps their ids and names so
' that DB_ID, DB_NAME, sys.databases and sys.master_files stay the same between runs.
Imports System.Globalization
Imports System.IO
Imports Mono.Data.Sqlite

Friend NotInheritable Class DatabaseEntry
    Public Id As Integer
    Public Name As String
    Public FileName As String
    Public Created As DateTime
    ''' <summary>Raised by ALTER DATABASE ... SET SINGLE_USER and DROP DATABASE: open connections let go of the file.</summary>
    Public Generation As Integer
    Public Dropped As Boolean
End Class

Friend NotInheritable Class DatabaseCatalog
    Private Shared ReadOnly SystemNames As String() = {"master", "tempdb", "model", "msdb"}
    Private ReadOnly _folder As String
    Private ReadOnly _entries As New List(Of DatabaseEntry)
    Private ReadOnly _lock As New Object()

    ''' <summary>The one catalog of this server process; the SQLite functions DB_ID and DB_NAME read it.</summary>
    Public Shared Current As DatabaseCatalog

    Public Sub New(folder As String)
        _folder = Path.GetFullPath(folder)
        Directory.CreateDirectory(_folder)
        Dim listFile = Path.Combine(_folder, "catalog.txt")
        If File.Exists(listFile) Then
            For Each line In File.ReadAllLines(listFile)
                Dim parts = line.Split(ControlChars.Tab)
                If parts.Length < 4 Then Continue For
                _entries.Add(New DatabaseEntry With {
                    .Id = Integer.Parse(parts(0), CultureInfo.InvariantCulture), .Name = parts(1), .FileName = parts(2),
                    .Created = DateTime.Parse(parts(3), CultureInfo.InvariantCulture)})
            Next
        End If
        For i = 0 To SystemNames.Length - 1
            If Find(SystemNames(i)) Is Nothing Then
                _entries.Add(New DatabaseEntry With {.Id = i + 1, .Name = SystemNames(i), .FileName = SystemNames(i) & ".sqlite", .Created = DateTime.Now})
            End If
        Next
        Save()
    End Sub

    Public Function Find(name As String) As DatabaseEntry
        SyncLock _lock
            Return _entries.FirstOrDefault(Function(e) String.Equals(e.Name, name, StringComparison.OrdinalIgnoreCase))
        End SyncLock
    End Function

    Public Function FindById(id As Long) As DatabaseEntry
        SyncLock _lock
            Return _entries.FirstOrDefault(Function(e) e.Id = id)
        End SyncLock
    End Function

    Public Function Snapshot() As List(Of DatabaseEntry)
        SyncLock _lock
            Return _entries.OrderBy(Function(e) e.Id).ToList()
        End SyncLock
    End Function

    Public Function PathOf(entry As DatabaseEntry) As String
        Return Path.Combine(_folder, entry.FileName)
    End Function

    Public Function Create(name As String) As DatabaseEntry
        SyncLock _lock
            If Find(name) IsNot Nothing Then
                Throw New SqlServerError(1801, 16, "Database '" & name & "' already exists. Choose a different database name.")
            End If
            Dim safe = New String(name.Select(Function(c) If(Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "-"c, c, "_"c)).ToArray())
            Dim entry As New DatabaseEntry With {
                .Id = Math.Max(5, _entries.Max(Function(e) e.Id) + 1), .Name = name, .Created = DateTime.Now,
                .FileName = safe & "_" & (_entries.Max(Function(e) e.Id) + 1).ToString(CultureInfo.InvariantCulture) & ".sqlite"}
            DeleteFiles(entry)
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
            entry.Generation += 1
            _entries.Remove(entry)
            Save()
            DeleteFiles(entry)
        End SyncLock
    End Sub

    Private Sub DeleteFiles(entry As DatabaseEntry)
        For Each suffix In {"", "-journal", "-wal", "-shm"}
            Dim file = PathOf(entry) & suffix
            If IO.File.Exists(file) Then IO.File.Delete(file)
        Next
    End Sub

    Private Sub Save()
        File.WriteAllLines(Path.Combine(_folder, "catalog.txt"), _entries.Select(Function(e) String.Join(ControlChars.Tab,
            e.Id.ToString(CultureInfo.InvariantCulture), e.Name, e.FileName, e.Created.ToString("o", CultureInfo.InvariantCulture))))
    End Sub
End Class

<SqliteFunction(Name:="tsql_db_id", Arguments:=1, FuncType:=FunctionType.Scalar)>
Friend NotInheritable Class DbIdFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If args(0) Is Nothing OrElse TypeOf args(0) Is DBNull Then Return DBNull.Value
        Dim entry = DatabaseCatalog.Current.Find(Convert.ToString(args(0), CultureInfo.InvariantCulture))
        Return If(entry Is Nothing, CObj(DBNull.Value), CLng(entry.Id))
    End Function
End Class

<SqliteFunction(Name:="tsql_db_name", Arguments:=1, FuncType:=FunctionType.Scalar)>
Friend NotInheritable Class DbNameFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If args(0) Is Nothing OrElse TypeOf args(0) Is DBNull Then Return DBNull.Value
        Dim entry = DatabaseCatalog.Current.FindById(Convert.ToInt64(args(0), CultureInfo.InvariantCulture))
        Return If(entry Is Nothing, CObj(DBNull.Value), entry.Name)
    End Function
End Class

<SqliteFunction(Name:="newid", Arguments:=0, FuncType:=FunctionType.Scalar)>
Friend NotInheritable Class NewIdFunction
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        Return Guid.NewGuid().ToString("D")
    End Function
End Class
