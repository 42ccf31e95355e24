' Part of the SQL Server stand-in for the ERP's databases: the TDS server. Listens on loopback,
' answers PRELOGIN/LOGIN7 and hands SQL batches and sp_executesql calls to a Session that runs
' them on the PostgreSQL database named like the connection's Initial Catalog.
'
' Arguments: --port 14330 --pg-host 127.0.0.1 --pg-port 54320 --pg-user postgres
' (or the environment variables TDS_PORT, PG_HOST, PG_PORT, PG_USER).

Imports System.Collections.Concurrent
Imports System.Reflection

Module Program
    Private tdsPort As Integer = 14330
    Private pgHost As String = "127.0.0.1"
    Private pgPort As Integer = 54320
    Private pgUser As String = "postgres"
    Private compatSql As String
    Private ReadOnly compatDone As New ConcurrentDictionary(Of String, Boolean)()
    Private ReadOnly compatLock As New Object()
    Private xactCounter As Long

    Function Main(argv As String()) As Integer
        tdsPort = CInt(If(Environment.GetEnvironmentVariable("TDS_PORT"), tdsPort.ToString()))
        pgHost = If(Environment.GetEnvironmentVariable("PG_HOST"), pgHost)
        pgPort = CInt(If(Environment.GetEnvironmentVariable("PG_PORT"), pgPort.ToString()))
        pgUser = If(Environment.GetEnvironmentVariable("PG_USER"), pgUser)
        For i = 0 To argv.Length - 2
            Select Case argv(i)
                Case "--port" : tdsPort = CInt(argv(i + 1))
                Case "--pg-host" : pgHost = argv(i + 1)
                Case "--pg-port" : pgPort = CInt(argv(i + 1))
                Case "--pg-user" : pgUser = argv(i + 1)
            End Select
        Next
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Using s = Assembly.GetExecutingAssembly().GetManifestResourceStream("Compat.sql")
            compatSql = New StreamReader(s).ReadToEnd()
        End Using
        Dim listener As New TcpListener(IPAddress.Loopback, tdsPort)
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & tdsPort & ", PostgreSQL " & pgHost & ":" & pgPort & " user " & pgUser)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim th As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            th.Start()
        Loop
    End Function

    Private Function PreloginReply() As Byte()
        Dim w As New TokenWriter()
        ' option table: VERSION, ENCRYPTION, INSTOPT, THREADID, MARS; data starts at 26
        Dim opts = {New Integer() {0, 26, 6}, New Integer() {1, 32, 1}, New Integer() {2, 33, 1}, New Integer() {3, 34, 0}, New Integer() {4, 34, 1}}
        For Each o In opts
            w.B(CByte(o(0))) : w.B(0) : w.B(CByte(o(1))) : w.B(0) : w.B(CByte(o(2)))
        Next
        w.B(&HFF)
        w.Bytes({15, 0, &H7, &HD0, 0, 0})   ' version 15.0.2000
        w.B(2)                              ' ENCRYPT_NOT_SUP
        w.B(0)                              ' instance ok
        w.B(0)                              ' MARS off
        Return w.Buf.ToArray()
    End Function

    Private Function OpenPg(db As String) As NpgsqlConnection
        Try
            Return OpenPg0(db)
        Catch ex As Exception When Not (TypeOf ex Is PostgresException AndAlso CType(ex, PostgresException).SqlState = "3D000")
            ' an idle pooled connection may be dead (PostgreSQL restarted, database re-created)
            NpgsqlConnection.ClearAllPools()
            Return OpenPg0(db)
        End Try
    End Function

    Private Function OpenPg0(db As String) As NpgsqlConnection
        Dim csb As New NpgsqlConnectionStringBuilder() With {
            .Host = pgHost, .Port = pgPort, .Username = pgUser, .Database = db, .SearchPath = "dbo,public",
            .Pooling = True, .Timeout = 15, .CommandTimeout = 0, .ApplicationName = "sqlserver-standin",
            .IncludeErrorDetail = True, .Enlist = False}
        Dim c As New NpgsqlConnection(csb.ConnectionString)
        c.Open()
        Try
            EnsureCompat(db, c)
        Catch
            c.Dispose()
            Throw
        End Try
        Return c
    End Function

    Private Sub EnsureCompat(db As String, c As NpgsqlConnection)
        If Not compatDone.ContainsKey(db) OrElse Not HasCompat(c) Then
            SyncLock compatLock
                If Not compatDone.ContainsKey(db) OrElse Not HasCompat(c) Then
                    Using tx = c.BeginTransaction()
                        Using cmd As New NpgsqlCommand(compatSql, c, tx)
                            cmd.ExecuteNonQuery()
                        End Using
                        tx.Commit()
                    End Using
                    c.ReloadTypes()
                    Catalog.Invalidate(db)
                    compatDone(db) = True
                End If
            End SyncLock
        End If
    End Sub

    ''' <summary>False when the database lacks the compatibility layer (e.g. it was created anew).</summary>
    Private Function HasCompat(c As NpgsqlConnection) As Boolean
        Using cmd As New NpgsqlCommand("SELECT count(*) FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace WHERE n.nspname = 'sys' AND p.proname = 'object_id'", c)
            Return Convert.ToInt64(cmd.ExecuteScalar()) > 0
        End Using
    End Function

    Private Sub Serve(client As TcpClient)
        Dim pg As NpgsqlConnection = Nothing
        Try
            client.NoDelay = True
            Using client
                Dim stream = client.GetStream()
                Dim conn As New TdsConn(stream)
                Dim type As Byte, status As Byte
                Dim msg = conn.ReadMessage(type, status)
                If msg IsNot Nothing AndAlso type = PKT_PRELOGIN Then
                    conn.Send(PKT_REPLY, PreloginReply())
                    msg = conn.ReadMessage(type, status)
                End If
                If msg Is Nothing OrElse type <> PKT_LOGIN7 Then Return
                ' The login's user name and password are never checked here, unlike SQL Server,
                ' which rejects a login whose credentials it does not accept; only the database
                ' name and packet size are read.
                Dim db = TdsReader.LoginDatabase(msg)
                Dim size = TdsReader.LoginPacketSize(msg)
                If size < 512 OrElse size > 32767 Then size = 4096
                Dim w As New TokenWriter()
                Try
                    pg = OpenPg(db)
                Catch ex As Exception
                    Dim pe = TryCast(ex, PostgresException)
                    If pe IsNot Nothing AndAlso pe.SqlState = "3D000" Then
                        w.ErrorTok(4060, 11, "Cannot open database """ & db & """ requested by the login. The login failed.")
                    Else
                        w.ErrorTok(18456, 14, "Login failed: " & ex.Message)
                    End If
                    w.Done(TOK_DONE, DONE_ERROR, 0, 0)
                    conn.Send(PKT_REPLY, w.Buf.ToArray())
                    Console.WriteLine("[" & DateTime.Now.ToString("s") & "] login to " & db & " failed: " & ex.Message)
                    Return
                End Try
                w.EnvChange(1, db, "master")
                w.EnvChangeBytes(7, Collation, New Byte() {})
                w.EnvChange(2, "us_english", "")
                w.LoginAck()
                w.EnvChange(4, size.ToString(), "4096")
                w.Done(TOK_DONE, 0, 0, 0)
                conn.Send(PKT_REPLY, w.Buf.ToArray())
                conn.PacketSize = size

                Dim session As New Session(db, pg)
                session.AttentionCheck = Function()
                                             If client.Available < 8 Then Return False
                                             Dim t As Byte, st As Byte
                                             Dim m = conn.ReadMessage(t, st)
                                             Return m IsNot Nothing AndAlso t = PKT_ATTN
                                         End Function
                Dim xact(7) As Byte
                Do
                    msg = conn.ReadMessage(type, status)
                    If msg Is Nothing Then Exit Do
                    ' Both reset flags make the session roll back its open transaction here,
                    ' whereas SQL Server keeps the transaction when only the
                    ' reset-connection-skip-transaction flag is set.
                    If (status And &H18) <> 0 Then session.Reset()
                    w = New TokenWriter()
                    Select Case type
                        Case PKT_BATCH
                            Dim r As New TdsReader(msg)
                            r.SkipAllHeaders()
                            session.Run(Encoding.Unicode.GetString(msg, r.Pos, msg.Length - r.Pos), Nothing, w, False)
                        Case PKT_RPC
                            Rpc(session, msg, w)
                        Case PKT_ATTN
                            w.Done(TOK_DONE, DONE_ATTN, 0, 0)
                        Case PKT_TM
                            Dim r As New TdsReader(msg)
                            r.SkipAllHeaders()
                            Dim req = r.U16()
                            Try
                                Select Case req
                                    Case 5
                                        session.BeginTran()
                                        xact = BitConverter.GetBytes(Interlocked.Increment(xactCounter))
                                        w.EnvChangeBytes(8, xact, New Byte() {})
                                    Case 7, 8
                                        If req = 7 Then session.CommitTran() Else session.RollbackTran()
                                        w.EnvChangeBytes(If(req = 7, CByte(9), CByte(10)), New Byte() {}, xact)
                                        Dim nameLen = r.B()
                                        r.UStr(nameLen)
                                        If Not r.AtEnd AndAlso (r.B() And 1) <> 0 Then
                                            session.BeginTran()
                                            xact = BitConverter.GetBytes(Interlocked.Increment(xactCounter))
                                            w.EnvChangeBytes(8, xact, New Byte() {})
                                        End If
                                End Select
                                w.Done(TOK_DONE, 0, 0, 0)
                            Catch ex As Exception
                                w.ErrorTok(3902, 16, ex.Message)
                                w.Done(TOK_DONE, DONE_ERROR, 0, 0)
                            End Try
                        Case Else
                            w.ErrorTok(50000, 16, "The stand-in does not handle TDS packet type " & type & ".")
                            w.Done(TOK_DONE, DONE_ERROR, 0, 0)
                    End Select
                    conn.Send(PKT_REPLY, w.Buf.ToArray())
                    If (pg.FullState And Data.ConnectionState.Broken) <> 0 OrElse pg.State = Data.ConnectionState.Closed Then
                        ' PostgreSQL went away (restart): the next request gets a new connection
                        pg.Dispose()
                        pg = OpenPg(db)
                        session = New Session(db, pg) With {.AttentionCheck = session.AttentionCheck}
                    End If
                Loop
            End Using
        Catch ex As IOException
        Catch ex As Exception
            Console.WriteLine("[" & DateTime.Now.ToString("s") & "] connection error: " & ex.ToString())
        Finally
            If pg IsNot Nothing Then pg.Dispose()
        End Try
    End Sub

    Private Sub Rpc(session As Session, msg As Byte(), w As TokenWriter)
        Dim r As New TdsReader(msg)
        r.SkipAllHeaders()
        Do
            Dim proc As String = Nothing
            Dim ps As New List(Of RpcParam)
            Try
                If Not r.ReadRpc(proc, ps) Then Exit Do
            Catch ex As TsqlException
                w.ErrorTok(ex.Number, 16, ex.Message)
                w.Done(TOK_DONEPROC, DONE_ERROR, 0, 0)
                Exit Do
            End Try
            Try
                Select Case proc.ToLowerInvariant()
                    Case "sp_executesql"       ' @stmt, @params, values
                        session.Run(CStr(ps(0).Value), ps.Skip(Math.Min(2, ps.Count)).ToList(), w, True, Math.Min(2, ps.Count))
                    Case "sp_prepexec"         ' @handle OUTPUT, @params, @stmt, values
                        ps(0).Value = session.Prepare(CStr(ps(2).Value))
                        session.Run(CStr(ps(2).Value), ps.Skip(3).ToList(), w, True, 3, ps(0))
                    Case "sp_execute"          ' @handle, values
                        session.Run(session.Prepared(Convert.ToInt32(ps(0).Value)), ps.Skip(1).ToList(), w, True, 1)
                    Case "sp_prepare"          ' @handle OUTPUT, @params, @stmt
                        ps(0).Value = session.Prepare(CStr(ps(2).Value))
                        w.ReturnStatus(0) : w.ReturnValue(0, ps(0).Name, ps(0).Value) : w.Done(TOK_DONEPROC, 0, 0, 0)
                    Case "sp_unprepare"
                        ' sp_unprepare ignores its handle argument and keeps the prepared text,
                        ' unlike SQL Server, which releases the handle.
                        w.ReturnStatus(0) : w.Done(TOK_DONEPROC, 0, 0, 0)
                    ' Any other procedure name, including a user stored procedure, gets error 2812
                    ' here, while SQL Server would run a procedure that exists.
                    Case Else
                        Throw New TsqlException("Could not find stored procedure '" & proc & "'.", 2812)
                End Select
            Catch ex As TsqlException
                w.ErrorTok(ex.Number, 16, ex.Message)
                w.Done(TOK_DONEPROC, DONE_ERROR, 0, 0)
            End Try
        Loop
    End Sub
End Module
