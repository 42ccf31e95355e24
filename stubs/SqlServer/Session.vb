' Part of the SQL Server stand-in for the ERP's databases: one client session. Runs a T-SQL
' batch statement by statement on PostgreSQL (control flow and variables are executed here) and
' writes the results as TDS tokens.

Public Class Session
    Public ReadOnly Db As String
    Public ReadOnly Pg As NpgsqlConnection
    Private tx As NpgsqlTransaction
    Private tranCount As Integer
    Private ReadOnly vars As New Dictionary(Of String, VarVal)(StringComparer.OrdinalIgnoreCase)
    Private noCount As Boolean
    Private rowCount As Long
    Private w As TokenWriter
    Private doneTok As Byte = TOK_DONE
    Private ReadOnly log As New StringBuilder()
    ''' <summary>Polls the client for an attention (cancel) packet while a statement runs.</summary>
    Public AttentionCheck As Func(Of Boolean)
    Private attention As Boolean

    Private Class VarVal
        Public Value As Object
        Public PgType As String     ' Nothing: a string, sent as unknown so PostgreSQL infers its type
    End Class

    Private Class ReturnSignal
        Inherits Exception
    End Class

    Public Sub New(db As String, conn As NpgsqlConnection)
        Me.Db = db : Pg = conn
    End Sub

    ''' <summary>The client asked for a reset of a pooled connection.</summary>
    Public Sub Reset()
        If tx IsNot Nothing Then
            Try
                tx.Rollback()
            Catch
            End Try
            tx = Nothing
        End If
        tranCount = 0 : noCount = False : vars.Clear()
    End Sub

    ''' <summary>Runs a batch (or the statement of sp_executesql with its parameters).</summary>
    Private ReadOnly preparedTexts As New Dictionary(Of Integer, String)

    ''' <summary>sp_prepare / sp_prepexec: keeps the statement under a new handle.</summary>
    Public Function Prepare(text As String) As Integer
        Dim h = preparedTexts.Count + 1
        preparedTexts(h) = text
        Return h
    End Function

    Public Function Prepared(handle As Integer) As String
        Dim t As String = Nothing
        If Not preparedTexts.TryGetValue(handle, t) Then Throw New TsqlException("Could not find prepared statement with handle " & handle & ".", 8179)
        Return t
    End Function

    Public Sub Run(text As String, params As List(Of RpcParam), writer As TokenWriter, rpc As Boolean, Optional ordinalBase As Integer = 0,
                   Optional handleOut As RpcParam = Nothing)
        w = writer
        doneTok = If(rpc, TOK_DONEINPROC, TOK_DONE)
        vars.Clear()
        log.Clear()
        If params IsNot Nothing Then
            For Each p In params
                vars(p.Name) = New VarVal With {.Value = p.Value, .PgType = p.PgType}
            Next
        End If
        Dim failed = False
        attention = False
        curLine = 1
        Try
            Dim stmts = Parser.ParseBatch(Lexer.Tokenize(text))
            ExecList(stmts)
        Catch ex As ReturnSignal
        Catch ex As Exception When attention
        Catch ex As Exception
            ' Any error ends the whole batch here, whereas SQL Server goes on with the next
            ' statement after a statement-level error such as a constraint violation (unless
            ' XACT_ABORT is on).
            failed = True
            Dim number = 50000, msg = ex.Message
            If TypeOf ex Is TsqlException Then number = CType(ex, TsqlException).Number
            If TypeOf ex Is PostgresException Then
                Dim pe = CType(ex, PostgresException)
                msg = pe.MessageText & If(pe.Detail IsNot Nothing, " (" & pe.Detail & ")", "")
                number = ErrorNumber(pe.SqlState)
            End If
            ' Every error is sent with severity 16, while SQL Server uses other levels for some
            ' errors, such as 14 for a duplicate key.
            w.ErrorTok(number, 16, msg, curLine)
            Console.WriteLine("[" & DateTime.Now.ToString("s") & "] FAILED batch in " & Db & " | T-SQL: " & OneLine(text) &
                              " | PG: " & OneLine(log.ToString()) & " | ERROR: " & OneLine(msg))
        End Try
        If attention Then
            ' the client discards everything up to the acknowledgement
            w.Buf.SetLength(0)
            w.Done(TOK_DONE, DONE_ATTN, 0, 0)
            Return
        End If
        Dim st As UShort = If(failed, DONE_ERROR, CUShort(0))
        If tx IsNot Nothing Then st = st Or DONE_INXACT
        If rpc Then
            w.ReturnStatus(0)
            If handleOut IsNot Nothing Then w.ReturnValue(0, handleOut.Name, handleOut.Value)
            If params IsNot Nothing Then
                For x = 0 To params.Count - 1
                    If params(x).IsOutput Then w.ReturnValue(ordinalBase + x, params(x).Name, vars(params(x).Name).Value)
                Next
            End If
            w.Done(TOK_DONEPROC, st, 0, 0)
        Else
            w.Done(TOK_DONE, st, 0, 0)
        End If
    End Sub

    Private Shared Function OneLine(s As String) As String
        Return String.Join(" ", s.Split({vbCr, vbLf, vbTab}, StringSplitOptions.RemoveEmptyEntries).Select(Function(x) x.Trim())).Trim()
    End Function

    Private Shared Function ErrorNumber(state As String) As Integer
        Select Case state
            Case "23505" : Return 2627
            Case "23502" : Return 515
            Case "23503" : Return 547
            Case "42P01" : Return 208
            Case "42703" : Return 207
            Case "42883" : Return 195
            Case "22012" : Return 8134
            Case "42601" : Return 102
            Case "22P02", "22007", "22008" : Return 245
            Case "42P07", "42723" : Return 2714
            Case Else : Return 50000
        End Select
    End Function

    ' ---------------------------------------------------------------- statements

    Private Sub ExecList(l As List(Of Stmt))
        For Each s In l
            Exec(s)
            If attention Then Throw New ReturnSignal()
        Next
    End Sub

    Private curLine As Integer = 1

    Private Sub Exec(s As Stmt)
        If s.Toks.Count > 0 Then curLine = s.Toks(0).Line
        Select Case s.Kind
            Case StmtKind.Sql
                Try
                    RunSql(s.Toks)
                Catch ex As PostgresException When ex.SqlState = "42P01" OrElse ex.SqlState = "42703" OrElse ex.SqlState = "42883"
                    ' the names may have changed outside the stand-in: reload them and try once more
                    Catalog.Invalidate(Db)
                    RunSql(s.Toks)
                End Try
            Case StmtKind.[If]
                Dim c = Scalar("CASE WHEN " & Translate(s.Toks) & " THEN 1 ELSE 0 END")
                If Convert.ToInt32(c) = 1 Then
                    Exec(s.ThenS)
                ElseIf s.ElseS IsNot Nothing Then
                    Exec(s.ElseS)
                End If
            Case StmtKind.Block
                ExecList(s.Body)
            Case StmtKind.[Declare]
                DoDeclare(s.Toks)
            Case StmtKind.SetVar
                Dim t = s.Toks
                Dim name = t(1).Text
                Dim e = t.GetRange(3, t.Count - 3)
                If t(2).Text <> "=" Then
                    e.Insert(0, New Tok(TokKind.Op, "("))
                    e.Insert(0, New Tok(TokKind.Op, t(2).Text.Substring(0, 1)))
                    e.Insert(0, t(1))
                    e.Add(New Tok(TokKind.Op, ")"))
                End If
                Assign(name, e)
            Case StmtKind.SelVar
                Dim names As New List(Of String)
                Dim q = SelAssign.Rewrite(s.Toks, names)
                For Each n In names
                    GetVar(n)
                Next
                Dim sql = Translate(q)
                RunQuery(sql, Sub(r)
                                  While r.Read()
                                      For x = 0 To names.Count - 1
                                          GetVar(names(x)).Value = If(r.IsDBNull(x), Nothing, r.GetValue(x))
                                      Next
                                  End While
                              End Sub)
            Case StmtKind.SetOpt
                ' Only NOCOUNT has an effect; other SET options such as XACT_ABORT or ANSI_NULLS
                ' are accepted and ignored, unlike SQL Server, which applies them to the session.
                If s.Toks.Count >= 3 AndAlso s.Toks(1).IsWord("NOCOUNT") Then noCount = s.Toks(2).IsWord("ON")
            Case StmtKind.[Return]
                Throw New ReturnSignal()
            Case StmtKind.Tran
                Transaction(s.Toks)
            Case StmtKind.CreateFunc
                Dim ft As New FunctionTranslator(GetCatalog(), AddressOf DescribeSelect)
                For Each sql In ft.Translate(s.Toks)
                    Execute(sql)
                Next
                Catalog.Invalidate(Db)
            Case StmtKind.Noop
        End Select
    End Sub

    Private Sub Transaction(t As List(Of Tok))
        ' SAVE TRANSACTION reaches none of these branches and does nothing here, unlike SQL
        ' Server, which sets a savepoint.
        If t(0).IsWord("BEGIN") Then
            If tx Is Nothing Then tx = Pg.BeginTransaction()
            tranCount += 1
        ElseIf t(0).IsWord("COMMIT") Then
            If tx Is Nothing Then Throw New TsqlException("The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.", 3902)
            tranCount -= 1
            If tranCount <= 0 Then CommitTran()
        ElseIf t(0).IsWord("ROLLBACK") Then
            If tx Is Nothing Then Throw New TsqlException("The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.", 3903)
            ' A ROLLBACK naming a savepoint still rolls back the whole transaction here, while SQL
            ' Server undoes only the work done since that savepoint and keeps the transaction
            ' open.
            RollbackTran()
        End If
    End Sub

    Public Sub BeginTran()
        If tx Is Nothing Then tx = Pg.BeginTransaction()
        tranCount += 1
    End Sub

    Public Sub CommitTran()
        If tx IsNot Nothing Then tx.Commit()
        tx = Nothing : tranCount = 0
    End Sub

    Public Sub RollbackTran()
        If tx IsNot Nothing Then tx.Rollback()
        tx = Nothing : tranCount = 0
    End Sub

    Private Sub DoDeclare(t As List(Of Tok))
        Dim i = 1
        While i < t.Count
            Dim name = t(i).Text
            Dim k = i + 1
            If k < t.Count AndAlso t(k).IsWord("AS") Then k += 1
            Dim typ = Translator.ReadType(t, k)
            vars(name) = New VarVal With {.PgType = If(typ = "citext", Nothing, typ)}
            If k < t.Count AndAlso t(k).IsOp("=") Then
                Dim d = 0, st = k + 1
                k += 1
                While k < t.Count
                    If t(k).IsOp("(") Then d += 1
                    If t(k).IsOp(")") Then d -= 1
                    If d = 0 AndAlso t(k).IsOp(",") Then Exit While
                    k += 1
                End While
                Assign(name, t.GetRange(st, k - st))
            End If
            i = k + 1
        End While
    End Sub

    Private Function GetVar(name As String) As VarVal
        Dim v As VarVal = Nothing
        If Not vars.TryGetValue(name, v) Then Throw New TsqlException("Must declare the scalar variable """ & name & """.", 137)
        Return v
    End Function

    Private Sub Assign(name As String, expr As List(Of Tok))
        Dim v = GetVar(name)
        Dim e = Translate(expr)
        Dim value = Scalar("CAST((" & e & ") AS " & If(v.PgType, "text") & ")")
        v.Value = If(TypeOf value Is DBNull, Nothing, value)
    End Sub

    ' ---------------------------------------------------------------- translation and execution

    Private ReadOnly args As New List(Of VarVal)

    Private Function GetCatalog() As Catalog
        Return Catalog.Get(Db, Pg, tx)
    End Function

    Private Function MapVar(name As String) As String
        Select Case name.ToUpperInvariant()
            Case "@@ROWCOUNT" : Return rowCount.ToString(CultureInfo.InvariantCulture)
            Case "@@TRANCOUNT" : Return tranCount.ToString(CultureInfo.InvariantCulture)
            ' @@ERROR is always 0 here, unlike SQL Server, where it holds the error number of the
            ' previous statement.
            Case "@@ERROR" : Return "0"
            Case "@@SPID" : Return "pg_backend_pid()"
            Case "@@VERSION" : Return "'Microsoft SQL Server 2019 (stand-in on PostgreSQL)'"
            Case "@@SERVERNAME" : Return "'" & ServerName & "'"
        End Select
        ' every use gets its own parameter, so that PostgreSQL infers the type of a string at each
        ' place (SELECT @s ... WHERE citext_col = @s)
        Dim v = GetVar(name)
        args.Add(v)
        Return "$" & args.Count
    End Function

    Private Function Translate(t As List(Of Tok), Optional top As Boolean = False) As String
        args.Clear()
        Dim tr As New Translator(GetCatalog()) With {.VarMap = AddressOf MapVar}
        Dim r = tr.Translate(t, top)
        lastOutNames = tr.OutNames
        Return r
    End Function

    Private lastOutNames As List(Of String)

    Private Shared Function DbTypeOf(pgType As String) As NpgsqlDbType
        Dim b = pgType
        Dim p = b.IndexOf("("c)
        If p > 0 Then b = b.Substring(0, p)
        Select Case b.Trim()
            Case "integer" : Return NpgsqlDbType.Integer
            Case "smallint" : Return NpgsqlDbType.Smallint
            Case "bigint" : Return NpgsqlDbType.Bigint
            Case "boolean" : Return NpgsqlDbType.Boolean
            Case "numeric" : Return NpgsqlDbType.Numeric
            Case "real" : Return NpgsqlDbType.Real
            Case "double precision" : Return NpgsqlDbType.Double
            Case "timestamp" : Return NpgsqlDbType.Timestamp
            Case "timestamptz" : Return NpgsqlDbType.TimestampTz
            Case "date" : Return NpgsqlDbType.Date
            Case "time" : Return NpgsqlDbType.Time
            Case "uuid" : Return NpgsqlDbType.Uuid
            Case "bytea" : Return NpgsqlDbType.Bytea
            Case Else : Return NpgsqlDbType.Unknown
        End Select
    End Function

    Private Function MakeCommand(sql As String, asText As Boolean) As NpgsqlCommand
        Dim cmd As New NpgsqlCommand(sql, Pg, tx)
        For Each a In args
            Dim t = If(a.PgType Is Nothing, NpgsqlDbType.Unknown, DbTypeOf(a.PgType))
            If t = NpgsqlDbType.Unknown AndAlso asText Then t = NpgsqlDbType.Citext
            Dim p As New NpgsqlParameter() With {.NpgsqlDbType = t}
            Dim v = a.Value
            If v Is Nothing Then
                p.Value = DBNull.Value
            Else
                Select Case t
                    Case NpgsqlDbType.Integer : v = Convert.ToInt32(v)
                    Case NpgsqlDbType.Smallint : v = Convert.ToInt16(v)
                    Case NpgsqlDbType.Bigint : v = Convert.ToInt64(v)
                    Case NpgsqlDbType.Boolean : v = Convert.ToBoolean(v)
                    Case NpgsqlDbType.Numeric : v = Convert.ToDecimal(v)
                    Case NpgsqlDbType.Real : v = Convert.ToSingle(v)
                    Case NpgsqlDbType.Double : v = Convert.ToDouble(v)
                    Case NpgsqlDbType.Timestamp : v = DateTime.SpecifyKind(Convert.ToDateTime(v), DateTimeKind.Unspecified)
                    Case NpgsqlDbType.Date : v = Convert.ToDateTime(v).Date
                    Case NpgsqlDbType.Unknown, NpgsqlDbType.Citext
                        If TypeOf v Is DateTime Then
                            v = CType(v, DateTime).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
                        ElseIf TypeOf v Is Boolean Then
                            v = If(CBool(v), "1", "0")
                        Else
                            v = Convert.ToString(v, CultureInfo.InvariantCulture)
                        End If
                End Select
                p.Value = v
            End If
            cmd.Parameters.Add(p)
        Next
        Return cmd
    End Function

    ''' <summary>Runs sql (with the current arguments) and hands the reader to use; inside a user
    ''' transaction a failing statement is undone alone, as SQL Server does.</summary>
    Private Sub RunQuery(sql As String, use As Action(Of NpgsqlDataReader))
        log.AppendLine(sql)
        Try
            RunQuery0(sql, use, False)
        Catch ex As PostgresException When ex.SqlState = "42P18"
            ' a string parameter whose type PostgreSQL cannot infer (@p IS NULL): send strings as citext
            RunQuery0(sql, use, True)
        Finally
            args.Clear()
        End Try
    End Sub

    Private Sub RunQuery0(sql As String, use As Action(Of NpgsqlDataReader), asText As Boolean)
        If tx IsNot Nothing Then Exec0("SAVEPOINT tds_stmt")
        Try
            Using cmd = MakeCommand(sql, asText)
                ' the statement runs on a worker so that an attention from the client can cancel it
                Dim work = Task.Run(Sub()
                                        Using r = cmd.ExecuteReader()
                                            use(r)
                                        End Using
                                    End Sub)
                Try
                    While Not work.Wait(50)
                        If Not attention AndAlso AttentionCheck IsNot Nothing AndAlso AttentionCheck() Then
                            attention = True
                            cmd.Cancel()
                        End If
                    End While
                Catch ex As AggregateException
                    Throw ex.InnerException
                End Try
            End Using
            If tx IsNot Nothing Then Exec0("RELEASE SAVEPOINT tds_stmt")
        Catch ex As Exception
            If tx IsNot Nothing Then
                Try
                    Exec0("ROLLBACK TO SAVEPOINT tds_stmt")
                Catch
                End Try
            End If
            Throw
        End Try
    End Sub

    Private Sub Exec0(sql As String)
        Using c As New NpgsqlCommand(sql, Pg, tx)
            c.ExecuteNonQuery()
        End Using
    End Sub

    Private Sub Execute(sql As String)
        RunQuery(sql, Sub(r)
                      End Sub)
    End Sub

    Private Function Scalar(expr As String) As Object
        Dim v As Object = Nothing
        RunQuery("SELECT " & expr, Sub(r)
                                       If r.Read() Then v = r.GetValue(0)
                                   End Sub)
        Return v
    End Function

    Private Function DescribeSelect(sql As String) As List(Of String())
        Dim cols As New List(Of String())
        Exec0("CREATE TEMP VIEW tds_describe AS " & sql)
        Try
            Using c As New NpgsqlCommand("SELECT attname::text, format_type(atttypid, atttypmod) FROM pg_attribute WHERE attrelid = 'tds_describe'::regclass AND attnum > 0 ORDER BY attnum", Pg, tx)
                Using r = c.ExecuteReader()
                    While r.Read()
                        cols.Add({r.GetString(0), r.GetString(1)})
                    End While
                End Using
            End Using
        Finally
            Exec0("DROP VIEW IF EXISTS tds_describe")
        End Try
        Return cols
    End Function

    Private Sub RunSql(t As List(Of Tok))
        Dim sql = Translate(t, True)
        Dim outNames = lastOutNames
        Dim first = t(0).Up
        Dim affected As Integer = -1
        Dim isQuery = False
        RunQuery(sql, Sub(r)
                          If r.FieldCount > 0 Then
                              isQuery = True
                              rowCount = ResultWriter.Write(w, r, outNames)
                          Else
                              affected = r.RecordsAffected
                          End If
                      End Sub)
        If first = "CREATE" OrElse first = "ALTER" OrElse first = "DROP" Then Catalog.Invalidate(Db)
        Dim st As UShort = DONE_MORE
        If tx IsNot Nothing Then st = st Or DONE_INXACT
        Dim isDml = first = "INSERT" OrElse first = "UPDATE" OrElse first = "DELETE" OrElse first = "MERGE"
        Dim cmdId = If(first = "INSERT", CMD_INSERT, If(first = "DELETE", CMD_DELETE, CMD_UPDATE))
        If isQuery Then
            w.Done(doneTok, If(noCount, st, st Or DONE_COUNT), If(isDml, cmdId, CMD_SELECT), rowCount)
        ElseIf affected >= 0 AndAlso isDml Then
            rowCount = affected
            w.Done(doneTok, If(noCount, st, st Or DONE_COUNT), cmdId, affected)
        Else
            rowCount = 0
            w.Done(doneTok, st, 0, 0)
        End If
    End Sub
End Class

''' <summary>Turns a PostgreSQL result into COLMETADATA and ROW tokens.</summary>
Public Module ResultWriter
    Public Function Write(w As TokenWriter, r As NpgsqlDataReader, outNames As List(Of String)) As Long
        Dim n = r.FieldCount
        Dim cols As New List(Of ColDesc)
        For i = 0 To n - 1
            Dim c = Describe(r.GetDataTypeName(i))
            Dim name = r.GetName(i)
            If outNames IsNot Nothing AndAlso outNames.Count = n AndAlso outNames(i) IsNot Nothing Then name = outNames(i)
            If name = "?column?" Then name = ""
            c.Name = name
            cols.Add(c)
        Next
        Dim rows As New List(Of Object())
        While r.Read()
            Dim vals(n - 1) As Object
            For i = 0 To n - 1
                If r.IsDBNull(i) Then Continue For
                Dim c = cols(i)
                Dim v As Object
                Select Case c.Kind
                    Case ColKind.NVar
                        Dim o = r.GetValue(i)
                        Dim s = If(TypeOf o Is String, CStr(o), Convert.ToString(o, CultureInfo.InvariantCulture))
                        If s.Length > 4000 Then c.IsMax = True
                        v = s
                    Case ColKind.VarBin
                        Dim b = CType(r.GetValue(i), Byte())
                        If b.Length > 8000 Then c.IsMax = True
                        v = b
                    Case ColKind.Dec
                        Dim d = r.GetDecimal(i)
                        If c.AutoScale Then
                            Dim sc = Math.Min((Decimal.GetBits(d)(3) >> 16) And 255, 28)
                            If sc > c.Scale Then c.Scale = sc
                        End If
                        v = d
                    Case ColKind.DTOffset
                        v = New DateTimeOffset(r.GetDateTime(i).ToUniversalTime(), TimeSpan.Zero)
                    Case Else
                        v = r.GetValue(i)
                End Select
                vals(i) = v
            Next
            rows.Add(vals)
        End While
        For Each c In cols
            If c.Kind = ColKind.Dec AndAlso c.Scale < 0 Then c.Scale = 0
        Next
        ' built apart, so that a failure leaves no half-written result in the reply
        Dim t As New TokenWriter()
        t.ColMetadata(cols)
        For Each row In rows
            t.Row(cols, row)
        Next
        t.Buf.WriteTo(w.Buf)
        Return rows.Count
    End Function

    ''' <summary>The TDS column type for a PostgreSQL type name (as Npgsql reports it).</summary>
    Private Function Describe(typeName As String) As ColDesc
        Dim c As New ColDesc()
        Dim t = typeName.ToLowerInvariant()
        Dim baseName = t
        Dim p = t.IndexOf("("c)
        If p > 0 Then baseName = t.Substring(0, p).Trim()
        Select Case baseName
            Case "smallint" : c.Kind = ColKind.Int : c.Size = 2
            Case "integer" : c.Kind = ColKind.Int : c.Size = 4
            Case "bigint", "oid" : c.Kind = ColKind.Int : c.Size = 8
            Case "boolean" : c.Kind = ColKind.Bit
            Case "real" : c.Kind = ColKind.Flt : c.Size = 4
            Case "double precision" : c.Kind = ColKind.Flt : c.Size = 8
            Case "numeric", "money"
                c.Kind = ColKind.Dec
                c.AutoScale = p < 0
                If p > 0 Then
                    Dim f = t.Substring(p + 1).TrimEnd(")"c).Split(","c)
                    c.Prec = Math.Min(38, Integer.Parse(f(0)))
                    c.Scale = If(f.Length > 1, Math.Min(28, Integer.Parse(f(1))), 0)
                End If
            Case "timestamp", "timestamp without time zone" : c.Kind = ColKind.DT2
            Case "timestamp with time zone", "timestamptz" : c.Kind = ColKind.DTOffset
            Case "date" : c.Kind = ColKind.Date
            Case "time", "time without time zone" : c.Kind = ColKind.Time
            Case "uuid" : c.Kind = ColKind.Guid
            Case "bytea" : c.Kind = ColKind.VarBin
            Case Else : c.Kind = ColKind.NVar
        End Select
        If t.StartsWith("timestamp") AndAlso t.Contains("with time zone") Then c.Kind = ColKind.DTOffset
        If t.StartsWith("timestamp") AndAlso t.Contains("without") Then c.Kind = ColKind.DT2
        If t.StartsWith("time(") AndAlso t.Contains("without") Then c.Kind = ColKind.Time
        Return c
    End Function
End Module
