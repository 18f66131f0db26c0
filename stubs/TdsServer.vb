' Stand-in for SQL Server (not to be had here): a small TDS server on 127.0.0.1 that answers
' System.Data.SqlClient (prelogin without encryption, login, MARS sessions, SQL batches, RPC calls,
' transaction requests) and hands every statement to SQLite through SqlEngine.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Namespace SqlServerStandIn
    ''' <summary>
    ''' Plays the server side of TDS on the loopback address for System.Data.SqlClient. The
    ''' constructor deletes and rebuilds the database file from the scripts through SqlEngine, then
    ''' a background thread accepts clients and runs one TdsConnection per socket on its own
    ''' background thread. Each connection reads plain TDS packets or MARS frames, collects a
    ''' message until its end-of-message bit, answers prelogin and login itself, and hands batches,
    ''' RPC and transaction requests to SqlEngine along with a TdsWriter for the reply. TdsReader
    ''' turns RPC parameter values into CLR values, tagged with the kinds TdsWriter.TypeInfo writes.
    ''' </summary>
    Public Class TdsServer
        Private ReadOnly _listener As TcpListener
        Friend ReadOnly User As String
        Friend ReadOnly Password As String
        Friend ReadOnly DatabaseFile As String
        Friend ReadOnly Procedures As New Dictionary(Of String, StoredProcedure)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' Starts a server on 127.0.0.1 (port 0 takes a free one) over a new database file made
        ''' from the given scripts.
        ''' </summary>
        Public Sub New(ByVal port As Integer, ByVal user As String, ByVal password As String, ByVal databaseFile As String, ByVal ParamArray scripts() As String)
            Me.User = user
            Me.Password = password
            Me.DatabaseFile = databaseFile
            If File.Exists(databaseFile) Then File.Delete(databaseFile)
            Dim engine As New SqlEngine(Me)
            engine.RunScript("PRAGMA journal_mode=WAL")
            For Each script As String In scripts
                engine.RunScript(File.ReadAllText(script))
            Next
            engine.Close()
            _listener = New TcpListener(IPAddress.Loopback, port)
            _listener.Start()
            Dim accepter As New Thread(AddressOf Accept)
            accepter.IsBackground = True
            accepter.Start()
        End Sub

        Public ReadOnly Property Port As Integer
            Get
                Return CType(_listener.LocalEndpoint, IPEndPoint).Port
            End Get
        End Property

        Public Sub [Stop]()
            _listener.Stop()
        End Sub

        Private Sub Accept()
            Try
                Do
                    Dim client As TcpClient = _listener.AcceptTcpClient()
                    Dim connection As New TdsConnection(Me, client)
                    Dim worker As New Thread(AddressOf connection.Run)
                    worker.IsBackground = True
                    worker.Start()
                Loop
            Catch ex As SocketException
            Catch ex As ObjectDisposedException
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' One client connection: its packets, MARS sessions and SQLite connection.
    ''' </summary>
    Friend Class TdsConnection
        Private Class Session
            Public Id As Integer
            Public SeqOut As UInteger
            Public Window As UInteger = 4
            Public Message As New MemoryStream
        End Class

        Private ReadOnly _server As TdsServer
        Private ReadOnly _client As TcpClient
        Private ReadOnly _stream As NetworkStream
        Private ReadOnly _sessions As New Dictionary(Of Integer, Session)
        Private ReadOnly _plain As New Session
        Private _packetSize As Integer = 4096
        Private _engine As SqlEngine

        Public Sub New(ByVal server As TdsServer, ByVal client As TcpClient)
            _server = server
            _client = client
            _stream = client.GetStream()
        End Sub

        Public Sub Run()
            Try
                Do
                    Dim first As Byte() = ReadExact(1)
                    If first(0) = &H53 Then
                        ReadSmp()
                    Else
                        Dim header As Byte() = ReadExact(7)
                        Dim length As Integer = header(1) * 256 + header(2)
                        _plain.Message.Write(ReadExact(length - 8), 0, length - 8)
                        If (header(0) And 1) = 1 Then Dispatch(first(0), _plain)
                    End If
                Loop
            Catch ex As Exception
                ' The client went away, or the connection broke: it ends here.
            Finally
                If _engine IsNot Nothing Then _engine.Close()
                _client.Close()
            End Try
        End Sub

        Private Function ReadExact(ByVal count As Integer) As Byte()
            Dim buffer(count - 1) As Byte
            Dim done As Integer = 0
            While done < count
                Dim n As Integer = _stream.Read(buffer, done, count - done)
                If n <= 0 Then Throw New EndOfStreamException
                done += n
            End While
            Return buffer
        End Function

        ' SMP (MARS) packets: SYN opens a session, DATA carries one TDS packet, FIN ends it.
        Private Sub ReadSmp()
            Dim header As Byte() = ReadExact(15)
            Dim flags As Byte = header(0)
            Dim sid As Integer = BitConverter.ToUInt16(header, 1)
            Dim length As Integer = BitConverter.ToInt32(header, 3)
            Dim seq As UInteger = BitConverter.ToUInt32(header, 7)
            Dim payload As Byte() = ReadExact(length - 16)
            If (flags And 1) <> 0 Then
                _sessions(sid) = New Session With {.Id = sid}
            ElseIf (flags And 4) <> 0 Then
                _sessions.Remove(sid)
            ElseIf (flags And 8) <> 0 Then
                Dim s As Session = _sessions(sid)
                s.Window = seq + 4UI
                WriteSmp(s, 2, Nothing)
                s.Message.Write(payload, 8, payload.Length - 8)
                If (payload(1) And 1) = 1 Then Dispatch(payload(0), s)
            End If
        End Sub

        Private Sub WriteSmp(ByVal s As Session, ByVal flags As Byte, ByVal data As Byte())
            Dim size As Integer = 16 + If(data Is Nothing, 0, data.Length)
            If data IsNot Nothing Then s.SeqOut += 1UI
            Dim header As New MemoryStream
            header.WriteByte(&H53)
            header.WriteByte(flags)
            header.Write(BitConverter.GetBytes(CUShort(s.Id)), 0, 2)
            header.Write(BitConverter.GetBytes(size), 0, 4)
            header.Write(BitConverter.GetBytes(s.SeqOut), 0, 4)
            header.Write(BitConverter.GetBytes(s.Window), 0, 4)
            If data IsNot Nothing Then header.Write(data, 0, data.Length)
            _stream.Write(header.ToArray(), 0, size)
        End Sub

        Private Sub Dispatch(ByVal type As Byte, ByVal s As Session)
            Dim data As Byte() = s.Message.ToArray()
            s.Message.SetLength(0)
            Dim w As New TdsWriter
            Select Case type
                Case &H12
                    PreLogin(data, w)
                Case &H10
                    If Not Login(data, w) Then
                        Send(s, w)
                        _client.Close()
                        Return
                    End If
                Case &H1
                    Dim skip As Integer = BitConverter.ToInt32(data, 0)
                    _engine.RunBatch(Encoding.Unicode.GetString(data, skip, data.Length - skip), w)
                Case &H3
                    _engine.RunRpc(New TdsReader(data, BitConverter.ToInt32(data, 0)), w)
                Case &HE
                    _engine.RunTransactionRequest(New TdsReader(data, BitConverter.ToInt32(data, 0)), w)
                Case &H6
                    ' An attention is acknowledged at once and nothing is cancelled, since each
                    ' request here finishes before the next packet is read; SQL Server stops the
                    ' running request.
                    w.Done(&HFD, &H20, 0, 0)
            End Select
            Send(s, w)
        End Sub

        ' A message goes out in packets of the negotiated size, each wrapped in SMP when MARS is on.
        Private Sub Send(ByVal s As Session, ByVal w As TdsWriter)
            Dim body As Byte() = w.ToArray()
            Dim chunk As Integer = _packetSize - 8
            Dim offset As Integer = 0
            Dim packetId As Byte = 1
            Do
                Dim n As Integer = Math.Min(chunk, body.Length - offset)
                Dim last As Boolean = offset + n >= body.Length
                Dim packet(n + 7) As Byte
                packet(0) = 4
                packet(1) = If(last, CByte(1), CByte(0))
                packet(2) = CByte((n + 8) >> 8)
                packet(3) = CByte((n + 8) And &HFF)
                packet(6) = packetId
                Array.Copy(body, offset, packet, 8, n)
                If s Is _plain Then _stream.Write(packet, 0, packet.Length) Else WriteSmp(s, 8, packet)
                offset += n
                packetId = CByte((packetId + 1) And &HFF)
                If last Then Exit Do
            Loop
        End Sub

        Private _mars As Boolean

        Private Sub PreLogin(ByVal data As Byte(), ByVal w As TdsWriter)
            Dim i As Integer = 0
            While data(i) <> &HFF
                If data(i) = 4 Then _mars = data(data(i + 1) * 256 + data(i + 2)) = 1
                i += 5
            End While
            ' Options: version, encryption (not supported), instance, thread id, MARS.
            Dim values As Byte()() = {New Byte() {11, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {If(_mars, CByte(1), CByte(0))}}
            ' Encryption is answered 2, not supported, so a client that requires encryption cannot
            ' connect; SQL Server can negotiate TLS.
            Dim offset As Integer = values.Length * 5 + 1
            For token As Integer = 0 To values.Length - 1
                w.U8(token) : w.U8(offset >> 8) : w.U8(offset And &HFF) : w.U8(0) : w.U8(values(token).Length)
                offset += values(token).Length
            Next
            w.U8(&HFF)
            For Each v As Byte() In values
                w.Bytes(v)
            Next
        End Sub

        Private Function Login(ByVal data As Byte(), ByVal w As TdsWriter) As Boolean
            ' Any requested size of 512 or more is kept; SQL Server also caps it at 32767 bytes.
            _packetSize = Math.Max(512, BitConverter.ToInt32(data, 8))
            Dim user As String = LoginText(data, 40)
            Dim pwd As Byte() = LoginBytes(data, 44)
            For i As Integer = 0 To pwd.Length - 1
                Dim b As Integer = pwd(i) Xor &HA5
                pwd(i) = CByte(((b And &HF) << 4) Or (b >> 4))
            Next
            Dim database As String = LoginText(data, 68)
            ' One fixed login is checked and the requested database is taken unchecked; SQL Server
            ' fails the login when that database does not exist.
            If user <> _server.User OrElse Encoding.Unicode.GetString(pwd) <> _server.Password Then
                w.ErrorToken(18456, 14, "Login failed for user '" & user & "'.")
                w.Done(&HFD, 2, 0, 0)
                Return False
            End If
            _engine = New SqlEngine(_server)
            w.EnvChange(1, database, "master")
            w.U8(&HE3) : w.U16(8) : w.U8(7) : w.U8(5) : w.Bytes(TdsWriter.Collation) : w.U8(0)
            Dim ack As New TdsWriter
            ack.U8(1) : ack.Bytes(New Byte() {&H74, 0, 0, 4}) : ack.BVarchar("SQL Server") : ack.Bytes(New Byte() {11, 0, 0, 0})
            w.U8(&HAD) : w.U16(ack.Length) : w.Bytes(ack.ToArray())
            w.EnvChange(4, _packetSize.ToString(), "4096")
            w.Done(&HFD, 0, 0, 0)
            Return True
        End Function

        Private Shared Function LoginBytes(ByVal data As Byte(), ByVal at As Integer) As Byte()
            Dim offset As Integer = BitConverter.ToUInt16(data, at)
            Dim length As Integer = BitConverter.ToUInt16(data, at + 2) * 2
            Dim result(length - 1) As Byte
            Array.Copy(data, offset, result, 0, length)
            Return result
        End Function

        Private Shared Function LoginText(ByVal data As Byte(), ByVal at As Integer) As String
            Return Encoding.Unicode.GetString(LoginBytes(data, at))
        End Function
    End Class

    ''' <summary>
    ''' Builds the tokens of a response.
    ''' </summary>
    Friend Class TdsWriter
        Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
        Private ReadOnly _s As New MemoryStream

        Public ReadOnly Property Length As Integer
            Get
                Return CInt(_s.Length)
            End Get
        End Property

        Public Function ToArray() As Byte()
            Return _s.ToArray()
        End Function

        Public Sub U8(ByVal v As Integer)
            _s.WriteByte(CByte(v And &HFF))
        End Sub

        Public Sub U16(ByVal v As Integer)
            Bytes(BitConverter.GetBytes(CUShort(v And &HFFFF)))
        End Sub

        Public Sub Bytes(ByVal b As Byte())
            _s.Write(b, 0, b.Length)
        End Sub

        Public Sub BVarchar(ByVal s As String)
            U8(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
        End Sub

        Public Sub UsVarchar(ByVal s As String)
            U16(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
        End Sub

        Public Sub EnvChange(ByVal type As Integer, ByVal newValue As String, ByVal oldValue As String)
            U8(&HE3) : U16(3 + 2 * (newValue.Length + oldValue.Length)) : U8(type)
            BVarchar(newValue) : BVarchar(oldValue)
        End Sub

        Public Sub Done(ByVal token As Integer, ByVal status As Integer, ByVal command As Integer, ByVal rows As Long)
            U8(token) : U16(status) : U16(command) : Bytes(BitConverter.GetBytes(rows))
        End Sub

        Public Sub ErrorToken(ByVal number As Integer, ByVal severity As Integer, ByVal message As String)
            Dim body As New TdsWriter
            body.Bytes(BitConverter.GetBytes(number)) : body.U8(1) : body.U8(severity)
            body.UsVarchar(message) : body.BVarchar("STANDIN") : body.BVarchar("") : body.Bytes(BitConverter.GetBytes(1))
            U8(&HAA) : U16(body.Length) : Bytes(body.ToArray())
        End Sub

        ''' <summary>
        ''' TYPE_INFO of a column kind: i (int), l (bigint), b (bit), f (float), d (datetime), s (nvarchar).
        ''' </summary>
        Public Sub TypeInfo(ByVal kind As Char)
            Select Case kind
                Case "i"c : U8(&H26) : U8(4)
                Case "l"c : U8(&H26) : U8(8)
                Case "b"c : U8(&H68) : U8(1)
                Case "f"c : U8(&H6D) : U8(8)
                Case "d"c : U8(&H6F) : U8(8)
                ' Any other kind goes out as nvarchar(4000) in one fixed collation, so longer text
                ' is cut to 4000 characters in Value; SQL Server describes each column by its
                ' declared type and returns nvarchar(max) whole.
                Case Else : U8(&HE7) : U16(8000) : Bytes(Collation)
            End Select
        End Sub

        Public Sub Value(ByVal kind As Char, ByVal v As Object)
            Dim isNull As Boolean = v Is Nothing OrElse TypeOf v Is DBNull
            Select Case kind
                Case "i"c, "l"c, "b"c, "f"c, "d"c
                    If isNull Then U8(0) : Return
                    Select Case kind
                        Case "i"c : U8(4) : Bytes(BitConverter.GetBytes(CInt(v)))
                        Case "l"c : U8(8) : Bytes(BitConverter.GetBytes(CLng(v)))
                        Case "b"c : U8(1) : U8(If(CBool(v), 1, 0))
                        Case "f"c : U8(8) : Bytes(BitConverter.GetBytes(CDbl(v)))
                        Case "d"c
                            Dim d As Date = If(TypeOf v Is Date, CDate(v), Date.Parse(CStr(v), Globalization.CultureInfo.InvariantCulture))
                            U8(8)
                            Bytes(BitConverter.GetBytes(CInt((d.Date - New Date(1900, 1, 1)).TotalDays)))
                            Bytes(BitConverter.GetBytes(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))))
                    End Select
                Case Else
                    If isNull Then U16(&HFFFF) : Return
                    Dim text As String = If(TypeOf v Is Byte(), Encoding.UTF8.GetString(CType(v, Byte())), Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))
                    If text.Length > 4000 Then text = text.Substring(0, 4000)
                    U16(text.Length * 2) : Bytes(Encoding.Unicode.GetBytes(text))
            End Select
        End Sub
    End Class

    ''' <summary>
    ''' Reads the parts of a request: names, parameters and their values.
    ''' </summary>
    Friend Class TdsReader
        Private ReadOnly _data As Byte()
        Public Position As Integer

        Public Sub New(ByVal data As Byte(), ByVal position As Integer)
            _data = data
            Me.Position = position
        End Sub

        Public ReadOnly Property AtEnd As Boolean
            Get
                Return Position >= _data.Length
            End Get
        End Property

        Public Function U8() As Integer
            Position += 1
            Return _data(Position - 1)
        End Function

        Public Function U16() As Integer
            Position += 2
            Return BitConverter.ToUInt16(_data, Position - 2)
        End Function

        Public Function Take(ByVal count As Integer) As Byte()
            Dim b(count - 1) As Byte
            Array.Copy(_data, Position, b, 0, count)
            Position += count
            Return b
        End Function

        Public Function Chars(ByVal count As Integer) As String
            Return Encoding.Unicode.GetString(Take(count * 2))
        End Function

        ''' <summary>
        ''' Reads one RPC parameter value after its TYPE_INFO; kind is set as in TdsWriter.TypeInfo.
        ''' </summary>
        Public Function Value(ByRef kind As Char) As Object
            Dim type As Integer = U8()
            Select Case type
                Case &H1F : kind = "s"c : Return DBNull.Value
                Case &H30, &H34, &H38, &H7F, &H32, &H3B, &H3E, &H3D, &H3A, &H3C, &H7A
                    Dim size As Integer = If(type = &H30 OrElse type = &H32, 1, If(type = &H34, 2, If(type = &H38 OrElse type = &H3B OrElse type = &H3A OrElse type = &H7A, 4, 8)))
                    Return Fixed(type, Take(size), kind)
                Case &H26, &H68, &H6D, &H6E, &H6F
                    U8()
                    Dim size As Integer = U8()
                    Dim fixedType As Integer = type
                    Select Case type
                        Case &H26 : fixedType = If(size = 1, &H30, If(size = 2, &H34, If(size = 4, &H38, &H7F)))
                        Case &H68 : fixedType = &H32
                        Case &H6D : fixedType = If(size = 4, &H3B, &H3E)
                        Case &H6E : fixedType = If(size = 4, &H7A, &H3C)
                        Case &H6F : fixedType = If(size = 4, &H3A, &H3D)
                    End Select
                    Fixed(fixedType, New Byte() {}, kind)
                    If size = 0 Then Return DBNull.Value
                    Return Fixed(fixedType, Take(size), kind)
                Case &H6A, &H6C
                    U8() : U8() : Dim scale As Integer = U8()
                    kind = "f"c
                    Dim size As Integer = U8()
                    If size = 0 Then Return DBNull.Value
                    Dim sign As Integer = U8()
                    Dim raw As Byte() = Take(size - 1)
                    Dim magnitude As Decimal = 0
                    For i As Integer = raw.Length - 1 To 0 Step -1
                        magnitude = magnitude * 256D + raw(i)
                    Next
                    magnitude = magnitude / CDec(Math.Pow(10, scale))
                    ' Decimal and numeric parameters become Double, losing digits beyond its
                    ' precision; SQL Server keeps them exact.
                    Return CDbl(If(sign = 1, magnitude, -magnitude))
                Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD
                    Dim maxLength As Integer = U16()
                    If type <> &HA5 AndAlso type <> &HAD Then Take(5)
                    kind = "s"c
                    Dim raw As Byte()
                    If maxLength = &HFFFF Then
                        Dim total As Long = BitConverter.ToInt64(Take(8), 0)
                        If total = -1 Then Return DBNull.Value
                        Dim parts As New MemoryStream
                        Do
                            Dim n As Integer = BitConverter.ToInt32(Take(4), 0)
                            If n = 0 Then Exit Do
                            parts.Write(Take(n), 0, n)
                        Loop
                        raw = parts.ToArray()
                    Else
                        Dim n As Integer = U16()
                        If n = &HFFFF Then Return DBNull.Value
                        raw = Take(n)
                    End If
                    Return Text(type, raw)
                Case &H23, &H63, &H22
                    Take(4)
                    If type <> &H22 Then Take(5)
                    kind = "s"c
                    Dim n As Integer = BitConverter.ToInt32(Take(4), 0)
                    If n = -1 Then Return DBNull.Value
                    Return Text(type, Take(n))
                Case Else
                    ' Types not listed above, such as uniqueidentifier, raise here; SQL Server
                    ' accepts them.
                    Throw New NotSupportedException("Parameter type " & type & " is not supported by the stand-in.")
            End Select
        End Function

        Private Shared Function Text(ByVal type As Integer, ByVal raw As Byte()) As Object
            Select Case type
                Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(raw)
                Case &HA5, &HAD, &H22 : Return raw
                Case Else : Return Encoding.GetEncoding(1252).GetString(raw)
            End Select
        End Function

        Private Shared Function Fixed(ByVal type As Integer, ByVal b As Byte(), ByRef kind As Char) As Object
            Select Case type
                Case &H30 : kind = "i"c : If b.Length = 0 Then Return Nothing Else Return CInt(b(0))
                Case &H34 : kind = "i"c : If b.Length = 0 Then Return Nothing Else Return CInt(BitConverter.ToInt16(b, 0))
                Case &H38 : kind = "i"c : If b.Length = 0 Then Return Nothing Else Return BitConverter.ToInt32(b, 0)
                Case &H7F : kind = "l"c : If b.Length = 0 Then Return Nothing Else Return BitConverter.ToInt64(b, 0)
                Case &H32 : kind = "b"c : If b.Length = 0 Then Return Nothing Else Return b(0) <> 0
                Case &H3B : kind = "f"c : If b.Length = 0 Then Return Nothing Else Return CDbl(BitConverter.ToSingle(b, 0))
                Case &H3E : kind = "f"c : If b.Length = 0 Then Return Nothing Else Return BitConverter.ToDouble(b, 0)
                Case &H3C : kind = "f"c : If b.Length = 0 Then Return Nothing Else Return ((CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000.0
                Case &H7A : kind = "f"c : If b.Length = 0 Then Return Nothing Else Return BitConverter.ToInt32(b, 0) / 10000.0
                Case &H3A
                    kind = "d"c
                    If b.Length = 0 Then Return Nothing
                    Return New Date(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                Case Else
                    kind = "d"c
                    If b.Length = 0 Then Return Nothing
                    Return New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3))
            End Select
        End Function
    End Class
End Namespace
