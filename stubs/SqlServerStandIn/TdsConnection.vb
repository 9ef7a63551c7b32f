' Stand-in for Microsoft SQL Server (part of SqlServerStandIn): one client connection speaking TDS
' 7.4 in clear (pre-login answers ENCRYPT_NOT_SUP), with the SMP session layer that MARS
' (MultipleActiveResultSets=True) puts around TDS packets.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Friend NotInheritable Class TdsConnection
    Private Shared _nextSpid As Integer = 50

    Private ReadOnly _client As TcpClient
    Private ReadOnly _stream As NetworkStream
    Private ReadOnly _catalog As DatabaseCatalog
    Private ReadOnly _login As String
    Private ReadOnly _password As String
    Private ReadOnly _writeLock As New Object()
    Private ReadOnly _spid As Integer = Interlocked.Increment(_nextSpid)
    Private ReadOnly _channels As New Dictionary(Of Integer, Channel)
    Private _packetSize As Integer = 4096
    Private _preLoginDone As Boolean
    Private _engine As SqlEngine
    Private _loginPacketSize As Integer

    ''' <summary>A TDS conversation: the whole connection, or one SMP session under MARS.</summary>
    Private NotInheritable Class Channel
        Public Id As Integer = -1
        Public Smp As Boolean
        Public SendSeq As UInteger
        Public ClientSeq As UInteger
        Public ReadOnly Pending As New MemoryStream()
        Public ReadOnly Message As New MemoryStream()
        Public MessageType As Byte
        Public Reset As Boolean
        Public Queue As Concurrent.BlockingCollection(Of Tuple(Of Byte, Byte(), Boolean))
    End Class

    Public Sub New(client As TcpClient, catalog As DatabaseCatalog, login As String, password As String)
        _client = client
        _client.NoDelay = True
        _stream = client.GetStream()
        _catalog = catalog
        _login = login
        _password = password
    End Sub

    Public Sub Run()
        Dim plain As New Channel()
        Try
            Do
                Dim first = _stream.ReadByte()
                If first < 0 Then Exit Do
                If first = &H53 AndAlso _preLoginDone Then
                    ReadSmp()
                Else
                    Dim header = ReadExact(7)
                    Dim length = (CInt(header(1)) << 8) Or header(2)
                    Dim packet(length - 1) As Byte
                    packet(0) = CByte(first)
                    Array.Copy(header, 0, packet, 1, 7)
                    Array.Copy(ReadExact(length - 8), 0, packet, 8, length - 8)
                    AddPacket(plain, packet)
                End If
            Loop
        Catch ex As IOException
        Catch ex As ObjectDisposedException
        Finally
            For Each c In _channels.Values
                If c.Queue IsNot Nothing Then c.Queue.CompleteAdding()
            Next
            SyncLock _writeLock
                If _engine IsNot Nothing Then _engine.Close()
            End SyncLock
            _client.Close()
        End Try
    End Sub

    Private Function ReadExact(count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim offset = 0
        While offset < count
            Dim n = _stream.Read(buffer, offset, count - offset)
            If n <= 0 Then Throw New IOException("Connection closed.")
            offset += n
        End While
        Return buffer
    End Function

    ''' <summary>One SMP packet (its first byte, 0x53, is already read): SYN, ACK, FIN or DATA.</summary>
    Private Sub ReadSmp()
        Dim header = ReadExact(15)
        Dim flags = header(0)
        Dim sid = BitConverter.ToUInt16(header, 1)
        Dim length = CInt(BitConverter.ToUInt32(header, 3))
        Dim seq = BitConverter.ToUInt32(header, 7)
        Dim payload = If(length > 16, ReadExact(length - 16), New Byte() {})
        Dim channel As Channel = Nothing
        If Not _channels.TryGetValue(sid, channel) Then
            channel = New Channel With {.Id = sid, .Smp = True}
            _channels(sid) = channel
        End If
        If (flags And &H4) <> 0 Then
            If channel.Queue IsNot Nothing Then channel.Queue.CompleteAdding()
            _channels.Remove(sid)
            Return
        End If
        If (flags And &H8) = 0 Then Return
        channel.ClientSeq = seq
        SendSmp(channel, &H2, Nothing)
        channel.Pending.Write(payload, 0, payload.Length)
        ' A TDS packet may arrive split over, or packed into, SMP DATA packets.
        Dim buffer = channel.Pending.ToArray()
        Dim offset = 0
        While buffer.Length - offset >= 8
            Dim packetLength = (CInt(buffer(offset + 2)) << 8) Or buffer(offset + 3)
            If buffer.Length - offset < packetLength Then Exit While
            Dim packet(packetLength - 1) As Byte
            Array.Copy(buffer, offset, packet, 0, packetLength)
            offset += packetLength
            AddPacket(channel, packet)
        End While
        channel.Pending.SetLength(0)
        channel.Pending.Write(buffer, offset, buffer.Length - offset)
    End Sub

    Private Sub AddPacket(channel As Channel, packet As Byte())
        If channel.Message.Length = 0 Then
            channel.MessageType = packet(0)
            channel.Reset = (packet(1) And &H18) <> 0
        End If
        channel.Message.Write(packet, 8, packet.Length - 8)
        If (packet(1) And &H1) = 0 Then Return
        Dim message = channel.Message.ToArray()
        channel.Message.SetLength(0)
        If Not channel.Smp Then
            Process(channel, channel.MessageType, message, channel.Reset)
            Return
        End If
        ' Each MARS session answers in order on its own thread, so one session's long reply
        ' does not hold up the others.
        If channel.Queue Is Nothing Then
            channel.Queue = New Concurrent.BlockingCollection(Of Tuple(Of Byte, Byte(), Boolean))()
            Dim worker As New Thread(Sub()
                                         For Each item In channel.Queue.GetConsumingEnumerable()
                                             Try
                                                 Process(channel, item.Item1, item.Item2, item.Item3)
                                             Catch ex As IOException
                                                 Exit For
                                             End Try
                                         Next
                                     End Sub) With {.IsBackground = True}
            worker.Start()
        End If
        channel.Queue.Add(Tuple.Create(channel.MessageType, message, channel.Reset))
    End Sub

    Private Sub Process(channel As Channel, type As Byte, message As Byte(), reset As Boolean)
        Select Case type
            Case &H12
                Send(channel, PreLoginReply(message))
                _preLoginDone = True
            Case &H10
                Send(channel, Login(message))
                ' The packet size changes only after the login reply has gone out.
                If _loginPacketSize > 0 Then _packetSize = _loginPacketSize
            ' An attention is acknowledged at once and cancels nothing. A request that is already
            ' running, or one queued on a MARS session, still finishes and sends its reply. SQL
            ' Server, by contrast, stops the running request before it acknowledges the attention.
            Case &H6
                Dim attention As New TdsTokenWriter()
                attention.Done(&HFD, TdsTokenWriter.DoneAttn, 0, 0)
                Send(channel, attention.ToArray())
            Case &H1, &H3
                Dim out As New TdsTokenWriter()
                SyncLock _writeLock
                    If _engine Is Nothing Then Throw New IOException("Request before login.")
                    If reset Then _engine.Reset()
                End SyncLock
                SyncLock _engine
                    Try
                        Dim r As New BinaryReader(New MemoryStream(message), Encoding.Unicode)
                        ' The ALL_HEADERS block, with its transaction descriptor, is skipped
                        ' unread. Every request therefore runs on this connection's engine,
                        ' whatever transaction the client names. SQL Server uses that descriptor
                        ' to place the request in the client's transaction.
                        r.ReadBytes(r.ReadInt32() - 4)
                        If type = &H1 Then
                            _engine.ExecuteBatch(Encoding.Unicode.GetString(r.ReadBytes(CInt(r.BaseStream.Length - r.BaseStream.Position))), out)
                        Else
                            Rpc(r, out)
                        End If
                    Catch ex As SqlServerError
                        out.Error(ex)
                        out.Done(If(type = &H3, CByte(&HFE), CByte(&HFD)), TdsTokenWriter.DoneError, 0, 0)
                    End Try
                End SyncLock
                Send(channel, out.ToArray())
            ' Any other message type ends the plain connection, or the MARS session's worker,
            ' through this IOException. That includes the transaction manager request that
            ' SqlClient's BeginTransaction sends, which SQL Server handles.
            Case Else
                Throw New IOException("Unsupported TDS message type " & type & ".")
        End Select
    End Sub

    Private Shared Function PreLoginReply(request As Byte()) As Byte()
        ' Echo the client's MARS option; answer encryption "not supported" so the login goes in clear.
        Dim mars As Byte = 0
        Dim i = 0
        While i + 4 < request.Length AndAlso request(i) <> &HFF
            Dim offset = (CInt(request(i + 1)) << 8) Or request(i + 2)
            If request(i) = 4 AndAlso offset < request.Length Then mars = request(offset)
            i += 5
        End While
        Dim options = {New Byte() {15, 0, &H7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {mars}}
        Dim ms As New MemoryStream()
        Dim dataOffset = options.Length * 5 + 1
        For k = 0 To options.Length - 1
            ms.WriteByte(CByte(k))
            ms.WriteByte(CByte(dataOffset >> 8))
            ms.WriteByte(CByte(dataOffset And &HFF))
            ms.WriteByte(0)
            ms.WriteByte(CByte(options(k).Length))
            dataOffset += options(k).Length
        Next
        ms.WriteByte(&HFF)
        For Each o In options
            ms.Write(o, 0, o.Length)
        Next
        Return ms.ToArray()
    End Function

    Private Function Login(message As Byte()) As Byte()
        Dim out As New TdsTokenWriter()
        Dim field = Function(at As Integer) As String
                        Dim offset = BitConverter.ToUInt16(message, at)
                        Dim length = BitConverter.ToUInt16(message, at + 2)
                        Return Encoding.Unicode.GetString(message, offset, length * 2)
                    End Function
        Dim requested = BitConverter.ToInt32(message, 8)
        Dim user = field(40)
        Dim passwordBytes = Encoding.Unicode.GetBytes(field(44))
        For k = 0 To passwordBytes.Length - 1
            Dim b = passwordBytes(k) Xor &HA5
            passwordBytes(k) = CByte(((b And &HF) << 4) Or (b >> 4))
        Next
        Dim database = field(68)
        If Not String.Equals(user, _login, StringComparison.OrdinalIgnoreCase) OrElse Encoding.Unicode.GetString(passwordBytes) <> _password Then
            out.Message(True, 18456, 1, 14, "Login failed for user '" & user & "'.")
            out.Done(&HFD, TdsTokenWriter.DoneError, 0, 0)
            Return out.ToArray()
        End If
        Try
            Dim engine As New SqlEngine(_catalog, database)
            Dim size = If(requested >= 512 AndAlso requested <= 32767, requested, 4096)
            out.EnvChange(1, engine.Database.Name, "master")
            out.EnvChangeBytes(7, TdsTokenWriter.Collation, New Byte() {})
            out.EnvChange(2, "us_english", "")
            out.LoginAck()
            out.EnvChange(4, size.ToString(Globalization.CultureInfo.InvariantCulture), "4096")
            out.Done(&HFD, 0, 0, 0)
            _engine = engine
            _loginPacketSize = size
        Catch ex As SqlServerError
            out.Error(ex)
            out.Message(True, 18456, 1, 14, "Login failed for user '" & user & "'.")
            out.Done(&HFD, TdsTokenWriter.DoneError, 0, 0)
        End Try
        Return out.ToArray()
    End Function

    Private Sub Rpc(r As BinaryReader, out As TdsTokenWriter)
        Dim nameLength = r.ReadUInt16()
        Dim procId As Integer = 0
        Dim procName = ""
        If nameLength = &HFFFF Then
            procId = r.ReadUInt16()
        Else
            procName = Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2))
        End If
        r.ReadUInt16()
        Dim values As New List(Of RpcParameter)
        While r.BaseStream.Position < r.BaseStream.Length
            Dim name = BVarChar(r)
            ' The parameter's status flags byte, which marks by-reference (output) parameters, is
            ' read and dropped. The engine is never told which parameters are output ones.
            r.ReadByte()
            values.Add(New RpcParameter With {.Name = name, .Value = ReadTypedValue(r)})
        End While
        ' Only sp_executesql, by name or by procedure id 10, is run here; every other procedure
        ' gets error 2812. SQL Server runs any stored procedure, including the other system
        ' procedures SqlClient may call.
        If procId <> 10 AndAlso Not procName.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Throw New SqlServerError(2812, 16, "Could not find stored procedure '" & If(procName <> "", procName, procId.ToString()) & "'.")
        End If
        ' The first parameter is the statement text. The second, the parameter declaration list,
        ' is skipped, so parameter types come only from the values' own TYPE_INFO. SQL Server
        ' checks and converts the values against those declarations.
        _engine.ExecuteRpc(CStr(values(0).Value), values.Skip(2).ToList(), out)
    End Sub

    Private Shared Function BVarChar(r As BinaryReader) As String
        Return Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
    End Function

    ''' <summary>Reads a parameter's TYPE_INFO and value as SqlClient sends the suite's parameters: int, datetime and nvarchar.</summary>
    Private Shared Function ReadTypedValue(r As BinaryReader) As Object
        Dim code = r.ReadByte()
        Select Case code
            Case &H26, &H6F
                ' intn and datetimen: the type's length, then the value's: 0 (NULL), 4 (int) or 8 (datetime).
                r.ReadByte()
                Select Case r.ReadByte()
                    Case 0 : Return Nothing
                    Case 4 : Return CLng(r.ReadInt32())
                    Case Else : Return New DateTime(1900, 1, 1).AddDays(r.ReadInt32()).AddMilliseconds(Math.Round(r.ReadUInt32() / 0.3))
                End Select
            Case &HE7
                Dim maxLength = r.ReadUInt16()
                r.ReadBytes(5)
                Dim bytes As Byte()
                If maxLength = &HFFFF Then
                    bytes = ReadPlp(r)
                Else
                    Dim length = r.ReadUInt16()
                    bytes = If(length = &HFFFF, Nothing, r.ReadBytes(length))
                End If
                Return If(bytes Is Nothing, Nothing, Encoding.Unicode.GetString(bytes))
            Case Else
                ' Only intn, datetimen and nvarchar parameters are read; any other TDS type fails
                ' the request with this error. SQL Server accepts every parameter type.
                Throw New SqlServerError(8016, 16, "The incoming RPC request has a parameter of TDS type 0x" & code.ToString("X2") & ", which the SQL Server stand-in does not read.")
        End Select
    End Function

    Private Shared Function ReadPlp(r As BinaryReader) As Byte()
        Dim total = r.ReadUInt64()
        If total = ULong.MaxValue Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim chunk = r.ReadInt32()
            If chunk = 0 Then Exit Do
            ms.Write(r.ReadBytes(chunk), 0, chunk)
        Loop
        Return ms.ToArray()
    End Function

    ''' <summary>Sends a reply as TDS packets of the negotiated size, wrapped in SMP DATA under MARS.</summary>
    Private Sub Send(channel As Channel, payload As Byte())
        SyncLock _writeLock
            Dim chunk = _packetSize - 8
            Dim offset = 0
            Dim packetId As Byte = 1
            Do
                Dim length = Math.Min(chunk, payload.Length - offset)
                Dim last = offset + length >= payload.Length
                Dim packet(length + 7) As Byte
                packet(0) = 4
                packet(1) = If(last, CByte(1), CByte(0))
                packet(2) = CByte((length + 8) >> 8)
                packet(3) = CByte((length + 8) And &HFF)
                packet(4) = CByte(_spid >> 8)
                packet(5) = CByte(_spid And &HFF)
                packet(6) = packetId
                Array.Copy(payload, offset, packet, 8, length)
                If channel.Smp Then
                    SendSmp(channel, &H8, packet)
                Else
                    _stream.Write(packet, 0, packet.Length)
                End If
                packetId = CByte((packetId + 1) And &HFF)
                offset += length
            Loop Until offset >= payload.Length
        End SyncLock
    End Sub

    Private Sub SendSmp(channel As Channel, flags As Byte, payload As Byte())
        SyncLock _writeLock
            If flags = &H8 Then channel.SendSeq += 1UI
            Dim length = 16 + If(payload Is Nothing, 0, payload.Length)
            Dim header(15) As Byte
            header(0) = &H53
            header(1) = flags
            BitConverter.GetBytes(CUShort(channel.Id)).CopyTo(header, 2)
            BitConverter.GetBytes(CUInt(length)).CopyTo(header, 4)
            BitConverter.GetBytes(channel.SendSeq).CopyTo(header, 8)
            BitConverter.GetBytes(channel.ClientSeq + 4UI).CopyTo(header, 12)
            _stream.Write(header, 0, 16)
            If payload IsNot Nothing Then _stream.Write(payload, 0, payload.Length)
        End SyncLock
    End Sub
End Class
