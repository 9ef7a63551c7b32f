' Stand-in for Microsoft SQL Server (part of SqlServerStandIn): writes the TDS tokens of a server
' reply (login acknowledgement, environment changes, result sets, row counts, errors) and holds the
' SQL Server column types that results and parameters carry.
Imports System.Globalization
Imports System.IO
Imports System.Text

''' <summary>An error that goes to the client as an ERROR token, so SqlClient raises SqlException.</summary>
Friend NotInheritable Class SqlServerError
    Inherits Exception
    Public ReadOnly Number As Integer
    Public ReadOnly [Class] As Byte
    Public ReadOnly State As Byte

    Public Sub New(number As Integer, severity As Byte, message As String, Optional state As Byte = 1)
        MyBase.New(message)
        Me.Number = number
        Me.Class = severity
        Me.State = state
    End Sub
End Class

Friend Enum TdsKind
    Int
    [Decimal]
    DateTime
    NVarChar
End Enum

''' <summary>A SQL Server type as the stand-in sends it: kind plus precision/scale or length.</summary>
Friend NotInheritable Class SqlType
    Public Kind As TdsKind
    Public Precision As Byte
    Public Scale As Byte
    Public IsMax As Boolean

    Public Sub New(kind As TdsKind)
        Me.Kind = kind
    End Sub

    ''' <summary>Type from a declared type such as "DECIMAL(18,3)" or "NVARCHAR(-1)" (NVARCHAR(MAX)); Nothing when there is none.</summary>
    Public Shared Function Parse(decl As String) As SqlType
        If String.IsNullOrWhiteSpace(decl) Then Return Nothing
        Dim name = decl.Trim()
        Dim args As String() = {}
        Dim open = name.IndexOf("("c)
        If open >= 0 Then
            args = name.Substring(open + 1).TrimEnd(")"c).Split(","c)
            name = name.Substring(0, open).Trim()
        End If
        Select Case name.ToUpperInvariant()
            Case "INT", "INTEGER" : Return New SqlType(TdsKind.Int)
            Case "DECIMAL" : Return New SqlType(TdsKind.Decimal) With {.Precision = Byte.Parse(args(0), CultureInfo.InvariantCulture), .Scale = Byte.Parse(args(1), CultureInfo.InvariantCulture)}
            Case "DATETIME" : Return New SqlType(TdsKind.DateTime)
            ' Any type name not listed above, such as BIT, BIGINT or VARCHAR, is sent as nvarchar,
            ' and its values are converted to strings. SQL Server sends each column with its own
            ' declared type.
            Case Else : Return New SqlType(TdsKind.NVarChar) With {.IsMax = args.Length > 0 AndAlso args(0).Trim() = "-1"}
        End Select
    End Function

    ''' <summary>Converts a value as SQLite stores it to what this type sends; Nothing for NULL.</summary>
    Public Function Convert(value As Object) As Object
        If value Is Nothing OrElse TypeOf value Is DBNull Then Return Nothing
        Dim inv = CultureInfo.InvariantCulture
        Select Case Kind
            Case TdsKind.Int
                Return System.Convert.ToInt32(value, inv)
            Case TdsKind.Decimal
                Return Math.Round(System.Convert.ToDecimal(value, inv), Scale, MidpointRounding.AwayFromZero)
            Case TdsKind.DateTime
                If TypeOf value Is DateTime Then Return value
                Return DateTime.Parse(CStr(value), inv, DateTimeStyles.AllowWhiteSpaces)
            Case Else
                Return System.Convert.ToString(value, inv)
        End Select
    End Function
End Class

''' <summary>A result column: its name and the type it is sent with.</summary>
Friend NotInheritable Class TdsColumn
    Public Name As String
    Public Type As SqlType
End Class

Friend NotInheritable Class TdsTokenWriter
    Public Const DoneMore As UShort = &H1
    Public Const DoneError As UShort = &H2
    Public Const DoneCount As UShort = &H10
    Public Const DoneAttn As UShort = &H20
    ' SQL_Latin1_General_CP1_CI_AS, the collation of every character column and parameter.
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Private ReadOnly _ms As New MemoryStream()
    Private ReadOnly _w As New BinaryWriter(_ms, Encoding.Unicode)
    ''' <summary>True while answering an RPC: statement counts then go in DONEINPROC tokens.</summary>
    Public InProc As Boolean
    Public HadError As Boolean

    Public Function ToArray() As Byte()
        _w.Flush()
        Return _ms.ToArray()
    End Function

    Private Sub BVarChar(text As String)
        _w.Write(CByte(text.Length))
        _w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Private Sub UsVarChar(text As String)
        _w.Write(CUShort(text.Length))
        _w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Public Sub EnvChange(type As Byte, newValue As String, oldValue As String)
        _w.Write(CByte(&HE3))
        _w.Write(CUShort(3 + 2 * newValue.Length + 2 * oldValue.Length))
        _w.Write(type)
        BVarChar(newValue)
        BVarChar(oldValue)
    End Sub

    Public Sub EnvChangeBytes(type As Byte, newValue As Byte(), oldValue As Byte())
        _w.Write(CByte(&HE3))
        _w.Write(CUShort(3 + newValue.Length + oldValue.Length))
        _w.Write(type)
        _w.Write(CByte(newValue.Length))
        _w.Write(newValue)
        _w.Write(CByte(oldValue.Length))
        _w.Write(oldValue)
    End Sub

    Public Sub LoginAck()
        Const progName As String = "Microsoft SQL Server"
        _w.Write(CByte(&HAD))
        _w.Write(CUShort(1 + 4 + 1 + 2 * progName.Length + 4))
        _w.Write(CByte(1))
        _w.Write(New Byte() {&H74, &H0, &H0, &H4})
        BVarChar(progName)
        _w.Write(New Byte() {15, 0, &H7, &HD0})
    End Sub

    Public Sub Message(isError As Boolean, number As Integer, state As Byte, severity As Byte, text As String)
        Dim server = Environment.MachineName
        If isError Then HadError = True
        _w.Write(CByte(If(isError, &HAA, &HAB)))
        _w.Write(CUShort(4 + 1 + 1 + 2 + 2 * text.Length + 1 + 2 * server.Length + 1 + 4))
        _w.Write(number)
        _w.Write(state)
        _w.Write(severity)
        UsVarChar(text)
        BVarChar(server)
        BVarChar("")
        ' The line number is always 1. SQL Server reports the line of the batch where the message
        ' arose.
        _w.Write(1)
    End Sub

    Public Sub [Error](e As SqlServerError)
        Message(True, e.Number, e.State, e.Class, e.Message)
    End Sub

    ''' <summary>DONE (or DONEINPROC inside an RPC) for one statement; count &lt; 0 leaves the count out.</summary>
    Public Sub StatementDone(count As Long, curCmd As UShort)
        Done(If(InProc, CByte(&HFF), CByte(&HFD)), DoneMore Or If(count >= 0, DoneCount, 0US), curCmd, Math.Max(0, count))
    End Sub

    Public Sub Done(token As Byte, status As UShort, curCmd As UShort, count As Long)
        _w.Write(token)
        _w.Write(status)
        _w.Write(curCmd)
        _w.Write(count)
    End Sub

    Public Sub ReturnStatus(value As Integer)
        _w.Write(CByte(&H79))
        _w.Write(value)
    End Sub

    Public Sub ColMetadata(columns As List(Of TdsColumn))
        _w.Write(CByte(&H81))
        _w.Write(CUShort(columns.Count))
        For Each c In columns
            _w.Write(0)
            ' Every column is flagged nullable (bit 0 of these flags), whatever its definition.
            ' SQL Server clears that bit for NOT NULL columns.
            _w.Write(CUShort(&H9))
            TypeInfo(c.Type)
            BVarChar(If(c.Name, ""))
        Next
    End Sub

    Public Sub Row(columns As List(Of TdsColumn), values As Object())
        _w.Write(CByte(&HD1))
        For i = 0 To columns.Count - 1
            Value(columns(i).Type, values(i))
        Next
    End Sub

    Private Shared Function DecimalLength(precision As Byte) As Byte
        If precision <= 9 Then Return 5
        If precision <= 19 Then Return 9
        If precision <= 28 Then Return 13
        Return 17
    End Function

    Private Sub TypeInfo(t As SqlType)
        Select Case t.Kind
            Case TdsKind.Int : _w.Write(New Byte() {&H26, 4})
            Case TdsKind.Decimal : _w.Write(New Byte() {&H6A, DecimalLength(t.Precision), t.Precision, t.Scale})
            Case TdsKind.DateTime : _w.Write(New Byte() {&H6F, 8})
            Case Else
                _w.Write(CByte(&HE7))
                ' Every non-MAX character column and parameter is declared with the full 8000-byte
                ' length. SQL Server sends twice the declared character count, for example 100 for
                ' nvarchar(50).
                _w.Write(If(t.IsMax, &HFFFFUS, 8000US))
                _w.Write(Collation)
        End Select
    End Sub

    ''' <summary>Writes a value already converted with <see cref="SqlType.Convert"/> (Nothing for NULL).</summary>
    Private Sub Value(t As SqlType, v As Object)
        If t.Kind = TdsKind.NVarChar Then
            Dim bytes = If(v Is Nothing, Nothing, Encoding.Unicode.GetBytes(CStr(v)))
            If Not t.IsMax Then
                _w.Write(If(bytes Is Nothing, &HFFFFUS, CUShort(bytes.Length)))
                If bytes IsNot Nothing Then _w.Write(bytes)
            ElseIf bytes Is Nothing Then
                _w.Write(ULong.MaxValue)
            Else
                ' PLP: the total length, one chunk, and the empty chunk that ends it.
                _w.Write(CULng(bytes.Length))
                If bytes.Length > 0 Then
                    _w.Write(bytes.Length)
                    _w.Write(bytes)
                End If
                _w.Write(0)
            End If
            Return
        End If
        If v Is Nothing Then
            _w.Write(CByte(0))
            Return
        End If
        Select Case t.Kind
            Case TdsKind.Int
                _w.Write(CByte(4))
                _w.Write(CInt(v))
            Case TdsKind.DateTime
                Dim dt = CDate(v)
                Dim days = CInt((dt.Date - New DateTime(1900, 1, 1)).TotalDays)
                Dim ticks = CLng(Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3))
                If ticks >= 25920000L Then
                    days += 1
                    ticks = 0
                End If
                _w.Write(CByte(8))
                _w.Write(days)
                _w.Write(CUInt(ticks))
            Case TdsKind.Decimal
                Dim d = CDec(v)
                Dim factor As Decimal = 1D
                For k = 1 To t.Scale
                    factor *= 10D
                Next
                Dim bits = Decimal.GetBits(Decimal.Truncate(Math.Abs(d) * factor))
                Dim length = DecimalLength(t.Precision)
                _w.Write(length)
                _w.Write(If(d < 0, CByte(0), CByte(1)))
                Dim magnitude(15) As Byte
                For k = 0 To 2
                    BitConverter.GetBytes(bits(k)).CopyTo(magnitude, 4 * k)
                Next
                _w.Write(magnitude, 0, length - 1)
        End Select
    End Sub
End Class
