' Stand-in for the SQL Server on the PC that the sync screen (F_Sincronizacao / F_Sync) reaches through
' System.Data.SqlClient. Written for this project from the MS-TDS documentation (not the vendor's code):
' a small TDS 7.2-7.4 server on 127.0.0.1 (no encryption, any login accepted) that keeps each database
' as an SQLite file "<folder>/<database>.sqlite" and runs the SQL it receives through the SQL Server
' Compact stand-in (SqlServerCe.vb), so both sides speak one dialect. The database Q_KILOMETER_BDSQL is
' created from PcSchema.sql on the first start.
' Start: mono KilometerStubs.exe [port (1433)] [data folder (PCData beside the exe)]

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Data.SqlServerCe

Namespace KilometerStubs

    ''' <summary>The server: a listener thread and one thread per client connection.</summary>
    Public Class SqlServerStandIn
        Public Const DefaultDatabase As String = "Q_KILOMETER_BDSQL"
        Public Const FileExtension As String = ".sqlite"

        Private m_Listener As TcpListener
        Private m_Thread As Thread
        Private m_Stopping As Boolean
        Private ReadOnly m_Sessions As New List(Of TdsSession)
        Private ReadOnly m_FileLock As New Object
        Private m_Port As Integer
        Private m_Folder As String

        ''' <summary>Command line: [port] [data folder]. Runs until the process ends.</summary>
        Public Shared Sub Main(ByVal args As String())
            Dim port As Integer = 1433
            Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PCData")
            If args.Length > 0 AndAlso args(0).Trim <> "" Then port = CInt(args(0))
            If args.Length > 1 AndAlso args(1).Trim <> "" Then folder = args(1)
            Dim srv As SqlServerStandIn = Start(port, folder)
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & srv.Port & ", databases in " & srv.Folder)
            srv.m_Thread.Join()
        End Sub

        ''' <summary>Starts a server on a background thread (port 0: any free port, see Port). Creates
        ''' Q_KILOMETER_BDSQL from PcSchema.sql when its file does not exist.</summary>
        Public Shared Function Start(ByVal port As Integer, ByVal folder As String) As SqlServerStandIn
            Dim srv As New SqlServerStandIn
            srv.m_Folder = Path.GetFullPath(folder)
            Directory.CreateDirectory(srv.m_Folder)
            If Not srv.DatabaseExists(DefaultDatabase) Then srv.CreateDatabase(DefaultDatabase, FindSchemaFile())
            ' Binds only the loopback address, so unlike SQL Server, which listens on the
            ' machine's network addresses, it takes no connections from other machines.
            srv.m_Listener = New TcpListener(IPAddress.Loopback, port)
            srv.m_Listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            srv.m_Listener.Start()
            srv.m_Port = CType(srv.m_Listener.LocalEndpoint, IPEndPoint).Port
            srv.m_Thread = New Thread(AddressOf srv.AcceptLoop)
            srv.m_Thread.IsBackground = True
            srv.m_Thread.Name = "SqlServerStandIn"
            srv.m_Thread.Start()
            Return srv
        End Function

        Public ReadOnly Property Port As Integer
            Get
                Return m_Port
            End Get
        End Property

        Public ReadOnly Property Folder As String
            Get
                Return m_Folder
            End Get
        End Property

        ''' <summary>Stops listening, closes every client connection and waits (at most 5 s) for their
        ''' threads to release the database files. In-process clients lose their pooled connections to
        ''' this server, so SqlClient's pools are cleared too.</summary>
        Public Sub [Stop]()
            m_Stopping = True
            Try
                m_Listener.Stop()
            Catch
            End Try
            Dim sessions As TdsSession()
            SyncLock m_Sessions
                sessions = m_Sessions.ToArray()
            End SyncLock
            For Each s As TdsSession In sessions
                s.Abort()
            Next
            Dim until As Date = Date.UtcNow.AddSeconds(5)
            For Each s As TdsSession In sessions
                If s.Worker IsNot Nothing AndAlso s.Worker IsNot Thread.CurrentThread Then s.Worker.Join(CInt(Math.Max(0, (until - Date.UtcNow).TotalMilliseconds)))
            Next
            If m_Thread IsNot Nothing AndAlso Thread.CurrentThread IsNot m_Thread Then m_Thread.Join(2000)
            Data.SqlClient.SqlConnection.ClearAllPools()
        End Sub

        Friend ReadOnly Property Stopping As Boolean
            Get
                Return m_Stopping
            End Get
        End Property

        ''' <summary>The SQLite file of a database (names compare without case), existing or not.</summary>
        Public Function DatabasePath(ByVal name As String) As String
            If Directory.Exists(m_Folder) Then
                For Each f As String In Directory.GetFiles(m_Folder, "*" & FileExtension)
                    If String.Equals(Path.GetFileNameWithoutExtension(f), name, StringComparison.OrdinalIgnoreCase) Then Return f
                Next
            End If
            Return Path.Combine(m_Folder, name & FileExtension)
        End Function

        Public Function DatabaseExists(ByVal name As String) As Boolean
            If name Is Nothing OrElse Not Regex.IsMatch(name, "^[A-Za-z0-9_\-\$#@ ]{1,128}$") Then Return False
            Dim p As String = DatabasePath(name)
            Return File.Exists(p) AndAlso New FileInfo(p).Length > 0
        End Function

        ''' <summary>Creates a database file (replacing an empty one), running a schema file's statements.</summary>
        Public Sub CreateDatabase(ByVal name As String, Optional ByVal schemaFile As String = Nothing)
            SyncLock m_FileLock
                Dim p As String = DatabasePath(name)
                If File.Exists(p) Then File.Delete(p)
                Dim cs As String = "data source = " & p
                Using eng As New SqlCeEngine(cs)
                    eng.CreateDatabase()
                End Using
                If schemaFile Is Nothing Then Return
                Using cn As New SqlCeConnection(cs)
                    cn.Open()
                    For Each stmt As String In SplitStatements(File.ReadAllText(schemaFile))
                        Using cmd As New SqlCeCommand(stmt, cn)
                            cmd.ExecuteNonQuery()
                        End Using
                    Next
                End Using
            End SyncLock
        End Sub

        ''' <summary>PcSchema.sql beside the exe (or this assembly), in a folder above it, or in a stubs/ folder
        ''' above it (the source folder, when run from bin/ or from tests/).</summary>
        Public Shared Function FindSchemaFile() As String
            For Each start As String In {AppDomain.CurrentDomain.BaseDirectory, Path.GetDirectoryName(GetType(SqlServerStandIn).Assembly.Location)}
                Dim dir As New DirectoryInfo(start)
                For i As Integer = 0 To 8
                    If dir Is Nothing Then Exit For
                    For Each cand As String In {Path.Combine(dir.FullName, "PcSchema.sql"), Path.Combine(dir.FullName, "stubs", "PcSchema.sql")}
                        If File.Exists(cand) Then Return cand
                    Next
                    dir = dir.Parent
                Next
            Next
            Throw New FileNotFoundException("PcSchema.sql not found beside " & AppDomain.CurrentDomain.BaseDirectory & " or above it.")
        End Function

        Private Sub AcceptLoop()
            Do While Not m_Stopping
                Dim client As TcpClient
                Try
                    client = m_Listener.AcceptTcpClient()
                Catch
                    Exit Do
                End Try
                Dim s As New TdsSession(Me, client)
                SyncLock m_Sessions
                    If m_Stopping Then
                        client.Close()
                        Exit Do
                    End If
                    m_Sessions.Add(s)
                End SyncLock
                s.Worker = New Thread(AddressOf s.Run)
                s.Worker.IsBackground = True
                s.Worker.Start()
            Loop
        End Sub

        Friend Sub Ended(ByVal s As TdsSession)
            SyncLock m_Sessions
                m_Sessions.Remove(s)
            End SyncLock
        End Sub

        Friend Function OpenDatabase(ByVal name As String) As SqlCeConnection
            SyncLock m_FileLock
                If Not DatabaseExists(name) Then Return Nothing
                Dim cn As New SqlCeConnection("data source = " & DatabasePath(name))
                cn.Open()
                Return cn
            End SyncLock
        End Function

        ''' <summary>Splits a batch on ; (outside quotes, brackets and comments).</summary>
        Public Shared Function SplitStatements(ByVal sql As String) As List(Of String)
            Dim list As New List(Of String)
            Dim sb As New StringBuilder
            Dim i As Integer = 0
            Do While i < sql.Length
                Dim c As Char = sql(i)
                If c = "'"c OrElse c = """"c OrElse c = "["c Then
                    Dim close As Char = If(c = "["c, "]"c, c)
                    Dim j As Integer = i + 1
                    Do While j < sql.Length
                        If sql(j) = close Then
                            If j + 1 < sql.Length AndAlso sql(j + 1) = close Then j += 1 Else Exit Do
                        End If
                        j += 1
                    Loop
                    j = Math.Min(j, sql.Length - 1)
                    sb.Append(sql, i, j - i + 1)
                    i = j + 1
                ElseIf c = "-"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "-"c Then
                    Dim j As Integer = sql.IndexOf(ChrW(10), i)
                    i = If(j < 0, sql.Length, j)
                ElseIf c = ";"c Then
                    If sb.ToString.Trim <> "" Then list.Add(sb.ToString.Trim)
                    sb.Length = 0
                    i += 1
                Else
                    sb.Append(c)
                    i += 1
                End If
            Loop
            If sb.ToString.Trim <> "" Then list.Add(sb.ToString.Trim)
            Return list
        End Function
    End Class

    ''' <summary>Builds a TDS message (little-endian) and sends it as packets.</summary>
    Friend Class TdsWriter
        Public ReadOnly Buf As New MemoryStream

        Public Sub B(ByVal v As Integer)
            Buf.WriteByte(CByte(v And &HFF))
        End Sub
        Public Sub U16(ByVal v As Integer)
            B(v) : B(v >> 8)
        End Sub
        Public Sub I32(ByVal v As Integer)
            Bytes(BitConverter.GetBytes(v))
        End Sub
        Public Sub I64(ByVal v As Long)
            Bytes(BitConverter.GetBytes(v))
        End Sub
        Public Sub Bytes(ByVal d As Byte())
            Buf.Write(d, 0, d.Length)
        End Sub
        Public Sub BVarChar(ByVal s As String)
            s = If(s, "")
            If s.Length > 255 Then s = s.Substring(0, 255)
            B(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
        End Sub
        Public Sub UsVarChar(ByVal s As String)
            s = If(s, "")
            U16(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
        End Sub
        ''' <summary>A token whose body is preceded by its USHORT length.</summary>
        Public Sub Token(ByVal tok As Integer, ByVal body As TdsWriter)
            B(tok) : U16(CInt(body.Buf.Length)) : Bytes(body.Buf.ToArray())
        End Sub

        Public Sub SendTo(ByVal stream As Stream, ByVal packetSize As Integer, ByVal spid As Integer)
            Dim data As Byte() = Buf.ToArray()
            Dim room As Integer = packetSize - 8, pos As Integer = 0, id As Integer = 1
            Do
                Dim n As Integer = Math.Min(room, data.Length - pos)
                Dim last As Boolean = pos + n >= data.Length
                Dim hdr As Byte() = {4, CByte(If(last, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), CByte(spid >> 8), CByte(spid And &HFF), CByte(id And &HFF), 0}
                stream.Write(hdr, 0, 8)
                stream.Write(data, pos, n)
                pos += n : id += 1
                If last Then Exit Do
            Loop
            stream.Flush()
        End Sub
    End Class

    ''' <summary>Reads a TDS request payload.</summary>
    Friend Class TdsReader
        Public ReadOnly D As Byte()
        Public Pos As Integer

        Public Sub New(ByVal data As Byte())
            D = data
        End Sub
        Public ReadOnly Property AtEnd As Boolean
            Get
                Return Pos >= D.Length
            End Get
        End Property
        Private Sub Need(ByVal n As Integer)
            If n < 0 OrElse Pos + n > D.Length Then Throw New InvalidDataException("Truncated TDS message.")
        End Sub
        Public Function B() As Integer
            Need(1) : Pos += 1 : Return D(Pos - 1)
        End Function
        Public Function U16() As Integer
            Need(2) : Pos += 2 : Return D(Pos - 2) Or (CInt(D(Pos - 1)) << 8)
        End Function
        Public Function I32() As Integer
            Need(4) : Pos += 4 : Return BitConverter.ToInt32(D, Pos - 4)
        End Function
        Public Function U32() As UInteger
            Need(4) : Pos += 4 : Return BitConverter.ToUInt32(D, Pos - 4)
        End Function
        Public Function I64() As Long
            Need(8) : Pos += 8 : Return BitConverter.ToInt64(D, Pos - 8)
        End Function
        Public Function Bytes(ByVal n As Integer) As Byte()
            Need(n)
            Dim r(n - 1) As Byte
            Array.Copy(D, Pos, r, 0, n) : Pos += n
            Return r
        End Function
        Public Function Ucs(ByVal chars As Integer) As String
            Return Encoding.Unicode.GetString(Bytes(chars * 2))
        End Function
        Public Function BVarChar() As String
            Return Ucs(B())
        End Function
        ''' <summary>Skips ALL_HEADERS (TDS 7.2+) when present.</summary>
        Public Sub SkipAllHeaders()
            If D.Length >= 4 Then
                Dim total As Integer = BitConverter.ToInt32(D, 0)
                If total >= 4 AndAlso total <= D.Length AndAlso D.Length >= 8 AndAlso BitConverter.ToInt32(D, 4) <= total - 4 Then Pos = total
            End If
        End Sub
    End Class

    ''' <summary>An SQL Server error to send as an ERROR token.</summary>
    Friend Class TdsError
        Inherits Exception
        Public ReadOnly Number As Integer, Severity As Integer
        Public Sub New(ByVal number As Integer, ByVal message As String, Optional ByVal severity As Integer = 16)
            MyBase.New(message)
            Me.Number = number : Me.Severity = severity
        End Sub
    End Class

    ''' <summary>One client connection: PRELOGIN, LOGIN7, then SQL batches, RPCs, attentions.</summary>
    Friend Class TdsSession
        Private Shared s_NextSpid As Integer = 51
        ' SQL_Latin1_General_CP1_CI_AS: LCID 0x0409, case/accent/kana/width flags, sort id 52.
        Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
        Private Const DoneMore As Integer = 1, DoneError As Integer = 2, DoneCount As Integer = &H10, DoneAttn As Integer = &H20

        Public Worker As Thread
        Private ReadOnly m_Server As SqlServerStandIn
        Private ReadOnly m_Client As TcpClient
        Private m_Stream As NetworkStream
        Private ReadOnly m_Spid As Integer
        Private m_PacketSize As Integer = 4096
        Private m_TdsVersion As UInteger = &H74000004UI
        Private m_Db As String, m_User As String = ""
        Private m_Conn As SqlCeConnection
        Private m_Status As Integer

        Public Sub New(ByVal server As SqlServerStandIn, ByVal client As TcpClient)
            m_Server = server
            m_Client = client
            m_Spid = Interlocked.Increment(s_NextSpid)
        End Sub

        Public Sub Abort()
            Try
                m_Client.Close()
            Catch
            End Try
        End Sub

        Public Sub Run()
            Try
                m_Client.NoDelay = True
                m_Stream = m_Client.GetStream()
                Do While Not m_Server.Stopping
                    Dim type As Integer
                    Dim msg As Byte() = ReadMessage(type)
                    If msg Is Nothing Then Exit Do
                    Dim w As New TdsWriter
                    If (m_Status And &H18) <> 0 Then ResetSession(w)
                    Select Case type
                        Case &H12 : PreLogin(w)
                        Case &H10
                            If Not Login(New TdsReader(msg), w) Then
                                w.SendTo(m_Stream, m_PacketSize, m_Spid)
                                Exit Do
                            End If
                        Case &H1 : Batch(New TdsReader(msg), w)
                        Case &H3 : Rpc(New TdsReader(msg), w)
                        ' Nothing is cancelled here, because a request always runs to its end
                        ' before the next message is read; an attention only gets a DONE with the
                        ' attention bit, while SQL Server stops the request still running.
                        Case &H6 : Done(w, &HFD, DoneAttn, 0, 0)
                        Case Else
                            SendError(w, New TdsError(40000, "Unsupported TDS request type " & type & "."))
                            Done(w, &HFD, DoneError, 0, 0)
                    End Select
                    w.SendTo(m_Stream, m_PacketSize, m_Spid)
                Loop
            Catch ex As IOException
            Catch ex As SocketException
            Catch ex As ObjectDisposedException
            Catch ex As Exception
                Console.Error.WriteLine("SQL Server stand-in: " & ex.ToString)
            Finally
                If m_Conn IsNot Nothing Then m_Conn.Close()
                Abort()
                m_Server.Ended(Me)
            End Try
        End Sub

        ''' <summary>Reads packets up to the end of a message; Nothing when the client has gone.</summary>
        Private Function ReadMessage(ByRef type As Integer) As Byte()
            Dim ms As New MemoryStream
            Dim hdr(7) As Byte
            For n As Integer = 1 To 100000
                If Not ReadFully(hdr, 8) Then Return Nothing
                type = hdr(0)
                If n = 1 Then m_Status = hdr(1)
                Dim len As Integer = (CInt(hdr(2)) << 8) Or hdr(3)
                If len < 8 Then Return Nothing
                Dim body(len - 9) As Byte
                If Not ReadFully(body, len - 8) Then Return Nothing
                ms.Write(body, 0, body.Length)
                If (hdr(1) And 1) <> 0 Then Return ms.ToArray()
            Next
            Return Nothing
        End Function

        Private Function ReadFully(ByVal buf As Byte(), ByVal count As Integer) As Boolean
            Dim got As Integer = 0
            Do While got < count
                Dim n As Integer = m_Stream.Read(buf, got, count - got)
                If n <= 0 Then Return False
                got += n
            Loop
            Return True
        End Function

#Region "Login"
        Private Sub PreLogin(ByVal w As TdsWriter)
            ' Options: VERSION (11.0.2100), ENCRYPTION = ENCRYPT_NOT_SUP, INSTOPT = 0, THREADID (empty), MARS = off.
            Dim opts As Byte()() = {New Byte() {11, 0, 8, 52, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
            ' The reply always refuses encryption and always turns MARS off, whatever the client
            ' asks for, where SQL Server can offer both.
            Dim ids As Integer() = {0, 1, 2, 3, 4}
            Dim offset As Integer = ids.Length * 5 + 1
            For i As Integer = 0 To ids.Length - 1
                w.B(ids(i)) : w.B(offset >> 8) : w.B(offset) : w.B(opts(i).Length >> 8) : w.B(opts(i).Length)
                offset += opts(i).Length
            Next
            w.B(&HFF)
            For Each o As Byte() In opts
                w.Bytes(o)
            Next
        End Sub

        Private Function Login(ByVal r As TdsReader, ByVal w As TdsWriter) As Boolean
            Dim d As Byte() = r.D
            ' Any user name and password are accepted, and the password field is never read,
            ' whereas SQL Server checks the login before answering.
            Dim ver As UInteger = BitConverter.ToUInt32(d, 4)
            ' A client TDS version outside 7.2 to 7.4 leaves the acknowledged version at 7.4; SQL
            ' Server instead answers with a lower version that it shares with the client.
            If ver >= &H72000000UI AndAlso ver <= &H74000004UI Then m_TdsVersion = ver
            Dim pkt As Integer = BitConverter.ToInt32(d, 8)
            Dim field = Function(at As Integer) As String
                            Dim off As Integer = BitConverter.ToUInt16(d, at), len As Integer = BitConverter.ToUInt16(d, at + 2)
                            If len = 0 OrElse off + len * 2 > d.Length Then Return ""
                            Return Encoding.Unicode.GetString(d, off, len * 2)
                        End Function
            m_User = field(40)
            Dim db As String = field(68)
            If db.Trim = "" Then db = SqlServerStandIn.DefaultDatabase
            db = db.Trim.Trim("["c, "]"c)
            Try
                m_Conn = m_Server.OpenDatabase(db)
            Catch ex As Exception
                m_Conn = Nothing
            End Try
            If m_Conn Is Nothing Then
                SendError(w, New TdsError(4060, "Cannot open database """ & db & """ requested by the login. The login failed.", 11))
                SendError(w, New TdsError(18456, "Login failed for user '" & m_User & "'.", 14))
                Done(w, &HFD, DoneError, 0, 0)
                Return False
            End If
            m_Db = db
            If pkt >= 512 AndAlso pkt <= 32767 Then m_PacketSize = pkt
            EnvChange(w, 1, m_Db, "master")
            Dim col As New TdsWriter
            col.B(7) : col.B(5) : col.Bytes(Collation) : col.B(0)
            w.Token(&HE3, col)
            EnvChange(w, 2, "us_english", "")
            EnvChange(w, 4, CStr(m_PacketSize), CStr(m_PacketSize))
            Dim ack As New TdsWriter
            ack.B(1)
            ack.B(CInt(m_TdsVersion >> 24)) : ack.B(CInt((m_TdsVersion >> 16) And &HFF)) : ack.B(CInt((m_TdsVersion >> 8) And &HFF)) : ack.B(CInt(m_TdsVersion And &HFF))
            ack.BVarChar("Microsoft SQL Server")
            ack.B(11) : ack.B(0) : ack.B(8) : ack.B(52)
            w.Token(&HAD, ack)
            Done(w, &HFD, 0, 0, 0)
            Return True
        End Function

        ''' <summary>A pooled connection reused by the client.</summary>
        Private Sub ResetSession(ByVal w As TdsWriter)
            ' Only the reset is acknowledged: the open database connection and the user stay as
            ' they were, while SQL Server also resets session state such as SET options and
            ' temporary objects.
            Dim env As New TdsWriter
            env.B(18) : env.B(0) : env.B(0)
            w.Token(&HE3, env)
        End Sub

        Private Sub EnvChange(ByVal w As TdsWriter, ByVal type As Integer, ByVal newValue As String, ByVal oldValue As String)
            Dim e As New TdsWriter
            e.B(type) : e.BVarChar(newValue) : e.BVarChar(oldValue)
            w.Token(&HE3, e)
        End Sub
#End Region

#Region "Tokens"
        Private Sub Done(ByVal w As TdsWriter, ByVal token As Integer, ByVal status As Integer, ByVal curCmd As Integer, ByVal count As Long)
            w.B(token) : w.U16(status) : w.U16(curCmd) : w.I64(count)
        End Sub

        Private Sub SendError(ByVal w As TdsWriter, ByVal err As TdsError)
            Dim e As New TdsWriter
            ' The state is always 1, the line number is always 1 and the server name is the
            ' machine name, while SQL Server reports the real state and the failing line of the
            ' batch.
            e.I32(err.Number) : e.B(1) : e.B(err.Severity)
            e.UsVarChar(err.Message) : e.BVarChar(Environment.MachineName) : e.BVarChar("") : e.I32(1)
            w.Token(&HAA, e)
        End Sub

        ''' <summary>Turns an engine exception into an SQL Server error message.</summary>
        Private Shared Function ToTdsError(ByVal ex As Exception) As TdsError
            If TypeOf ex Is TdsError Then Return DirectCast(ex, TdsError)
            ' Every engine failure becomes error 50000 with severity 16, so clients get none of
            ' the specific error numbers that SQL Server would send for the same failure.
            Return New TdsError(50000, ex.Message)
        End Function
#End Region

#Region "Requests"
        Private Sub Batch(ByVal r As TdsReader, ByVal w As TdsWriter)
            r.SkipAllHeaders()
            Dim sql As String = Encoding.Unicode.GetString(r.D, r.Pos, r.D.Length - r.Pos)
            ' The text is split on semicolons and each statement is run on its own through the
            ' SQLite-backed engine, while SQL Server compiles and runs the whole T-SQL batch as
            ' one unit.
            Dim ok As Boolean = RunStatements(sql, New List(Of SqlCeParameter), w, &HFD, True)
            If ok Then Done(w, &HFD, 0, 0, 0)
        End Sub

        ''' <summary>RPC: sp_executesql, by id or by name; several calls may follow one another.</summary>
        Private Sub Rpc(ByVal r As TdsReader, ByVal w As TdsWriter)
            r.SkipAllHeaders()
            ' Only sp_executesql is known, either by its id 10 or by name; every other procedure,
            ' including sp_prepare, sp_execute and the other special ids, gets error 2812, where
            ' SQL Server would run it.
            Dim procIds As String() = {"", "", "", "", "", "", "", "", "", "", "sp_executesql"}
            Do
                Dim nameLen As Integer = r.U16()
                Dim proc As String
                If nameLen = &HFFFF Then
                    Dim id As Integer = r.U16()
                    proc = If(id < procIds.Length AndAlso procIds(id) <> "", procIds(id), "#" & id)
                Else
                    proc = r.Ucs(nameLen).Trim("["c, "]"c)
                    proc = proc.Substring(proc.LastIndexOf("."c) + 1).ToLowerInvariant()
                End If
                r.U16() ' option flags
                Dim values As New List(Of Object), names As New List(Of String)
                Dim err As TdsError = Nothing
                Try
                    Do While Not r.AtEnd AndAlso r.D(r.Pos) <> &H80 AndAlso r.D(r.Pos) <> &HFF AndAlso r.D(r.Pos) <> &HFE
                        names.Add(r.BVarChar())
                        r.B() ' status flags
                        values.Add(ReadParamValue(r))
                    Loop
                Catch ex As TdsError
                    err = ex
                End Try
                Dim more As Boolean = Not r.AtEnd AndAlso err Is Nothing
                Dim ok As Boolean = False
                Dim stmt As String = Nothing, first As Integer = 0
                Try
                    If err IsNot Nothing Then Throw err
                    Select Case proc
                        Case "sp_executesql" : stmt = ArgText(values, 0) : first = 2
                        Case Else : Throw New TdsError(2812, "Could not find stored procedure '" & proc & "'.")
                    End Select
                    ok = True
                Catch ex As TdsError
                    SendError(w, ex)
                End Try
                If ok Then
                    Dim pars As New List(Of SqlCeParameter)
                    For i As Integer = first To values.Count - 1
                        pars.Add(New SqlCeParameter(names(i), values(i)))
                    Next
                    ok = RunStatements(stmt, pars, w, &HFF, False)
                End If
                If err Is Nothing Then w.B(&H79) : w.I32(If(ok, 0, -6))
                Done(w, &HFE, If(ok, 0, DoneError) Or If(more, DoneMore, 0), 0, 0)
                If Not more Then Exit Do
                r.B() ' batch separator
            Loop
        End Sub

        Private Shared Function ArgText(ByVal values As List(Of Object), ByVal i As Integer) As String
            If values.Count <= i OrElse Not TypeOf values(i) Is String Then Throw New TdsError(214, "Procedure expects parameter '@statement' of type 'ntext/nchar/nvarchar'.")
            Return CStr(values(i))
        End Function

        ''' <summary>Runs each statement of a text; result sets as COLMETADATA/ROW/DONE. Returns False after
        ''' an error (sent, with a final DONE when it is a batch); the caller then sends the final DONE.</summary>
        Private Function RunStatements(ByVal sql As String, ByVal pars As List(Of SqlCeParameter), ByVal w As TdsWriter, ByVal doneToken As Integer, ByVal isBatch As Boolean) As Boolean
            For Each stmt As String In SqlServerStandIn.SplitStatements(sql)
                Dim body As New TdsWriter
                Try
                    RunOne(stmt, pars, body, doneToken)
                    w.Bytes(body.Buf.ToArray())
                Catch ex As Exception
                    w.Bytes(body.Buf.ToArray())
                    SendError(w, ToTdsError(ex))
                    If isBatch Then Done(w, &HFD, DoneError, 0, 0)
                    Return False
                End Try
            Next
            Return True
        End Function

        Private Sub RunOne(ByVal stmt As String, ByVal pars As List(Of SqlCeParameter), ByVal w As TdsWriter, ByVal doneToken As Integer)
            If m_Conn Is Nothing Then Throw New TdsError(4060, "No database is open.")
            ' The statement's first word decides the reply: only text starting with SELECT or WITH
            ' sends rows, and a DONE with a row count is sent only for INSERT, UPDATE and DELETE.
            Dim keyword As String = Regex.Match(stmt, "^[\s(]*(\w+)").Groups(1).Value.ToUpperInvariant()
            Using cmd As New SqlCeCommand(stmt, m_Conn)
                Dim used As New List(Of SqlCeParameter)
                For Each p As SqlCeParameter In pars
                    ' Each statement gets only the parameters its text names, or the whole list
                    ' when it names none; SQL Server binds the full parameter list to the batch as
                    ' one unit.
                    If Regex.IsMatch(stmt, Regex.Escape(p.ParameterName) & "(?![\w@#$])", RegexOptions.IgnoreCase) Then used.Add(p)
                Next
                If used.Count = 0 Then used = pars ' positional (?) parameters
                For Each p As SqlCeParameter In used
                    cmd.Parameters.Add(New SqlCeParameter(p.ParameterName, p.Value))
                Next
                If keyword = "SELECT" OrElse keyword = "WITH" Then
                    Using rdr As SqlCeDataReader = cmd.ExecuteReader()
                        WriteResultSet(rdr, w, doneToken)
                    End Using
                Else
                    Dim n As Integer = cmd.ExecuteNonQuery()
                    Dim curCmd As Integer = 0
                    Select Case keyword
                        Case "INSERT" : curCmd = &HC3
                        Case "DELETE" : curCmd = &HC4
                        Case "UPDATE" : curCmd = &HC5
                    End Select
                    Done(w, doneToken, DoneMore Or If(curCmd <> 0, DoneCount, 0), curCmd, If(curCmd <> 0, Math.Max(n, 0), 0))
                End If
            End Using
        End Sub
#End Region

#Region "Result sets"
        Private Enum Kind
            TinyInt
            SmallInt
            Int
            BigInt
            Real
            Float
            Bit
            DateTime
            Guid
            NVarChar
            VarBinary
            [Decimal]
        End Enum

        Private Shared Function KindOf(ByVal t As Type) As Kind?
            If t Is Nothing Then Return Nothing
            Select Case Type.GetTypeCode(t)
                Case TypeCode.Byte : Return Kind.TinyInt
                Case TypeCode.Int16, TypeCode.SByte : Return Kind.SmallInt
                Case TypeCode.Int32, TypeCode.UInt16 : Return Kind.Int
                Case TypeCode.Int64, TypeCode.UInt32 : Return Kind.BigInt
                Case TypeCode.Single : Return Kind.Real
                Case TypeCode.Double : Return Kind.Float
                Case TypeCode.Boolean : Return Kind.Bit
                Case TypeCode.DateTime : Return Kind.DateTime
                Case TypeCode.Decimal : Return Kind.Decimal
                Case TypeCode.String, TypeCode.Char : Return Kind.NVarChar
            End Select
            If t Is GetType(Guid) Then Return Kind.Guid
            If t Is GetType(Byte()) Then Return Kind.VarBinary
            Return Nothing
        End Function

        Private Shared Function KindOfName(ByVal n As String) As Kind?
            Select Case If(n, "").ToLowerInvariant()
                Case "tinyint" : Return Kind.TinyInt
                Case "smallint" : Return Kind.SmallInt
                Case "int", "integer" : Return Kind.Int
                Case "bigint" : Return Kind.BigInt
                Case "real" : Return Kind.Real
                Case "float" : Return Kind.Float
                Case "bit" : Return Kind.Bit
                Case "datetime" : Return Kind.DateTime
                Case "uniqueidentifier" : Return Kind.Guid
                Case "nvarchar", "nchar", "ntext" : Return Kind.NVarChar
                Case "image", "varbinary", "binary", "rowversion" : Return Kind.VarBinary
                Case "numeric", "money" : Return Kind.Decimal
            End Select
            Return Nothing
        End Function

        Private Shared ReadOnly ClrOf As Type() = {GetType(Byte), GetType(Short), GetType(Integer), GetType(Long), GetType(Single), GetType(Double), GetType(Boolean), GetType(Date), GetType(Guid), GetType(String), GetType(Byte()), GetType(Decimal)}

        Private Shared Function Coerce(ByVal v As Object, ByVal k As Kind) As Object
            Dim t As Type = ClrOf(k)
            If v.GetType() Is t Then Return v
            Select Case k
                Case Kind.Guid : Return If(TypeOf v Is Byte(), New Guid(DirectCast(v, Byte())), New Guid(v.ToString))
                Case Kind.NVarChar : Return Convert.ToString(v, CultureInfo.InvariantCulture)
                Case Kind.VarBinary : Return If(TypeOf v Is String, Encoding.Unicode.GetBytes(CStr(v)), If(TypeOf v Is Guid, DirectCast(v, Guid).ToByteArray(), Nothing))
                Case Kind.DateTime : Return If(TypeOf v Is String, Date.Parse(CStr(v), CultureInfo.InvariantCulture), Convert.ToDateTime(v, CultureInfo.InvariantCulture))
            End Select
            Return Convert.ChangeType(v, t, CultureInfo.InvariantCulture)
        End Function

        Private Sub WriteResultSet(ByVal rdr As SqlCeDataReader, ByVal w As TdsWriter, ByVal doneToken As Integer)
            Dim n As Integer = rdr.FieldCount
            If n = 0 Then
                Done(w, doneToken, DoneMore, 0, 0)
                Return
            End If
            ' All rows are read into memory before COLMETADATA is written, because a column's type
            ' may be taken from its values; SQL Server streams rows as it produces them.
            Dim rows As New List(Of Object())
            Do While rdr.Read()
                Dim vals(n - 1) As Object
                rdr.GetValues(vals)
                rows.Add(vals)
            Loop
            Dim kinds(n - 1) As Kind, scale(n - 1) As Integer, long_(n - 1) As Boolean
            For c As Integer = 0 To n - 1
                Dim k As Kind? = Nothing
                Try
                    Dim ft As Type = rdr.GetFieldType(c)
                    If ft IsNot GetType(Object) Then k = KindOf(ft)
                Catch
                End Try
                If Not k.HasValue Then
                    Try
                        k = KindOfName(rdr.GetDataTypeName(c))
                    Catch
                    End Try
                End If
                If Not k.HasValue Then
                    For Each row As Object() In rows
                        If row(c) IsNot Nothing AndAlso row(c) IsNot DBNull.Value Then k = KindOf(row(c).GetType()) : Exit For
                    Next
                End If
                kinds(c) = If(k, Kind.NVarChar)
                For Each row As Object() In rows
                    If row(c) Is Nothing OrElse row(c) Is DBNull.Value Then
                        row(c) = DBNull.Value
                    Else
                        Try
                            row(c) = Coerce(row(c), kinds(c))
                        Catch ex As Exception
                            Throw New TdsError(245, "Conversion failed when converting the value '" & row(c).ToString & "' of column '" & rdr.GetName(c) & "' to " & kinds(c).ToString.ToLowerInvariant & ".")
                        End Try
                        If row(c) Is Nothing Then row(c) = DBNull.Value
                        If kinds(c) = Kind.NVarChar AndAlso CStr(row(c)).Length > 4000 Then long_(c) = True
                        If kinds(c) = Kind.VarBinary AndAlso DirectCast(row(c), Byte()).Length > 8000 Then long_(c) = True
                        If kinds(c) = Kind.Decimal Then scale(c) = Math.Max(scale(c), (Decimal.GetBits(CDec(row(c)))(3) >> 16) And &HFF)
                    End If
                Next
            Next
            ' COLMETADATA
            w.B(&H81) : w.U16(n)
            For c As Integer = 0 To n - 1
                ' Every column is described as nullable with user type 0, while SQL Server reports
                ' each column's real nullability and updatability.
                w.I32(0) : w.U16(&H9) ' user type; flags: nullable, updatable unknown
                Select Case kinds(c)
                    Case Kind.TinyInt : w.B(&H26) : w.B(1)
                    Case Kind.SmallInt : w.B(&H26) : w.B(2)
                    Case Kind.Int : w.B(&H26) : w.B(4)
                    Case Kind.BigInt : w.B(&H26) : w.B(8)
                    Case Kind.Real : w.B(&H6D) : w.B(4)
                    Case Kind.Float : w.B(&H6D) : w.B(8)
                    Case Kind.Bit : w.B(&H68) : w.B(1)
                    Case Kind.DateTime : w.B(&H6F) : w.B(8)
                    Case Kind.Guid : w.B(&H24) : w.B(16)
                    ' Text and binary columns report 8000 bytes, or MAX when a value is too long,
                    ' whatever length was declared, and decimals report precision 38 with the
                    ' largest scale seen in the rows; SQL Server reports the declared sizes.
                    Case Kind.NVarChar : w.B(&HE7) : w.U16(If(long_(c), &HFFFF, 8000)) : w.Bytes(Collation)
                    Case Kind.VarBinary : w.B(&HA5) : w.U16(If(long_(c), &HFFFF, 8000))
                    Case Kind.Decimal : w.B(&H6A) : w.B(17) : w.B(38) : w.B(scale(c))
                End Select
                w.BVarChar(rdr.GetName(c))
            Next
            For Each row As Object() In rows
                w.B(&HD1)
                For c As Integer = 0 To n - 1
                    WriteValue(w, kinds(c), long_(c), scale(c), row(c))
                Next
            Next
            Done(w, doneToken, DoneMore Or DoneCount, &HC1, rows.Count)
        End Sub

        Private Shared Sub WriteValue(ByVal w As TdsWriter, ByVal k As Kind, ByVal isLong As Boolean, ByVal scale As Integer, ByVal v As Object)
            Dim isNull As Boolean = v Is DBNull.Value
            If k = Kind.NVarChar OrElse k = Kind.VarBinary Then
                Dim data As Byte() = Nothing
                If Not isNull Then data = If(k = Kind.NVarChar, Encoding.Unicode.GetBytes(CStr(v)), DirectCast(v, Byte()))
                If Not isLong Then
                    If isNull Then w.U16(&HFFFF) Else w.U16(data.Length) : w.Bytes(data)
                ElseIf isNull Then
                    w.I64(-1L)
                Else
                    w.I64(data.Length)
                    If data.Length > 0 Then w.I32(data.Length) : w.Bytes(data)
                    w.I32(0)
                End If
                Return
            End If
            If isNull Then
                w.B(0)
                Return
            End If
            Select Case k
                Case Kind.TinyInt : w.B(1) : w.B(CByte(v))
                Case Kind.SmallInt : w.B(2) : w.Bytes(BitConverter.GetBytes(CShort(v)))
                Case Kind.Int : w.B(4) : w.I32(CInt(v))
                Case Kind.BigInt : w.B(8) : w.I64(CLng(v))
                Case Kind.Real : w.B(4) : w.Bytes(BitConverter.GetBytes(CSng(v)))
                Case Kind.Float : w.B(8) : w.Bytes(BitConverter.GetBytes(CDbl(v)))
                Case Kind.Bit : w.B(1) : w.B(If(CBool(v), 1, 0))
                Case Kind.Guid : w.B(16) : w.Bytes(DirectCast(v, Guid).ToByteArray())
                Case Kind.DateTime
                    Dim d As Date = CDate(v)
                    Dim days As Integer = CInt(Math.Floor((d.Date - New Date(1900, 1, 1)).TotalDays))
                    Dim ticks As Long = CLng(Math.Round(d.TimeOfDay.Ticks / 10000.0 * 0.3))
                    If ticks >= 25920000L Then days += 1 : ticks = 0
                    w.B(8) : w.I32(days) : w.I32(CInt(ticks))
                Case Kind.Decimal
                    Dim bits As Integer() = Decimal.GetBits(CDec(v))
                    Dim mag As UInteger() = {CUInt(bits(0) And &HFFFFFFFFL), CUInt(bits(1) And &HFFFFFFFFL), CUInt(bits(2) And &HFFFFFFFFL), 0UI}
                    For i As Integer = ((bits(3) >> 16) And &HFF) + 1 To scale
                        Dim carry As ULong = 0
                        For j As Integer = 0 To 3
                            Dim x As ULong = CULng(mag(j)) * 10UL + carry
                            mag(j) = CUInt(x And &HFFFFFFFFUL) : carry = x >> 32
                        Next
                    Next
                    w.B(17) : w.B(If(bits(3) < 0, 0, 1))
                    For j As Integer = 0 To 3
                        w.Bytes(BitConverter.GetBytes(mag(j)))
                    Next
            End Select
        End Sub
#End Region

#Region "RPC parameter values"
        ''' <summary>Reads TYPE_INFO and the value of an RPC parameter (DBNull for NULL).</summary>
        Private Shared Function ReadParamValue(ByVal r As TdsReader) As Object
            Dim t As Integer = r.B()
            ' Only the types listed here are read. Decimal, numeric, money, varbinary, varchar,
            ' date, time, datetime2 and datetimeoffset parameters end with error 8016 here,
            ' whereas SQL Server accepts them.
            Select Case t
                Case &H1F : Return DBNull.Value                                    ' NULLTYPE
                Case &H30 : Return CByte(r.B())                                    ' INT1
                Case &H32 : Return r.B() <> 0                                      ' BIT
                Case &H34 : Return BitConverter.ToInt16(r.Bytes(2), 0)            ' INT2
                Case &H38 : Return r.I32()                                         ' INT4
                Case &H7F : Return r.I64()                                         ' INT8
                Case &H3B : Return BitConverter.ToSingle(r.Bytes(4), 0)            ' FLT4
                Case &H3E : Return BitConverter.ToDouble(r.Bytes(8), 0)            ' FLT8
                Case &H3D : Return ReadDateTime(r, 8)                              ' DATETIME
                Case &H3A : Return ReadDateTime(r, 4)                              ' DATETIM4
                Case &H24, &H26, &H68, &H6D, &H6F                                  ' GUID, INTN, BITN, FLTN, DATETIMN
                    r.B() ' max length
                    Dim len As Integer = r.B()
                    If len = 0 Then Return DBNull.Value
                    Select Case t
                        Case &H24 : Return New Guid(r.Bytes(len))
                        Case &H68 : Return r.B() <> 0
                        Case &H6D : Return If(len = 4, CObj(BitConverter.ToSingle(r.Bytes(4), 0)), CObj(BitConverter.ToDouble(r.Bytes(8), 0)))
                        Case &H6F : Return ReadDateTime(r, len)
                        Case Else
                            Dim b As Byte() = r.Bytes(len)
                            Select Case len
                                Case 1 : Return b(0)
                                Case 2 : Return BitConverter.ToInt16(b, 0)
                                Case 4 : Return BitConverter.ToInt32(b, 0)
                                Case Else : Return BitConverter.ToInt64(b, 0)
                            End Select
                    End Select
                Case &HE7                                                          ' NVARCHAR
                    Dim max As Integer = r.U16()
                    r.Bytes(5) ' collation
                    Dim data As Byte()
                    If max = &HFFFF Then
                        data = ReadPlp(r)
                    Else
                        Dim len As Integer = r.U16()
                        data = If(len = &HFFFF, Nothing, r.Bytes(len))
                    End If
                    If data Is Nothing Then Return DBNull.Value
                    Return Encoding.Unicode.GetString(data)
            End Select
            Throw New TdsError(8016, "The parameter's TDS type 0x" & t.ToString("X2") & " is not supported by this server.")
        End Function

        Private Shared Function ReadPlp(ByVal r As TdsReader) As Byte()
            Dim total As Long = r.I64()
            If total = -1L Then Return Nothing
            Dim ms As New MemoryStream
            Do
                Dim chunk As Integer = r.I32()
                If chunk <= 0 Then Exit Do
                ms.Write(r.Bytes(chunk), 0, chunk)
            Loop
            Return ms.ToArray()
        End Function

        Private Shared Function ReadDateTime(ByVal r As TdsReader, ByVal len As Integer) As Date
            If len = 4 Then
                Dim days As Integer = r.U16(), mins As Integer = r.U16()
                Return New Date(1900, 1, 1).AddDays(days).AddMinutes(mins)
            End If
            Dim d As Integer = r.I32()
            Dim ticks As UInteger = r.U32()
            Return New Date(1900, 1, 1).AddDays(d).AddMilliseconds(Math.Floor(ticks / 0.3 + 0.5))
        End Function
#End Region

    End Class

End Namespace
