' Stand-in for Microsoft SQL Server (the database under Comarch Optima), part 2 of 3:
' one client connection. Speaks the part of TDS 7.4 that Mono's System.Data.SqlClient uses
' and runs every statement in PostgreSQL through Npgsql.
Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql
Imports NpgsqlTypes

''' <summary>
''' Session serves one TDS client connection. Run reads each whole message, joining packets until
''' the end-of-message bit, dispatches it by type, and Flush splits the buffered reply into packets
''' of the negotiated size. Login and USE open one PostgreSQL connection per database through
''' OpenPg. Batches and sp_executesql calls are split into statements by Lexer, translated by
''' Translator and run through Npgsql, and result rows are written back as TDS tokens. Shared
''' dictionaries keep spellings, identity columns and database OIDs for all sessions; OpenPg drops
''' the cached identity columns and reloads spellings when a database's OID changes.
''' </summary>
Public Class Session
    ' Schema spelling of table and column names (lower case -> as the schema writes it).
    Public Shared ReadOnly Spell As New ConcurrentDictionary(Of String, String)
    Private Shared ReadOnly SpellLoaded As New ConcurrentDictionary(Of String, Boolean)
    Private Shared ReadOnly IdentityCols As New ConcurrentDictionary(Of String, String)
    Private Shared ReadOnly DatabaseOids As New ConcurrentDictionary(Of String, Long)
    Private Shared ReadOnly ForeignLock As New Object
    Public Shared PgHost As String = "127.0.0.1"
    Public Shared PgPort As Integer = 55432
    Public Shared LogSql As Boolean

    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}   ' SQL_Latin1_General_CP1_CI_AS
    Private Const DONE As Byte = &HFD, DONEPROC As Byte = &HFE, DONEINPROC As Byte = &HFF

    Private ReadOnly _client As TcpClient
    Private ReadOnly _s As NetworkStream
    Private ReadOnly _spid As Integer
    Private ReadOnly _buf As New MemoryStream
    Private ReadOnly _w As BinaryWriter
    Private _packetSize As Integer = 4096
    Private _loginDb As String, _db As String, _pgDb As String
    Private _pg As NpgsqlConnection
    Private _tx As NpgsqlTransaction
    Private _txId As Long
    Private _fmtOnly, _noCount As Boolean
    Private _lastIdentity As Object = DBNull.Value

    Private Class Param
        Public Name As String
        Public Value As Object
        Public Type As NpgsqlDbType
    End Class

    Private Enum ColKind
        Int
        Bit
        Flt
        Dec
        DateTime
        NVar
        NVarMax
    End Enum

    Private Class Col
        Public Name As String
        Public Kind As ColKind
        Public Size As Integer
        Public Prec As Integer
        Public Scale As Integer
    End Class

    Public Sub New(client As TcpClient, spid As Integer)
        _client = client
        _s = client.GetStream()
        _spid = spid
        _w = New BinaryWriter(_buf, Encoding.Unicode)
    End Sub

    ' Reads the table and column spellings from the CREATE TABLE statements of db/*.sql.
    Public Shared Sub LoadSpellings(dir As String)
        If dir Is Nothing OrElse Not Directory.Exists(dir) Then Return
        For Each f In Directory.GetFiles(dir, "*.sql")
            For Each m As Match In Regex.Matches(File.ReadAllText(f), "CREATE TABLE\s+\w+\.(\w+)\s*\((.*?)\n\);", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
                Spell.TryAdd(m.Groups(1).Value.ToLowerInvariant(), m.Groups(1).Value)
                For Each line In m.Groups(2).Value.Split(ControlChars.Lf)
                    Dim c = Regex.Match(line, "^\s*(\w+)\s")
                    If c.Success AndAlso Not {"PRIMARY", "CONSTRAINT", "UNIQUE", "FOREIGN", "CHECK"}.Contains(c.Groups(1).Value.ToUpperInvariant()) Then
                        Spell.TryAdd(c.Groups(1).Value.ToLowerInvariant(), c.Groups(1).Value)
                    End If
                Next
            Next
            For Each m As Match In Regex.Matches(File.ReadAllText(f), "ADD COLUMN (?:IF NOT EXISTS )?(\w+)", RegexOptions.IgnoreCase)
                Spell.TryAdd(m.Groups(1).Value.ToLowerInvariant(), m.Groups(1).Value)
            Next
        Next
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte = 0, reset As Boolean = False
                Dim m = ReadMessage(type, reset)
                If m Is Nothing Then Exit Do
                If LogSql Then Console.WriteLine($"[{_spid}] message type {type}, {m.Length} bytes")
                If reset Then ResetSession()
                Select Case type
                    Case &H12 : Prelogin()
                    Case &H10 : If Not Login(m) Then Exit Do
                    Case &H1 : Batch(m)
                    Case &H3 : Rpc(m)
                    Case &HE : Tm(m)
                    ' The reply to an attention carries the acknowledged status but stops nothing,
                    ' because a new message is read only after the previous request has finished,
                    ' while SQL Server cancels the request that is running.
                    Case &H6 : WriteDone(DONE, &H20, 0, 0)
                    Case Else
                        WriteError(50000, $"TDS message type {type} is not supported by the SQL Server stand-in.")
                        WriteDone(DONE, 2, 0, 0)
                End Select
                Flush()
            Loop
        Catch ex As IOException
        Catch ex As SocketException
        Catch ex As Exception
            Console.Error.WriteLine($"[{_spid}] {ex}")
        Finally
            Try
                _pg?.Dispose()
            Catch
            End Try
            _client.Close()
        End Try
    End Sub

    ' ---------------------------------------------------------------- packets
    Private Function ReadExact(b As Byte(), count As Integer) As Boolean
        Dim off = 0
        While off < count
            Dim n = _s.Read(b, off, count - off)
            If n <= 0 Then Return False
            off += n
        End While
        Return True
    End Function

    Private Function ReadMessage(ByRef type As Byte, ByRef reset As Boolean) As Byte()
        Dim ms As New MemoryStream
        Dim hdr(7) As Byte
        Do
            If Not ReadExact(hdr, 8) Then Return Nothing
            type = hdr(0)
            If (hdr(1) And 8) <> 0 Then reset = True
            Dim len = (CInt(hdr(2)) << 8) Or hdr(3)
            If len > 8 Then
                Dim body(len - 9) As Byte
                If Not ReadExact(body, len - 8) Then Return Nothing
                ms.Write(body, 0, len - 8)
            End If
            If (hdr(1) And 1) <> 0 Then Exit Do
        Loop
        Return ms.ToArray()
    End Function

    Private Sub Flush()
        _w.Flush()
        If _buf.Length = 0 Then Return
        Dim data = _buf.ToArray()
        _buf.SetLength(0)
        Dim max = _packetSize - 8, off = 0, id = 1
        Do
            Dim chunk = Math.Min(max, data.Length - off)
            Dim last = off + chunk >= data.Length
            Dim pkt(chunk + 7) As Byte
            pkt(0) = 4 : pkt(1) = CByte(If(last, 1, 0))
            pkt(2) = CByte((chunk + 8) >> 8) : pkt(3) = CByte((chunk + 8) And 255)
            pkt(4) = CByte(_spid >> 8) : pkt(5) = CByte(_spid And 255) : pkt(6) = CByte(id And 255)
            Array.Copy(data, off, pkt, 8, chunk)
            _s.Write(pkt, 0, pkt.Length)
            off += chunk : id += 1
        Loop While off < data.Length
    End Sub

    ' ---------------------------------------------------------------- tokens
    Private Sub BVarChar(s As String)
        _w.Write(CByte(s.Length)) : _w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Sub WriteDone(token As Byte, status As Integer, curCmd As Integer, count As Long)
        _w.Write(token) : _w.Write(CUShort(status)) : _w.Write(CUShort(curCmd)) : _w.Write(count)
    End Sub

    Private Sub WriteMessage(token As Byte, number As Integer, cls As Byte, msg As String)
        If msg.Length > 4000 Then msg = msg.Substring(0, 4000)
        _w.Write(token)
        _w.Write(CUShort(4 + 1 + 1 + 2 + msg.Length * 2 + 1 + 1 + 4))
        _w.Write(number) : _w.Write(CByte(1)) : _w.Write(cls)
        _w.Write(CUShort(msg.Length)) : _w.Write(Encoding.Unicode.GetBytes(msg))
        ' Every error and info message goes out with line number 1, and WriteError always sends
        ' class 16 and state 1, where SQL Server reports the real severity, state and line of the
        ' failing statement.
        _w.Write(CByte(0)) : _w.Write(CByte(0)) : _w.Write(1)
    End Sub

    Private Sub WriteError(number As Integer, msg As String)
        If LogSql Then Console.WriteLine($"[{_spid}] error {number}: {msg}")
        WriteMessage(&HAA, number, 16, msg)
    End Sub

    Private Sub EnvString(type As Byte, newV As String, oldV As String)
        _w.Write(CByte(&HE3)) : _w.Write(CUShort(1 + 1 + newV.Length * 2 + 1 + oldV.Length * 2))
        _w.Write(type) : BVarChar(newV) : BVarChar(oldV)
    End Sub

    Private Sub EnvBytes(type As Byte, newV As Byte(), oldV As Byte())
        _w.Write(CByte(&HE3)) : _w.Write(CUShort(1 + 1 + newV.Length + 1 + oldV.Length))
        _w.Write(type) : _w.Write(CByte(newV.Length)) : _w.Write(newV) : _w.Write(CByte(oldV.Length)) : _w.Write(oldV)
    End Sub

    ' ---------------------------------------------------------------- login
    Private Sub Prelogin()
        ' VERSION 15.0.2000 and ENCRYPTION = NOT_SUP (no TLS)
        _w.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 7, &HD0, 0, 0, 2})
    End Sub

    Private Shared Function LoginString(m As Byte(), off As Integer) As String
        Dim ib = BitConverter.ToUInt16(m, off), cch = BitConverter.ToUInt16(m, off + 2)
        Return Encoding.Unicode.GetString(m, ib, cch * 2)
    End Function

    ''' <summary>
    ''' Only the user name and database are read from the login record and no password is checked,
    ''' so a login succeeds whenever the database opens, unlike SQL Server, which authenticates the
    ''' user and refuses a wrong password with error 18456.
    ''' </summary>
    Private Function Login(m As Byte()) As Boolean
        Dim ps = BitConverter.ToInt32(m, 8)
        Dim user = LoginString(m, 40), db = LoginString(m, 68)
        If db = "" Then db = "master"
        Try
            OpenPg(db)
        Catch ex As Exception
            If LogSql Then Console.WriteLine($"[{_spid}] login to {db}: {ex.Message}")
            WriteMessage(&HAA, 4060, 11, $"Cannot open database ""{db}"" requested by the login. The login failed.")
            WriteMessage(&HAA, 18456, 14, $"Login failed for user '{user}'.")
            WriteDone(DONE, 2, 0, 0)
            Flush()
            Return False
        End Try
        _loginDb = db
        EnvString(1, db, "master")
        EnvBytes(7, Collation, {})
        Const prog = "Microsoft SQL Server"
        _w.Write(CByte(&HAD)) : _w.Write(CUShort(1 + 4 + 1 + prog.Length * 2 + 4))
        _w.Write(New Byte() {1, &H74, 0, 0, 4}) : BVarChar(prog) : _w.Write(New Byte() {15, 0, 7, &HD0})
        If ps >= 512 AndAlso ps <= 32767 Then
            EnvString(4, ps.ToString(), _packetSize.ToString())
        End If
        WriteDone(DONE, 0, 0, 0)
        Flush()
        If ps >= 512 AndAlso ps <= 32767 Then _packetSize = ps
        Return True
    End Function

    Private Sub OpenPg(db As String)
        Dim pgDb = If(db.ToLowerInvariant() = "master", "postgres", db.ToLowerInvariant())
        Dim cs As New NpgsqlConnectionStringBuilder With {
            .Host = PgHost, .Port = PgPort, .Username = "postgres", .Database = pgDb,
            .SearchPath = "dbo,public", .Pooling = False, .CommandTimeout = 600, .Enlist = False}
        Dim c As New NpgsqlConnection(cs.ConnectionString)
        c.Open()
        ' Npgsql caches type OIDs (citext) per connection string: reload them after reset-db.sh
        ' made the database anew.
        Using cmd As New NpgsqlCommand("SELECT oid::bigint FROM pg_database WHERE datname = current_database()", c)
            Dim oid = CLng(cmd.ExecuteScalar())
            If DatabaseOids.GetOrAdd(pgDb, oid) <> oid Then c.ReloadTypes() : DatabaseOids(pgDb) = oid : SpellLoaded.TryRemove(pgDb, Nothing) : IdentityCols.Clear()
        End Using
        _pg?.Dispose()
        _pg = c : _db = db : _pgDb = pgDb
        If Not SpellLoaded.ContainsKey(pgDb) Then
            Try
                Using cmd As New NpgsqlCommand("SELECT lname, name FROM public.jk_names", _pg), rd = cmd.ExecuteReader()
                    While rd.Read()
                        Spell(rd.GetString(0)) = rd.GetString(1)
                    End While
                End Using
            Catch ex As PostgresException
            End Try
            SpellLoaded(pgDb) = True
        End If
    End Sub

    ' RESETCONNECTION: a pooled connection is handed to a new user.
    Private Sub ResetSession()
        If _tx IsNot Nothing Then
            _tx.Rollback() : _tx.Dispose() : _tx = Nothing
        End If
        If _db <> _loginDb Then OpenPg(_loginDb)
        _fmtOnly = False : _noCount = False : _lastIdentity = DBNull.Value
    End Sub

    ' ---------------------------------------------------------------- transactions
    Private Function TxBytes() As Byte()
        Return BitConverter.GetBytes(_txId)
    End Function

    Private Sub BeginTx(iso As Data.IsolationLevel)
        ' SQL Server allows a nested BEGIN TRANSACTION and only raises @@TRANCOUNT, but here a
        ' second begin while a transaction is open fails with error 50000.
        If _tx IsNot Nothing Then Throw New TranslateException(50000, "Nested transactions are not supported by the SQL Server stand-in.")
        _tx = _pg.BeginTransaction(iso)
        _txId += 1
        EnvBytes(8, TxBytes(), {})
    End Sub

    Private Sub EndTx(commit As Boolean)
        If _tx Is Nothing Then
            If commit Then Throw New TranslateException(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
            Throw New TranslateException(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        End If
        If commit Then _tx.Commit() Else _tx.Rollback()
        _tx.Dispose() : _tx = Nothing
        EnvBytes(CByte(If(commit, 9, 10)), {}, TxBytes())
    End Sub

    Private Sub Tm(m As Byte())
        Dim p = BitConverter.ToInt32(m, 0)
        Dim req = BitConverter.ToUInt16(m, p)
        Try
            Select Case req
                Case 5
                    Dim iso = Data.IsolationLevel.ReadCommitted
                    Select Case m(p + 2)
                        Case 3, 5 : iso = Data.IsolationLevel.RepeatableRead
                        Case 4 : iso = Data.IsolationLevel.Serializable
                    End Select
                    BeginTx(iso)
                Case 7, 8
                    Dim flags = m(p + 3 + m(p + 2) * 2)
                    EndTx(req = 7)
                    If (flags And 1) <> 0 Then BeginTx(Data.IsolationLevel.ReadCommitted)
                Case Else
                    Throw New TranslateException(50000, $"Transaction request {req} is not supported by the SQL Server stand-in.")
            End Select
            WriteDone(DONE, 0, 0, 0)
        Catch ex As Exception When TypeOf ex Is TranslateException OrElse TypeOf ex Is NpgsqlException
            WriteError(If(TypeOf ex Is TranslateException, DirectCast(ex, TranslateException).Number, 50000), ex.Message)
            WriteDone(DONE, 2, 0, 0)
        End Try
    End Sub

    ' ---------------------------------------------------------------- requests
    Private Sub Batch(m As Byte())
        Dim p = BitConverter.ToInt32(m, 0)
        Execute(Encoding.Unicode.GetString(m, p, m.Length - p), New List(Of Param), False)
    End Sub

    Private Sub Rpc(m As Byte())
        Dim p = BitConverter.ToInt32(m, 0)
        Dim nameLen = BitConverter.ToUInt16(m, p) : p += 2
        Dim proc As String
        If nameLen = &HFFFF Then
            proc = BitConverter.ToUInt16(m, p).ToString() : p += 2
        Else
            proc = Encoding.Unicode.GetString(m, p, nameLen * 2) : p += nameLen * 2
        End If
        p += 2
        Dim ps As New List(Of Param)
        Try
            While p < m.Length
                Dim nl = m(p)
                Dim prm As New Param With {.Name = Encoding.Unicode.GetString(m, p + 1, nl * 2).ToLowerInvariant()}
                p += 2 + nl * 2
                ReadValue(m, p, prm)
                ps.Add(prm)
            End While
        Catch ex As NotSupportedException
            WriteError(50000, ex.Message) : WriteDone(DONEPROC, 2, 0, 0)
            Return
        End Try
        ' Only sp_executesql, named or given as procedure id 10, is run, and every other
        ' procedure, including the prepare and execute procedures that SQL Server offers, gets
        ' error 2812 here.
        If proc <> "10" AndAlso Not proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) OrElse ps.Count = 0 Then
            WriteError(2812, $"Could not find stored procedure '{proc}'.") : WriteDone(DONEPROC, 2, 0, 0)
            Return
        End If
        ' The second parameter, the declaration string, is skipped, so each parameter's type comes
        ' only from its TDS type info and not from the declaration as in SQL Server.
        Execute(CStr(ps(0).Value), ps.Skip(2).ToList(), True)
    End Sub

    ' One RPC parameter: TYPE_INFO and value (TDS 7.4 nullable types).
    Private Shared Sub ReadValue(m As Byte(), ByRef p As Integer, prm As Param)
        Dim t = m(p) : p += 1
        Select Case t
            Case &H26, &H68, &H6D, &H6F, &H6E, &H24
                p += 1
                Dim len = m(p) : p += 1
                Dim v As Object = DBNull.Value
                Select Case t
                    Case &H26
                        prm.Type = NpgsqlDbType.Integer
                        If len = 1 Then v = CShort(m(p)) : prm.Type = NpgsqlDbType.Smallint
                        If len = 2 Then v = BitConverter.ToInt16(m, p) : prm.Type = NpgsqlDbType.Smallint
                        If len = 4 Then v = BitConverter.ToInt32(m, p)
                        If len = 8 Then v = BitConverter.ToInt64(m, p) : prm.Type = NpgsqlDbType.Bigint
                    Case &H68
                        prm.Type = NpgsqlDbType.Integer
                        If len = 1 Then v = CInt(m(p))
                    Case &H6D
                        prm.Type = NpgsqlDbType.Double
                        If len = 4 Then v = CDbl(BitConverter.ToSingle(m, p))
                        If len = 8 Then v = BitConverter.ToDouble(m, p)
                    Case &H6F
                        prm.Type = NpgsqlDbType.Timestamp
                        If len = 8 Then v = New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(m, p)).AddTicks(CLng(BitConverter.ToUInt32(m, p + 4) * (TimeSpan.TicksPerSecond / 300.0)))
                        If len = 4 Then v = New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(m, p)).AddMinutes(BitConverter.ToUInt16(m, p + 2))
                    Case &H6E
                        prm.Type = NpgsqlDbType.Numeric
                        If len = 4 Then v = BitConverter.ToInt32(m, p) / 10000D
                        If len = 8 Then v = ((CLng(BitConverter.ToInt32(m, p)) << 32) Or BitConverter.ToUInt32(m, p + 4)) / 10000D
                    Case &H24
                        prm.Type = NpgsqlDbType.Uuid
                        If len = 16 Then v = New Guid(m.AsSpan(p, 16))
                End Select
                prm.Value = v : p += len
            Case &H6A, &H6C
                Dim scale = m(p + 2) : p += 3
                Dim len = m(p) : p += 1
                prm.Type = NpgsqlDbType.Numeric : prm.Value = DBNull.Value
                If len > 0 Then
                    Dim mag As New BigInteger(m.AsSpan(p + 1, len - 1), isUnsigned:=True)
                    Dim d = CDec(mag) / CDec(BigInteger.Pow(10, scale))
                    prm.Value = If(m(p) = 0, -d, d)
                End If
                p += len
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD
                Dim maxLen = BitConverter.ToUInt16(m, p) : p += 2
                If t <> &HA5 AndAlso t <> &HAD Then p += 5
                Dim data As Byte() = Nothing
                If maxLen = &HFFFF Then
                    Dim total = BitConverter.ToUInt64(m, p) : p += 8
                    If total <> ULong.MaxValue Then
                        Dim ms As New MemoryStream
                        Do
                            Dim chunk = BitConverter.ToInt32(m, p) : p += 4
                            If chunk = 0 Then Exit Do
                            ms.Write(m, p, chunk) : p += chunk
                        Loop
                        data = ms.ToArray()
                    End If
                Else
                    Dim len = BitConverter.ToUInt16(m, p) : p += 2
                    If len <> &HFFFF Then data = m.AsSpan(p, len).ToArray() : p += len
                End If
                If t = &HA5 OrElse t = &HAD Then
                    prm.Type = NpgsqlDbType.Bytea : prm.Value = If(data, CObj(DBNull.Value))
                Else
                    prm.Type = NpgsqlDbType.Unknown
                    prm.Value = If(data Is Nothing, DBNull.Value, CObj(If(t = &HE7 OrElse t = &HEF, Encoding.Unicode, Encoding.Latin1).GetString(data)))
                End If
            Case &H28
                Dim len = m(p) : p += 1
                prm.Type = NpgsqlDbType.Date : prm.Value = DBNull.Value
                If len = 3 Then prm.Value = New DateTime(1, 1, 1).AddDays(m(p) Or (CInt(m(p + 1)) << 8) Or (CInt(m(p + 2)) << 16))
                p += len
            Case &H2A
                Dim scale = m(p) : p += 1
                Dim len = m(p) : p += 1
                prm.Type = NpgsqlDbType.Timestamp : prm.Value = DBNull.Value
                If len > 0 Then
                    Dim tl = len - 3, units As Long = 0
                    For k = tl - 1 To 0 Step -1 : units = (units << 8) Or m(p + k) : Next
                    Dim days = m(p + tl) Or (CInt(m(p + tl + 1)) << 8) Or (CInt(m(p + tl + 2)) << 16)
                    prm.Value = New DateTime(1, 1, 1).AddDays(days).AddTicks(units * CLng(Math.Pow(10, 7 - scale)))
                End If
                p += len
            Case Else
                Throw New NotSupportedException($"Parameter type 0x{t:X2} is not supported by the SQL Server stand-in.")
        End Select
    End Sub

    ' Runs a batch (or the statement of sp_executesql) one statement after the other.
    Private Sub Execute(text As String, ps As List(Of Param), rpc As Boolean)
        If LogSql Then Console.WriteLine($"[{_spid}] {If(rpc, "rpc", "batch")}: {text}")
        Dim token = If(rpc, DONEINPROC, DONE)
        Dim failed = False
        Dim stmts As List(Of List(Of Tok)) = Nothing
        Try
            stmts = Lexer.Split(Lexer.Lex(text))
        Catch ex As TranslateException
            WriteError(ex.Number, ex.Message) : WriteDone(token, 2, 0, 0) : failed = True
        End Try
        If Not failed Then
            If stmts.Count = 0 Then WriteDone(token, 0, 0, 0)
            For i = 0 To stmts.Count - 1
                Dim more = If(rpc OrElse i < stmts.Count - 1, 1, 0)
                _w.Flush()
                Dim mark = _buf.Length
                Try
                    Dim cmd = 0
                    Dim count = RunStatement(stmts(i), ps, cmd)
                    Dim status = more Or If(count >= 0 AndAlso Not _noCount, &H10, 0)
                    WriteDone(token, status, cmd, Math.Max(count, 0))
                Catch ex As Exception When TypeOf ex Is TranslateException OrElse TypeOf ex Is NpgsqlException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                    _w.Flush() : _buf.SetLength(mark)
                    If _pg.FullState <> Data.ConnectionState.Open Then
                        ' PostgreSQL dropped the connection (e.g. reset-db.sh): the next request gets a new one
                        _tx = Nothing
                        Try
                            OpenPg(_db)
                        Catch reopen As NpgsqlException
                        End Try
                    End If
                    ' The text is PostgreSQL's message and the number comes from ErrorNumber's
                    ' mapping of SQLSTATE codes, so the wording differs from SQL Server's, and any
                    ' state without a mapping is reported as 50000.
                    WriteError(ErrorNumber(ex), If(TypeOf ex Is PostgresException, DirectCast(ex, PostgresException).MessageText, ex.Message))
                    WriteDone(token, 2 Or If(rpc, 1, 0), 0, 0)
                    failed = True
                    ' The rest of the batch is dropped after the first failing statement, while
                    ' SQL Server, with XACT_ABORT off, ends only the statement for many errors,
                    ' such as constraint violations, and goes on with the next one.
                    Exit For
                End Try
            Next
        End If
        If rpc Then
            _w.Write(CByte(&H79)) : _w.Write(0)
            WriteDone(DONEPROC, If(failed, 2, 0), 0, 0)
        End If
    End Sub

    Private Shared Function ErrorNumber(ex As Exception) As Integer
        If TypeOf ex Is TranslateException Then Return DirectCast(ex, TranslateException).Number
        If TypeOf ex IsNot PostgresException Then Return 50000
        Select Case DirectCast(ex, PostgresException).SqlState
            Case PostgresErrorCodes.UndefinedTable, PostgresErrorCodes.InvalidSchemaName : Return 208
            Case PostgresErrorCodes.UndefinedColumn : Return 207
            Case PostgresErrorCodes.SyntaxError : Return 102
            Case PostgresErrorCodes.UndefinedFunction : Return 4121
            Case PostgresErrorCodes.DuplicateTable, PostgresErrorCodes.DuplicateFunction, PostgresErrorCodes.DuplicateObject : Return 2714
            Case PostgresErrorCodes.UniqueViolation : Return 2627
            Case PostgresErrorCodes.NotNullViolation : Return 515
            Case PostgresErrorCodes.ForeignKeyViolation : Return 547
            Case PostgresErrorCodes.InvalidTextRepresentation, PostgresErrorCodes.InvalidDatetimeFormat, PostgresErrorCodes.DatetimeFieldOverflow : Return 245
            Case PostgresErrorCodes.NumericValueOutOfRange : Return 8115
            Case PostgresErrorCodes.StringDataRightTruncation : Return 8152
            Case PostgresErrorCodes.DivisionByZero : Return 8134
            Case PostgresErrorCodes.InvalidCatalogName : Return 911
            Case PostgresErrorCodes.DatatypeMismatch, PostgresErrorCodes.CannotCoerce : Return 206
        End Select
        Return 50000
    End Function

    ' Runs one statement; writes its result set and returns its row count (-1: none).
    Private Function RunStatement(toks As List(Of Tok), ps As List(Of Param), ByRef curCmd As Integer) As Long
        Dim first = toks(0)
        If first.Kw("USE") AndAlso toks.Count = 2 AndAlso toks(1).Kind = TokKind.Name Then
            Dim db = toks(1).Parts.Last(), old = _db
            ' SQL Server permits USE inside an open transaction, but here it fails, because OpenPg
            ' would replace the PostgreSQL connection that holds the transaction.
            If _tx IsNot Nothing Then Throw New TranslateException(50000, "USE inside a transaction is not supported by the SQL Server stand-in.")
            Try
                OpenPg(db)
            Catch ex As NpgsqlException
                Throw New TranslateException(911, $"Database '{db}' does not exist. Make sure that the name is entered correctly.")
            End Try
            EnvString(1, db, old)
            WriteMessage(&HAB, 5701, 0, $"Changed database context to '{db}'.")
            Return -1
        End If
        ' Only FMTONLY and NOCOUNT take effect, so any other SET statement that reaches this
        ' branch is accepted and changes nothing, where SQL Server applies the option.
        If first.Kw("SET") AndAlso toks.Count >= 2 AndAlso toks(1).Kind = TokKind.Name Then
            Dim onOff = toks.Last().Kw("ON")
            If toks(1).Kw("FMTONLY") Then _fmtOnly = onOff
            If toks(1).Kw("NOCOUNT") Then _noCount = onOff
            Return -1
        End If
        If first.Kw("BEGIN") AndAlso toks.Count >= 2 AndAlso toks(1).Kw("TRAN", "TRANSACTION") Then
            BeginTx(Data.IsolationLevel.ReadCommitted)
            Return -1
        End If
        If first.Kw("COMMIT", "ROLLBACK") AndAlso (toks.Count = 1 OrElse toks(1).Kw("TRAN", "TRANSACTION", "WORK")) Then
            EndTx(first.Kw("COMMIT"))
            Return -1
        End If

        Dim tr As New Translator With {.CurDb = _pgDb, .LastIdentity = _lastIdentity}
        tr.ParamNames.AddRange(ps.Select(Function(x) x.Name))
        Dim sql = tr.Translate(toks)
        curCmd = If(tr.Kind = "SELECT", &HC1, If(tr.Kind = "INSERT", &HC3, If(tr.Kind = "DELETE", &HC4, If(tr.Kind = "UPDATE", &HC5, 0))))
        ' Under FMTONLY a statement other than SELECT is skipped, but a SELECT still runs in
        ' PostgreSQL and WriteResult only drops its rows, whereas SQL Server returns the metadata
        ' without running the query.
        If _fmtOnly AndAlso tr.Kind <> "SELECT" Then Return -1
        For Each f In tr.Foreign.Distinct(New ArrayComparer)
            EnsureForeign(f(0), f(1))
        Next
        Dim idCol As String = Nothing
        If tr.InsertTable IsNot Nothing Then
            idCol = IdentityColumn(tr.InsertTable)
            If idCol IsNot Nothing Then sql &= " RETURNING """ & idCol & """"
        End If
        If LogSql Then Console.WriteLine($"[{_spid}]   pg: {sql}")
        For attempt = 1 To 2
            If _tx IsNot Nothing Then _tx.Save("jk_stmt")
            Try
                Dim count As Long = -1
                Using cmd As New NpgsqlCommand(sql, _pg, _tx)
                    For Each k In tr.UsedParams
                        Dim prm = ps(k)
                        Dim np As New NpgsqlParameter With {.Value = prm.Value}
                        If prm.Type = NpgsqlDbType.Unknown AndAlso attempt = 2 Then np.DataTypeName = "citext" Else np.NpgsqlDbType = prm.Type
                        cmd.Parameters.Add(np)
                    Next
                    Using rd = cmd.ExecuteReader()
                        If idCol IsNot Nothing Then
                            count = 0
                            While rd.Read()
                                count += 1 : _lastIdentity = rd.GetValue(0)
                            End While
                        ElseIf rd.FieldCount > 0 Then
                            count = WriteResult(rd, tr.Names)
                            curCmd = &HC1
                        Else
                            count = rd.RecordsAffected
                        End If
                    End Using
                End Using
                If tr.NewNames.Count > 0 Then RememberNames(tr.NewNames)
                If _tx IsNot Nothing Then _tx.Release("jk_stmt")
                If tr.Kind = "CREATE" OrElse tr.Kind = "DROP" OrElse tr.Kind = "ALTER" Then Return -1
                Return count
            Catch ex As PostgresException When _tx IsNot Nothing OrElse (ex.SqlState = PostgresErrorCodes.IndeterminateDatatype AndAlso attempt = 1)
                If _tx IsNot Nothing Then _tx.Rollback("jk_stmt")
                If Not (ex.SqlState = PostgresErrorCodes.IndeterminateDatatype AndAlso attempt = 1) Then Throw
            End Try
        Next
        Return -1
    End Function

    Private Class ArrayComparer
        Implements IEqualityComparer(Of String())
        Public Overloads Function Equals(x() As String, y() As String) As Boolean Implements IEqualityComparer(Of String()).Equals
            Return x.SequenceEqual(y)
        End Function
        Public Overloads Function GetHashCode(obj() As String) As Integer Implements IEqualityComparer(Of String()).GetHashCode
            Return String.Join(".", obj).GetHashCode()
        End Function
    End Class

    Private Sub RememberNames(names As List(Of String))
        For Each n In names
            Using cmd As New NpgsqlCommand("INSERT INTO public.jk_names (lname, name) VALUES ($1, $2) ON CONFLICT (lname) DO UPDATE SET name = excluded.name", _pg, _tx)
                cmd.Parameters.Add(New NpgsqlParameter With {.Value = n.ToLowerInvariant()})
                cmd.Parameters.Add(New NpgsqlParameter With {.Value = n})
                cmd.ExecuteNonQuery()
            End Using
            Spell(n.ToLowerInvariant()) = n
        Next
    End Sub

    Private Function IdentityColumn(table As String) As String
        Dim key = _pgDb & "|" & table.ToLowerInvariant()
        Dim col As String = Nothing
        If IdentityCols.TryGetValue(key, col) Then Return col
        Using cmd As New NpgsqlCommand("SELECT a.attname::text FROM pg_attribute a WHERE a.attrelid = to_regclass($1) AND a.attidentity <> '' AND NOT a.attisdropped LIMIT 1", _pg, _tx)
            cmd.Parameters.Add(New NpgsqlParameter With {.Value = table})
            col = TryCast(cmd.ExecuteScalar(), String)
        End Using
        If col IsNot Nothing Then IdentityCols(key) = col
        Return col
    End Function

    ' <db>.<schema>.x from another database: a postgres_fdw foreign schema jkx_<db>_<schema>, made once.
    Private Sub EnsureForeign(db As String, schema As String)
        If Not Regex.IsMatch(db & schema, "^[a-z0-9_]+$") Then Throw New TranslateException(911, $"Database '{db}' does not exist. Make sure that the name is entered correctly.")
        Dim local = $"jkx_{db}_{schema}"
        SyncLock ForeignLock
            Using c As New NpgsqlConnection(New NpgsqlConnectionStringBuilder With {.Host = PgHost, .Port = PgPort, .Username = "postgres", .Database = _pgDb, .Pooling = False}.ConnectionString)
                c.Open()
                Using cmd As New NpgsqlCommand("SELECT count(*) FROM pg_namespace WHERE nspname = $1", c)
                    cmd.Parameters.Add(New NpgsqlParameter With {.Value = local})
                    If CLng(cmd.ExecuteScalar()) > 0 Then Return
                End Using
                Using cmd As New NpgsqlCommand("SELECT count(*) FROM pg_database WHERE datname = $1", c)
                    cmd.Parameters.Add(New NpgsqlParameter With {.Value = db})
                    If CLng(cmd.ExecuteScalar()) = 0 Then Throw New TranslateException(911, $"Database '{db}' does not exist. Make sure that the name is entered correctly.")
                End Using
                For Each s In {"CREATE EXTENSION IF NOT EXISTS postgres_fdw",
                               $"CREATE SERVER IF NOT EXISTS jkx_{db} FOREIGN DATA WRAPPER postgres_fdw OPTIONS (host '{PgHost}', port '{PgPort}', dbname '{db}')",
                               $"CREATE USER MAPPING IF NOT EXISTS FOR CURRENT_USER SERVER jkx_{db} OPTIONS (user 'postgres')",
                               $"CREATE SCHEMA {local}",
                               $"IMPORT FOREIGN SCHEMA {schema} FROM SERVER jkx_{db} INTO {local}"}
                    Using cmd As New NpgsqlCommand(s, c)
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            End Using
        End SyncLock
    End Sub

    ' ---------------------------------------------------------------- results
    Private Function WriteResult(rd As NpgsqlDataReader, names As List(Of String)) As Long
        Dim n = rd.FieldCount
        Dim cols(n - 1) As Col
        ' names: as the query spells them; star columns and unknown ones as the schema spells them
        Dim stars = If(names Is Nothing, -1, names.Where(Function(x) x Is Nothing).Count())
        Dim starAt = If(stars = 1, names.IndexOf(Nothing), -1), starCount = n - If(names Is Nothing, 0, names.Count - 1)
        For i = 0 To n - 1
            Dim nm As String
            If names IsNot Nothing AndAlso stars = 0 AndAlso names.Count = n Then
                nm = names(i)
            ElseIf starAt >= 0 AndAlso starCount >= 0 AndAlso (i < starAt OrElse i >= starAt + starCount) Then
                nm = names(If(i < starAt, i, i - starCount + 1))
            Else
                nm = rd.GetName(i)
                Dim sp As String = Nothing
                If Spell.TryGetValue(nm.ToLowerInvariant(), sp) Then nm = sp
            End If
            Dim c As New Col With {.Name = nm}
            Dim ft = rd.GetFieldType(i)
            If ft Is GetType(Integer) Then
                c.Kind = ColKind.Int : c.Size = 4
            ElseIf ft Is GetType(Short) OrElse ft Is GetType(Byte) Then
                c.Kind = ColKind.Int : c.Size = 2
            ElseIf ft Is GetType(Long) OrElse ft Is GetType(UInteger) Then
                c.Kind = ColKind.Int : c.Size = 8
            ElseIf ft Is GetType(Boolean) Then
                c.Kind = ColKind.Bit
            ElseIf ft Is GetType(Double) OrElse ft Is GetType(Single) Then
                c.Kind = ColKind.Flt
            ElseIf ft Is GetType(Decimal) Then
                c.Kind = ColKind.Dec : c.Prec = -1
                Dim typmod = TypeModifier(rd, i)
                If typmod >= 4 Then c.Prec = ((typmod - 4) >> 16) And &HFFFF : c.Scale = (typmod - 4) And &HFFFF
            ElseIf ft Is GetType(DateTime) OrElse ft Is GetType(DateTimeOffset) OrElse ft Is GetType(DateOnly) Then
                ' Date and timestamp columns are all sent as datetime, whose time is kept in 1/300
                ' second ticks, so a date comes back with a midnight time and finer fractions are
                ' rounded, unlike SQL Server's date and datetime2 types.
                c.Kind = ColKind.DateTime
            Else
                ' Any other column is sent as nvarchar with a declared length of 8000 bytes, or as
                ' nvarchar(max) once one of its values passes 4000 characters, whatever its schema
                ' type, while SQL Server reports the declared type, such as varchar or char.
                c.Kind = ColKind.NVar
            End If
            cols(i) = c
        Next
        Dim rows As New List(Of Object())
        While rd.Read()
            Dim r(n - 1) As Object
            For i = 0 To n - 1
                Dim v = rd.GetValue(i)
                If v Is DBNull.Value Then
                ElseIf cols(i).Kind = ColKind.NVar Then
                    v = If(TypeOf v Is String, v, Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))
                    If CStr(v).Length > 4000 Then cols(i).Kind = ColKind.NVarMax
                ElseIf TypeOf v Is DateOnly Then
                    v = DirectCast(v, DateOnly).ToDateTime(TimeOnly.MinValue)
                ElseIf TypeOf v Is DateTimeOffset Then
                    v = DirectCast(v, DateTimeOffset).UtcDateTime
                ElseIf cols(i).Kind = ColKind.Dec AndAlso cols(i).Prec < 0 Then
                    cols(i).Scale = Math.Max(cols(i).Scale, (Decimal.GetBits(CDec(v))(3) >> 16) And 255)
                End If
                r(i) = v
            Next
            If Not _fmtOnly Then rows.Add(r)
        End While
        For Each c In cols
            If c.Kind = ColKind.Dec AndAlso c.Prec < 0 Then c.Prec = 38
        Next
        ' COLMETADATA
        _w.Write(CByte(&H81)) : _w.Write(CUShort(n))
        For Each c In cols
            _w.Write(0) : _w.Write(CUShort(&H9))
            Select Case c.Kind
                Case ColKind.Int : _w.Write(CByte(&H26)) : _w.Write(CByte(c.Size))
                Case ColKind.Bit : _w.Write(CByte(&H68)) : _w.Write(CByte(1))
                Case ColKind.Flt : _w.Write(CByte(&H6D)) : _w.Write(CByte(8))
                Case ColKind.Dec : _w.Write(CByte(&H6A)) : _w.Write(CByte(DecBytes(c.Prec) + 1)) : _w.Write(CByte(c.Prec)) : _w.Write(CByte(c.Scale))
                Case ColKind.DateTime : _w.Write(CByte(&H6F)) : _w.Write(CByte(8))
                Case ColKind.NVar : _w.Write(CByte(&HE7)) : _w.Write(CUShort(8000)) : _w.Write(Collation)
                Case ColKind.NVarMax : _w.Write(CByte(&HE7)) : _w.Write(UShort.MaxValue) : _w.Write(Collation)
            End Select
            BVarChar(c.Name)
        Next
        For Each r In rows
            _w.Write(CByte(&HD1))
            For i = 0 To n - 1
                WriteValue(cols(i), r(i))
            Next
        Next
        Return rows.Count
    End Function

    ' numeric(p,s) of a result column: Npgsql keeps the type modifier in its internal row description.
    Private Shared ReadOnly RowDescription As Reflection.FieldInfo = GetType(NpgsqlDataReader).GetField("RowDescription", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)

    Private Shared Function TypeModifier(rd As NpgsqlDataReader, i As Integer) As Integer
        Try
            Dim desc = RowDescription?.GetValue(rd)
            Dim fd = TryCast(desc?.GetType().GetProperty("Item")?.GetValue(desc, {i}), BackendMessages.FieldDescription)
            Return If(fd Is Nothing, -1, fd.TypeModifier)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Private Shared Function DecBytes(prec As Integer) As Integer
        Return If(prec <= 9, 4, If(prec <= 19, 8, If(prec <= 28, 12, 16)))
    End Function

    Private Sub WriteValue(c As Col, v As Object)
        Dim isNull = v Is DBNull.Value
        Select Case c.Kind
            Case ColKind.Int
                If isNull Then _w.Write(CByte(0)) : Return
                _w.Write(CByte(c.Size))
                If c.Size = 2 Then _w.Write(Convert.ToInt16(v)) Else If c.Size = 4 Then _w.Write(Convert.ToInt32(v)) Else _w.Write(Convert.ToInt64(v))
            Case ColKind.Bit
                If isNull Then _w.Write(CByte(0)) : Return
                _w.Write(CByte(1)) : _w.Write(CByte(If(CBool(v), 1, 0)))
            Case ColKind.Flt
                If isNull Then _w.Write(CByte(0)) : Return
                _w.Write(CByte(8)) : _w.Write(Convert.ToDouble(v))
            Case ColKind.Dec
                If isNull Then _w.Write(CByte(0)) : Return
                Dim d = CDec(v)
                Dim bits = Decimal.GetBits(d)
                Dim sc = (bits(3) >> 16) And 255
                Dim raw(11) As Byte
                Buffer.BlockCopy(bits, 0, raw, 0, 12)
                Dim mag As New BigInteger(raw, isUnsigned:=True)
                If sc < c.Scale Then mag *= BigInteger.Pow(10, c.Scale - sc)
                If sc > c.Scale Then mag = (mag + 5 * BigInteger.Pow(10, sc - c.Scale - 1)) / BigInteger.Pow(10, sc - c.Scale)
                Dim nb = DecBytes(c.Prec)
                Dim b(nb - 1) As Byte
                Dim mb = mag.ToByteArray(isUnsigned:=True)
                Array.Copy(mb, b, Math.Min(mb.Length, nb))
                _w.Write(CByte(nb + 1)) : _w.Write(CByte(If(d < 0, 0, 1))) : _w.Write(b)
            Case ColKind.DateTime
                If isNull Then _w.Write(CByte(0)) : Return
                Dim dt = CDate(v)
                Dim days = (dt.Date - New DateTime(1900, 1, 1)).Days
                Dim ticks = CLng(Math.Round(dt.TimeOfDay.Ticks / (TimeSpan.TicksPerSecond / 300.0)))
                If ticks >= 300L * 86400 Then days += 1 : ticks = 0
                _w.Write(CByte(8)) : _w.Write(days) : _w.Write(CUInt(ticks))
            Case ColKind.NVar
                If isNull Then _w.Write(UShort.MaxValue) : Return
                Dim b = Encoding.Unicode.GetBytes(CStr(v))
                _w.Write(CUShort(b.Length)) : _w.Write(b)
            Case ColKind.NVarMax
                If isNull Then _w.Write(ULong.MaxValue) : Return
                Dim b = Encoding.Unicode.GetBytes(CStr(v))
                _w.Write(CULng(b.Length))
                If b.Length > 0 Then _w.Write(b.Length) : _w.Write(b)
                _w.Write(0)
        End Select
    End Sub
End Class
