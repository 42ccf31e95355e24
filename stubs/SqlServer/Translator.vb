' Part of the SQL Server stand-in for the ERP's databases: translates one T-SQL statement (or
' expression) into PostgreSQL. Names are resolved case-insensitively against the database's
' catalog and emitted quoted with their exact spelling; aliases keep the spelling of their
' definition; T-SQL functions, TOP, CAST/CONVERT types and CREATE TABLE are rewritten.

Public Class Translator
    Private ReadOnly cat As Catalog
    ''' <summary>Maps a variable (@name, @@ROWCOUNT, ...) to the PostgreSQL text standing for it.</summary>
    Public VarMap As Func(Of String, String)
    ''' <summary>Output column names (alias spelling) of the top-level SELECT, Nothing where unnamed.</summary>
    Public OutNames As List(Of String)

    Private toks As List(Of Tok)
    Private ReadOnly aliases As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly aliasRel As New Dictionary(Of String, RelInfo)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly stmtRels As New List(Of RelInfo)
    Private ReadOnly implicitAlias As New HashSet(Of Integer)

    Public Shared ReadOnly Keywords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "ADD", "ALL", "ALTER", "AND", "ANY", "AS", "ASC", "BEGIN", "BETWEEN", "BY", "CASCADE", "CASE", "CHECK",
        "CLUSTERED", "COLLATE", "COLUMN", "CONSTRAINT", "CREATE", "CROSS", "CURRENT_DATE", "CURRENT_TIMESTAMP",
        "CURRENT_USER", "DEFAULT", "DELETE", "DESC", "DISTINCT", "DROP", "ELSE", "END", "ESCAPE", "EXCEPT", "EXISTS",
        "FOREIGN", "FROM", "FULL", "FUNCTION", "GROUP", "HAVING", "IDENTITY", "IF", "IN", "INDEX", "INNER", "INSERT",
        "INTERSECT", "INTO", "IS", "JOIN", "KEY", "LEFT", "LIKE", "NOCHECK", "NONCLUSTERED", "NOT", "NULL", "OF", "OFF",
        "ON", "OPTION", "OR", "ORDER", "OUTER", "OVER", "PERCENT", "PRIMARY", "REFERENCES", "RETURN", "RIGHT", "SELECT",
        "SET", "SOME", "TABLE", "THEN", "TOP", "UNION", "UNIQUE", "UPDATE", "VALUES", "VIEW", "WHEN", "WHERE", "WITH",
        "APPLY", "OFFSET", "FETCH", "NEXT", "ROWS", "ONLY", "TIES", "PARTITION", "TRUE", "FALSE", "RETURNING", "OUTPUT"}

    Private Shared ReadOnly TableHints As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "NOLOCK", "READUNCOMMITTED", "ROWLOCK", "UPDLOCK", "HOLDLOCK", "NOWAIT", "READPAST", "TABLOCK", "TABLOCKX",
        "XLOCK", "PAGLOCK", "NOEXPAND", "SERIALIZABLE", "REPEATABLEREAD", "READCOMMITTED", "INDEX", "FORCESEEK"}

    Public Sub New(c As Catalog)
        cat = c
    End Sub

    Public Shared Function Q(s As String) As String
        Return """" & s.Replace("""", """""") & """"
    End Function

    Public Shared Function Lit(s As String) As String
        Return "'" & s.Replace("'", "''") & "'"
    End Function

    ''' <summary>Translates one statement or expression. top: its SELECT list names the result.</summary>
    Public Function Translate(ts As List(Of Tok), Optional top As Boolean = False) As String
        toks = If(ts.Count > 0 AndAlso ts(0).IsWord("INSERT", "UPDATE", "DELETE"), MoveOutput(ts), ts)
        PreScan()
        If toks.Count >= 2 AndAlso toks(0).IsWord("CREATE") AndAlso toks(1).IsWord("TABLE") Then Return CreateTable()
        If top Then OutNames = New List(Of String)
        Dim pre = ""
        Dim start = 0
        If toks.Count >= 2 AndAlso toks(0).IsWord("DELETE") AndAlso Not toks(1).IsWord("FROM") Then
            pre = "DELETE FROM " : start = 1
        ElseIf toks.Count >= 2 AndAlso toks(0).IsWord("INSERT") AndAlso Not toks(1).IsWord("INTO") Then
            pre = "INSERT INTO " : start = 1
        End If
        Return pre & Emit(start, toks.Count, top)
    End Function

    ''' <summary>OUTPUT INSERTED.x, ... becomes RETURNING x, ... at the end.</summary>
    Private Shared Function MoveOutput(ts As List(Of Tok)) As List(Of Tok)
        Dim d = 0, at = -1
        For i = 0 To ts.Count - 1
            If ts(i).IsOp("(") Then d += 1
            If ts(i).IsOp(")") Then d -= 1
            If d = 0 AndAlso ts(i).IsWord("OUTPUT") Then at = i : Exit For
        Next
        If at < 0 Then Return ts
        Dim e = at + 1
        d = 0
        While e < ts.Count
            If ts(e).IsOp("(") Then d += 1
            If ts(e).IsOp(")") Then d -= 1
            If d = 0 AndAlso ts(e).IsWord("VALUES", "SELECT", "FROM", "WHERE", "DEFAULT", "INTO") Then Exit While
            e += 1
        End While
        Dim r = ts.Take(at).Concat(ts.Skip(e)).ToList()
        r.Add(New Tok(TokKind.Word, "RETURNING"))
        Dim x = at + 1
        While x < e
            ' In an UPDATE, DELETED.x and INSERTED.x both become plain x in RETURNING.
            ' PostgreSQL's RETURNING gives the row after the update, so the old values that SQL
            ' Server returns for DELETED are not returned.
            If ts(x).IsWord("INSERTED", "DELETED") AndAlso x + 1 < e AndAlso ts(x + 1).IsOp(".") Then x += 2 : Continue While
            r.Add(ts(x)) : x += 1
        End While
        Return r
    End Function

    ' ---------------------------------------------------------------- pre-scan: relations and aliases

    Private Sub PreScan()
        aliases.Clear() : aliasRel.Clear() : stmtRels.Clear() : implicitAlias.Clear()
        Dim i = 0
        While i < toks.Count
            Dim k = toks(i)
            If k.IsWord("AS") AndAlso i + 1 < toks.Count AndAlso IsAliasTok(toks(i + 1)) Then
                aliases(toks(i + 1).Text) = toks(i + 1).Text
                i += 2 : Continue While
            End If
            If k.IsName AndAlso Not (k.Kind = TokKind.Word AndAlso Keywords.Contains(k.Text)) Then
                Dim parts As New List(Of String)
                Dim j = ReadChain(i, toks.Count, parts)
                Dim rel As RelInfo = Nothing
                Dim afterEnd = j
                If j < toks.Count AndAlso toks(j).IsOp("(") Then
                    If parts.Count > 1 OrElse k.Kind = TokKind.QName Then
                        rel = FindFuncParts(parts)
                        If rel IsNot Nothing AndAlso rel.Cols.Count > 0 Then afterEnd = Parser.MatchParen(toks, j) + 1 Else rel = Nothing
                    End If
                Else
                    rel = FindRelParts(parts, If(i > 0, toks(i - 1), Nothing))
                End If
                If rel IsNot Nothing Then
                    If Not stmtRels.Contains(rel) Then stmtRels.Add(rel)
                    Dim a = afterEnd
                    If a < toks.Count AndAlso toks(a).IsWord("AS") Then a += 1
                    If a < toks.Count AndAlso IsAliasTok(toks(a)) AndAlso toks(a).Kind <> TokKind.Str Then
                        If Not toks(a - 1).IsWord("AS") Then implicitAlias.Add(a)
                        aliases(toks(a).Text) = toks(a).Text
                        aliasRel(toks(a).Text) = rel
                    End If
                End If
                ' a column alias without AS: SELECT expr alias, ...
                If rel Is Nothing AndAlso parts.Count = 1 AndAlso j = i + 1 AndAlso i > 0 AndAlso EndsExpr(toks(i - 1)) AndAlso
                   Not AfterTop(i) AndAlso
                   (j >= toks.Count OrElse toks(j).IsOp(",") OrElse (toks(j).Kind = TokKind.Word AndAlso ListEnd.Contains(toks(j).Text))) Then
                    implicitAlias.Add(i)
                    aliases(k.Text) = k.Text
                End If
                i = Math.Max(j, i + 1) : Continue While
            End If
            i += 1
        End While
    End Sub

    ''' <summary>True when toks(i) follows TOP n or TOP (n).</summary>
    Private Function AfterTop(i As Integer) As Boolean
        If i > 1 AndAlso toks(i - 2).IsWord("TOP") Then Return True
        If Not toks(i - 1).IsOp(")") Then Return False
        Dim d = 0
        For j = i - 1 To 0 Step -1
            If toks(j).IsOp(")") Then d += 1
            If toks(j).IsOp("(") Then d -= 1
            If d = 0 Then Return j > 0 AndAlso toks(j - 1).IsWord("TOP")
        Next
        Return False
    End Function

    Private Shared Function EndsExpr(t As Tok) As Boolean
        Select Case t.Kind
            Case TokKind.Num, TokKind.Str, TokKind.NStr, TokKind.QName, TokKind.Var, TokKind.Bin : Return True
            Case TokKind.Word : Return Not Keywords.Contains(t.Text) OrElse t.IsWord("END", "NULL")
            Case Else : Return t.IsOp(")")
        End Select
    End Function

    Private Shared Function IsAliasTok(t As Tok) As Boolean
        If t.Kind = TokKind.QName OrElse t.Kind = TokKind.Str OrElse t.Kind = TokKind.NStr Then Return True
        Return t.Kind = TokKind.Word AndAlso Not Keywords.Contains(t.Text) AndAlso Not TableHints.Contains(t.Text)
    End Function

    ''' <summary>Reads a dotted name starting at i; returns the index after it.</summary>
    Private Function ReadChain(i As Integer, b As Integer, parts As List(Of String)) As Integer
        parts.Add(toks(i).Text)
        Dim j = i + 1
        While j + 1 < b AndAlso toks(j).IsOp(".") AndAlso (toks(j + 1).IsName OrElse toks(j + 1).IsOp("*"))
            parts.Add(toks(j + 1).Text)
            j += 2
            If parts(parts.Count - 1) = "*" Then Exit While
        End While
        Return j
    End Function

    Private Function FindRelParts(parts As List(Of String), prev As Tok) As RelInfo
        If parts.Count = 1 Then
            If prev Is Nothing OrElse Not (prev.IsWord("FROM", "JOIN", "INTO", "UPDATE", "TABLE", "DELETE") OrElse prev.IsOp(",")) Then Return Nothing
            Return cat.FindRel(Nothing, parts(0))
        End If
        Dim n = parts.Count
        If Not cat.Schemas.ContainsKey(parts(n - 2)) Then Return Nothing
        Return cat.FindRel(cat.Schemas(parts(n - 2)), parts(n - 1))
    End Function

    Private Function FindFuncParts(parts As List(Of String), Optional nargs As Integer = -1) As RelInfo
        Dim n = parts.Count
        If n = 1 Then Return cat.FindFunc(Nothing, parts(0), nargs)
        If Not cat.Schemas.ContainsKey(parts(n - 2)) Then Return Nothing
        Return cat.FindFunc(cat.Schemas(parts(n - 2)), parts(n - 1), nargs)
    End Function

    ' ---------------------------------------------------------------- name resolution

    Private Function SchemaName(s As String) As String
        Dim r As String = Nothing
        If cat.Schemas.TryGetValue(s, r) Then Return r
        Return s
    End Function

    Private Function ColIn(rel As RelInfo, name As String) As String
        Dim r As String = Nothing
        If name = "*" Then Return "*"
        If rel IsNot Nothing AndAlso rel.Cols.TryGetValue(name, r) Then Return Q(r)
        Return Q(If(ResolveLoose(name), name))
    End Function

    ''' <summary>A name without qualifier context: columns of this statement's tables, then aliases,
    ''' then any column of the database.</summary>
    Private Function ResolveLoose(name As String) As String
        Dim r As String = Nothing
        For Each rel In stmtRels
            If rel.Cols.TryGetValue(name, r) Then Return r
        Next
        If aliases.TryGetValue(name, r) Then Return r
        If cat.AllCols.TryGetValue(name, r) Then Return r
        Return Nothing
    End Function

    Private Function ResolveChain(parts As List(Of String), firstTok As Tok) As String
        Dim n = parts.Count
        If n >= 3 AndAlso Not cat.Schemas.ContainsKey(parts(0)) AndAlso cat.Schemas.ContainsKey(parts(1)) Then
            parts = parts.Skip(1).ToList() : n -= 1    ' database.schema.object
        End If
        If n = 1 Then
            Dim nm = parts(0)
            Dim r As String = Nothing
            ' ORDER BY names the result's columns first
            If inOrderBy AndAlso aliases.TryGetValue(nm, r) Then Return Q(r)
            r = ResolveLoose(nm)
            If r IsNot Nothing Then Return Q(r)
            Dim rel = cat.FindRel(Nothing, nm)
            If rel IsNot Nothing Then Return Q(rel.Name)
            If cat.Schemas.ContainsKey(nm) Then Return Q(cat.Schemas(nm))
            If firstTok.Kind = TokKind.QName Then Return Q(nm)
            Return nm
        End If
        If n = 2 Then
            Dim ql = parts(0), c = parts(1)
            Dim a As String = Nothing
            If aliases.TryGetValue(ql, a) Then
                Dim ar As RelInfo = Nothing
                aliasRel.TryGetValue(ql, ar)
                Return Q(a) & "." & ColIn(ar, c)
            End If
            Dim rel = stmtRels.FirstOrDefault(Function(x) String.Equals(x.Name, ql, StringComparison.OrdinalIgnoreCase))
            If rel Is Nothing Then rel = cat.FindRel(Nothing, ql)
            If rel IsNot Nothing AndAlso Not (cat.Schemas.ContainsKey(ql) AndAlso cat.FindRel(cat.Schemas(ql), c) IsNot Nothing) Then
                Return Q(rel.Name) & "." & ColIn(rel, c)
            End If
            If cat.Schemas.ContainsKey(ql) Then
                Dim sch = cat.Schemas(ql)
                Dim r2 = cat.FindRel(sch, c)
                If r2 Is Nothing Then r2 = cat.FindFunc(sch, c)
                Return Q(sch) & "." & Q(If(r2 IsNot Nothing, r2.Name, c))
            End If
            Return Q(ql) & "." & ColIn(Nothing, c)
        End If
        ' schema.table.column
        Dim s = SchemaName(parts(n - 3))
        Dim t = cat.FindRel(s, parts(n - 2))
        Return Q(s) & "." & Q(If(t IsNot Nothing, t.Name, parts(n - 2))) & "." & ColIn(t, parts(n - 1))
    End Function

    ' ---------------------------------------------------------------- emitting

    Private Shared Sub Put(sb As StringBuilder, s As String)
        If sb.Length > 0 AndAlso Not s.StartsWith(",") AndAlso Not s.StartsWith(")") AndAlso sb(sb.Length - 1) <> "("c Then sb.Append(" "c)
        sb.Append(s)
    End Sub

    ''' <summary>Splits the range [a, b) at commas of depth 0.</summary>
    Private Function SplitArgs(a As Integer, b As Integer) As List(Of Tuple(Of Integer, Integer))
        Dim r As New List(Of Tuple(Of Integer, Integer))
        Dim d = 0, s = a
        For i = a To b - 1
            If toks(i).IsOp("(") Then d += 1
            If toks(i).IsOp(")") Then d -= 1
            If d = 0 AndAlso toks(i).IsOp(",") Then r.Add(Tuple.Create(s, i)) : s = i + 1
        Next
        If b > a Then r.Add(Tuple.Create(s, b))
        Return r
    End Function

    Private Function EmitArgs(a As Integer, b As Integer) As List(Of String)
        Return SplitArgs(a, b).Select(Function(x) Emit(x.Item1, x.Item2, False)).ToList()
    End Function

    Private Shared ReadOnly ListEnd As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "FROM", "INTO", "WHERE", "GROUP", "ORDER", "HAVING", "UNION", "EXCEPT", "INTERSECT", "OPTION"}

    Private inOrderBy As Boolean

    Private Function Emit(a As Integer, b As Integer, top As Boolean) As String
        Dim saveOrderBy = inOrderBy
        inOrderBy = False
        Dim r = Emit0(a, b, top)
        inOrderBy = saveOrderBy
        Return r
    End Function

    Private Function Emit0(a As Integer, b As Integer, top As Boolean) As String
        Dim sb As New StringBuilder()
        Dim limit As String = Nothing
        Dim inList = False, listDone = False
        Dim itemUnits = 0, itemChain = False, itemAlias As String = Nothing, itemNamed = False
        Dim i = a

        Dim endItem = Sub()
                          If Not inList Then Return
                          If itemUnits > 0 AndAlso Not itemNamed Then
                              If itemUnits = 1 AndAlso itemChain Then
                                  ' a column keeps the spelling the query gave it
                                  If itemAlias <> "*" Then Put(sb, "AS " & Q(itemAlias))
                              Else
                                  Put(sb, "AS ""?column?""")
                              End If
                          End If
                          OutNames.Add(itemAlias)
                          itemUnits = 0 : itemChain = False : itemAlias = Nothing : itemNamed = False
                      End Sub

        While i < b
            Dim k = toks(i)
            If inList Then
                If k.IsOp(",") Then
                    endItem() : Put(sb, ",") : i += 1 : Continue While
                End If
                If k.Kind = TokKind.Word AndAlso ListEnd.Contains(k.Text) Then endItem() : inList = False : listDone = True
            End If

            If k.IsWord("SELECT") Then
                Put(sb, "SELECT") : i += 1
                If i < b AndAlso toks(i).IsWord("DISTINCT", "ALL") Then Put(sb, toks(i).Up) : i += 1
                If i < b AndAlso toks(i).IsWord("TOP") Then
                    i += 1
                    If toks(i).IsOp("(") Then
                        Dim j = Parser.MatchParen(toks, i)
                        limit = Emit(i + 1, j, False) : i = j + 1
                    Else
                        limit = toks(i).Text : i += 1
                    End If
                    ' TOP n PERCENT is read as plain TOP n. TOP (10) PERCENT therefore returns at
                    ' most ten rows, where SQL Server returns ten percent of the result.
                    If i < b AndAlso toks(i).IsWord("PERCENT") Then i += 1
                    ' WITH TIES is dropped, so LIMIT cuts off rows that tie with the last one; SQL
                    ' Server would also return those rows.
                    If i + 1 < b AndAlso toks(i).IsWord("WITH") AndAlso toks(i + 1).IsWord("TIES") Then i += 2
                End If
                If top AndAlso Not listDone AndAlso Not inList Then inList = True
                Continue While
            End If

            If inList Then itemUnits += 1 : itemChain = False
            If k.IsWord("ORDER") AndAlso i + 1 < b AndAlso toks(i + 1).IsWord("BY") Then inOrderBy = True

            Select Case k.Kind
                Case TokKind.Str, TokKind.NStr
                    Put(sb, Lit(k.Text)) : i += 1
                Case TokKind.Num
                    Put(sb, k.Text) : i += 1
                Case TokKind.Bin
                    Put(sb, "'\x" & k.Text & "'::bytea") : i += 1
                Case TokKind.Var
                    If k.Text.Equals("@@IDENTITY", StringComparison.OrdinalIgnoreCase) Then
                        Put(sb, "sys.identity()")
                    Else
                        Put(sb, VarMap(k.Text))
                    End If
                    i += 1
                Case TokKind.Op
                    If k.IsOp("(") Then
                        Dim j = Parser.MatchParen(toks, i)
                        ' a lone table hint such as (NOLOCK)
                        If j = i + 2 AndAlso toks(i + 1).Kind = TokKind.Word AndAlso TableHints.Contains(toks(i + 1).Text) Then
                            ' Dropping NOLOCK and the other hints leaves reads to PostgreSQL's
                            ' isolation. Unlike SQL Server under NOLOCK, they never see
                            ' uncommitted rows.
                            i = j + 1 : Continue While
                        End If
                        Put(sb, "(" & Emit(i + 1, j, False) & ")")
                        i = j + 1
                    Else
                        Select Case k.Text
                            Case "^" : Put(sb, "#")
                            Case "!<" : Put(sb, ">=")
                            Case "!>" : Put(sb, "<=")
                            Case Else : Put(sb, k.Text)
                        End Select
                        If k.IsOp("*") AndAlso inList AndAlso itemUnits = 1 Then itemChain = True : itemAlias = "*"
                        i += 1
                    End If
                Case Else
                    i = EmitName(sb, i, b, inList, itemChain, itemAlias, itemNamed)
            End Select
        End While
        If inList Then endItem()
        If limit IsNot Nothing Then Put(sb, "LIMIT " & limit)
        Return sb.ToString()
    End Function

    ''' <summary>Emits a word or name starting at i: keyword, alias definition, function call or
    ''' (dotted) name. Returns the index after it.</summary>
    Private Function EmitName(sb As StringBuilder, i As Integer, b As Integer, inList As Boolean,
                              ByRef itemChain As Boolean, ByRef itemAlias As String, ByRef itemNamed As Boolean) As Integer
        Dim k = toks(i)
        Dim isWord = k.Kind = TokKind.Word
        Dim nextParen = i + 1 < b AndAlso toks(i + 1).IsOp("(")

        If isWord AndAlso nextParen AndAlso (Not Keywords.Contains(k.Text) OrElse k.IsWord("LEFT", "RIGHT")) Then
            Dim j = Parser.MatchParen(toks, i + 1)
            Dim f = EmitBuiltin(k.Up, i + 2, j)
            If f IsNot Nothing Then Put(sb, f) : Return j + 1
        End If

        If isWord AndAlso Keywords.Contains(k.Text) Then
            If k.IsWord("AS") AndAlso i + 1 < b AndAlso IsAliasTok(toks(i + 1)) Then
                Put(sb, "AS " & Q(toks(i + 1).Text))
                If inList Then itemNamed = True : itemAlias = toks(i + 1).Text
                Return i + 2
            End If
            ' WITH (hint, ...) after a table is dropped the same way, with the same effect on
            ' locking and isolation.
            If k.IsWord("WITH") AndAlso nextParen AndAlso i + 2 < b AndAlso TableHints.Contains(toks(i + 2).Text) Then
                Return Parser.MatchParen(toks, i + 1) + 1
            End If
            ' COLLATE and its collation name are dropped. Comparisons keep the column's own
            ' behaviour rather than the collation SQL Server would apply to that expression.
            If k.IsWord("COLLATE") Then Return i + 2
            If k.IsWord("OPTION") AndAlso nextParen Then Return Parser.MatchParen(toks, i + 1) + 1
            If k.IsWord("CURRENT_TIMESTAMP") Then Put(sb, "LOCALTIMESTAMP") : Return i + 1
            Put(sb, k.Up)
            Return i + 1
        End If

        If implicitAlias.Contains(i) Then
            Put(sb, Q(k.Text))
            If inList Then itemNamed = True : itemAlias = k.Text
            Return i + 1
        End If

        Dim parts As New List(Of String)
        Dim e = ReadChain(i, b, parts)
        If e < b AndAlso toks(e).IsOp("(") AndAlso Not (i > 0 AndAlso toks(i - 1).IsWord("INTO")) Then
            ' a function of the database (dbo.JK_..., CDN.fn...), arguments cast to its parameter types
            Dim j = Parser.MatchParen(toks, e)
            Dim args = EmitArgs(e + 1, j)
            Dim f = FindFuncParts(parts, args.Count)
            Dim name As String
            If f IsNot Nothing Then
                name = Q(f.Schema) & "." & Q(f.Name)
                If f.ArgTypes.Count = args.Count Then
                    For x = 0 To args.Count - 1
                        args(x) = "CAST(" & args(x) & " AS " & f.ArgTypes(x) & ")"
                    Next
                End If
            ElseIf parts.Count = 1 AndAlso isWord Then
                name = parts(0).ToLowerInvariant()
            Else
                name = String.Join(".", parts.Select(Function(p) Q(p)))
            End If
            Put(sb, name & "(" & String.Join(", ", args) & ")")
            Return j + 1
        End If
        Put(sb, ResolveChain(parts, k))
        If inList Then itemChain = True : itemAlias = parts(parts.Count - 1)
        Return e
    End Function

    ' ---------------------------------------------------------------- built-in functions

    Private Function EmitBuiltin(name As String, a As Integer, b As Integer) As String
        Select Case name
            Case "CAST"
                Dim asAt = -1, d = 0
                For x = a To b - 1
                    If toks(x).IsOp("(") Then d += 1
                    If toks(x).IsOp(")") Then d -= 1
                    If d = 0 AndAlso toks(x).IsWord("AS") Then asAt = x
                Next
                If asAt < 0 Then Return Nothing
                Return CastTo(Emit(a, asAt, False), asAt + 1, b, Nothing)
            Case "CONVERT"
                Dim args = SplitArgs(a, b)
                If args.Count < 2 Then Return Nothing
                Dim style = If(args.Count > 2, Emit(args(2).Item1, args(2).Item2, False), Nothing)
                Return CastTo(Emit(args(1).Item1, args(1).Item2, False), args(0).Item1, args(0).Item2, style)
            Case "TRY_CAST", "TRY_CONVERT"
                Return Nothing
        End Select
        Dim simple As String = Nothing
        Select Case name
            ' ISNULL maps to COALESCE, whose result type comes from all of its arguments. SQL
            ' Server's ISNULL takes the first argument's type, so ISNULL on a varchar(2) column
            ' with 'abcd' gives 'ab' there but 'abcd' here.
            Case "ISNULL" : simple = "COALESCE"
            Case "LEN" : simple = "sys.len"
            Case "DATALENGTH" : simple = "octet_length"
            Case "YEAR" : simple = "sys.year"
            Case "MONTH" : simple = "sys.month"
            Case "DAY" : simple = "sys.day"
            Case "OBJECT_ID" : simple = "sys.object_id"
            Case "SPACE" : Return "repeat(' ', " & Emit(a, b, False) & ")"
            Case "REPLICATE" : simple = "repeat"
            Case "GETDATE", "SYSDATETIME", "CURRENT_TIMESTAMP" : Return "LOCALTIMESTAMP"
            Case "GETUTCDATE", "SYSUTCDATETIME" : Return "(now() AT TIME ZONE 'UTC')"
            Case "NEWID" : Return "gen_random_uuid()"
            ' SCOPE_IDENTITY and IDENT_CURRENT map to the same call as @@IDENTITY, and
            ' IDENT_CURRENT's table argument is never read. In SQL Server these differ: @@IDENTITY
            ' also sees values from triggers, and IDENT_CURRENT gives the named table's last value
            ' from any session.
            Case "SCOPE_IDENTITY", "IDENT_CURRENT" : Return "sys.identity()"
            Case "COUNT" : Return "CAST(count(" & Emit(a, b, False) & ") AS integer)"
            Case "COUNT_BIG" : simple = "count"
            Case "CHARINDEX"
                Dim args = EmitArgs(a, b)
                ' Only the first two arguments are used. CHARINDEX's optional third argument, the
                ' start position that SQL Server honours, is ignored.
                Return "strpos(" & args(1) & ", " & args(0) & ")"
            Case "IIF"
                Dim args = EmitArgs(a, b)
                Return "(CASE WHEN " & args(0) & " THEN " & args(1) & " ELSE " & args(2) & " END)"
            Case "DATEADD", "DATEDIFF"
                Dim args = SplitArgs(a, b)
                Dim part = Lit(toks(args(0).Item1).Text.ToLowerInvariant())
                Return "sys." & name.ToLowerInvariant() & "(" & part & ", " & Emit(args(1).Item1, args(1).Item2, False) & ", " &
                       Emit(args(2).Item1, args(2).Item2, False) & ")"
            Case "DATEPART"
                Dim args = SplitArgs(a, b)
                Dim part = toks(args(0).Item1).Text.ToLowerInvariant()
                Select Case part
                    Case "yy", "yyyy" : part = "year"
                    Case "mm", "m" : part = "month"
                    Case "dd", "d" : part = "day"
                    Case "hh" : part = "hour"
                    Case "mi", "n" : part = "minute"
                    ' EXTRACT(second) keeps the fraction, and the integer cast rounds it. A time
                    ' at 59.7 seconds gives 60 here, where SQL Server's DATEPART gives 59.
                    Case "ss", "s" : part = "second"
                    ' dow counts Sunday as 0. SQL Server's weekday counts Sunday as 1 under the
                    ' default US setting and follows SET DATEFIRST, which is not consulted here.
                    Case "dw", "weekday" : part = "dow"
                End Select
                Return "CAST(EXTRACT(" & part & " FROM " & Emit(args(1).Item1, args(1).Item2, False) & ") AS integer)"
        End Select
        If simple Is Nothing Then Return Nothing
        Return simple & "(" & Emit(a, b, False) & ")"
    End Function

    ''' <summary>CAST(expr AS type) / CONVERT(type, expr [, style]); the type is toks [a, b).</summary>
    Private Function CastTo(expr As String, a As Integer, b As Integer, style As String) As String
        Dim tname = toks(a).Text.ToLowerInvariant()
        Dim targs As New List(Of String)
        If a + 1 < b AndAlso toks(a + 1).IsOp("(") Then
            For x = a + 2 To b - 1
                If toks(x).Kind = TokKind.Num OrElse toks(x).Kind = TokKind.Word Then targs.Add(toks(x).Text)
            Next
        End If
        Select Case tname
            Case "char", "varchar", "nchar", "nvarchar", "text", "ntext", "sysname"
                Dim inner = If(style Is Nothing, "CAST(" & expr & " AS text)", "sys.convert_text(" & expr & ", " & style & ")")
                If targs.Count > 0 AndAlso Not targs(0).Equals("max", StringComparison.OrdinalIgnoreCase) Then
                    ' For char and nchar this only truncates. SQL Server pads a shorter value with
                    ' spaces to the full length, so CAST('ab' AS char(4)) gives 'ab  ' there but
                    ' 'ab' here.
                    inner = "left(" & inner & ", " & targs(0) & ")"
                End If
                Return "CAST(" & inner & " AS citext)"
            Case "datetime", "smalldatetime", "datetime2", "date"
                If style IsNot Nothing Then
                    Dim v = "sys.to_datetime(" & expr & ", " & style & ")"
                    Return If(tname = "date", "CAST(" & v & " AS date)", v)
                End If
        End Select
        Return "CAST(" & expr & " AS " & MapType(tname, targs) & ")"
    End Function

    ''' <summary>The PostgreSQL type for a T-SQL type name (and its arguments).</summary>
    Public Shared Function MapType(name As String, args As List(Of String)) As String
        Select Case name.ToLowerInvariant()
            Case "int", "integer" : Return "integer"
            Case "bigint" : Return "bigint"
            ' tinyint widens to smallint, so negative values and values above 255 are accepted;
            ' SQL Server rejects them for tinyint.
            Case "smallint", "tinyint" : Return "smallint"
            Case "bit" : Return "boolean"
            Case "decimal", "numeric", "dec"
                If args.Count >= 2 Then Return "numeric(" & args(0) & "," & args(1) & ")"
                If args.Count = 1 Then Return "numeric(" & args(0) & ",0)"
                Return "numeric(18,0)"
            Case "money" : Return "numeric(19,4)"
            Case "smallmoney" : Return "numeric(10,4)"
            Case "float"
                If args.Count > 0 AndAlso Val(args(0)) <= 24 Then Return "real"
                Return "double precision"
            Case "real" : Return "real"
            Case "char", "varchar", "nchar", "nvarchar", "text", "ntext", "sysname", "xml" : Return "citext"
            Case "datetime" : Return "timestamp(3)"
            Case "smalldatetime" : Return "timestamp(0)"
            Case "datetime2" : Return "timestamp"
            Case "date" : Return "date"
            Case "time" : Return "time"
            Case "datetimeoffset" : Return "timestamptz"
            Case "uniqueidentifier" : Return "uuid"
            ' rowversion and timestamp become a plain bytea column that nothing fills. SQL Server
            ' generates a new value for them on every insert and update.
            Case "binary", "varbinary", "image", "rowversion", "timestamp" : Return "bytea"
            ' sql_variant keeps only the text of a value. The value's base type, which SQL Server
            ' stores with it, is lost.
            Case "sql_variant" : Return "text"
            Case Else : Return name
        End Select
    End Function

    ''' <summary>Reads a type at toks(i) (name with optional (args)); returns the PostgreSQL type.</summary>
    Public Shared Function ReadType(ts As List(Of Tok), ByRef i As Integer) As String
        Dim name = ts(i).Text
        i += 1
        Dim args As New List(Of String)
        If i < ts.Count AndAlso ts(i).IsOp("(") Then
            Dim j = Parser.MatchParen(ts, i)
            For x = i + 1 To j - 1
                If ts(x).Kind = TokKind.Num OrElse ts(x).Kind = TokKind.Word Then args.Add(ts(x).Text)
            Next
            i = j + 1
        End If
        Return MapType(name, args)
    End Function

    ' ---------------------------------------------------------------- CREATE TABLE

    Private Function CreateTable() As String
        Dim i = 2
        Dim parts As New List(Of String)
        i = ReadChain(i, toks.Count, parts)
        Dim tname = If(parts.Count > 1, Q(SchemaName(parts(parts.Count - 2))) & ".", "") & Q(parts(parts.Count - 1))
        If i >= toks.Count OrElse Not toks(i).IsOp("(") Then Throw New TsqlException("Incorrect syntax near '" & tname & "'.", 102)
        Dim close = Parser.MatchParen(toks, i)
        Dim items = SplitArgs(i + 1, close)
        Dim cols As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each it In items
            Dim f = toks(it.Item1)
            If Not f.IsWord("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK", "INDEX") Then cols(f.Text) = f.Text
        Next
        Dim out As New List(Of String)
        For Each it In items
            out.Add(TableItem(it.Item1, it.Item2, cols))
        Next
        Return "CREATE TABLE " & tname & " (" & vbLf & "  " & String.Join("," & vbLf & "  ", out.Where(Function(x) x <> "")) & vbLf & ")"
    End Function

    Private Function ColList(a As Integer, b As Integer, cols As Dictionary(Of String, String)) As String
        Dim r As New List(Of String)
        For x = a To b - 1
            If toks(x).IsName AndAlso Not toks(x).IsWord("ASC", "DESC") Then
                Dim c As String = Nothing
                r.Add(Q(If(cols IsNot Nothing AndAlso cols.TryGetValue(toks(x).Text, c), c, toks(x).Text)))
            End If
        Next
        Return "(" & String.Join(", ", r) & ")"
    End Function

    Private Function TableItem(a As Integer, b As Integer, cols As Dictionary(Of String, String)) As String
        Dim sb As New StringBuilder()
        Dim i = a
        ' Index definitions inside CREATE TABLE are dropped, so no index is created, unlike SQL
        ' Server.
        If toks(i).IsWord("INDEX") Then Return ""
        Dim isColumn = Not toks(i).IsWord("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK")
        If isColumn Then
            Put(sb, Q(toks(i).Text)) : i += 1
            Put(sb, ReadType(toks, i))
        End If
        While i < b
            Dim k = toks(i)
            If k.IsWord("CONSTRAINT") Then
                ' a named DEFAULT has no name in PostgreSQL
                If i + 2 < b AndAlso toks(i + 2).IsWord("DEFAULT") Then
                    i += 2
                Else
                    Put(sb, "CONSTRAINT " & Q(toks(i + 1).Text)) : i += 2
                End If
            ElseIf k.IsWord("PRIMARY", "UNIQUE") Then
                Put(sb, If(k.IsWord("PRIMARY"), "PRIMARY KEY", "UNIQUE"))
                i += If(k.IsWord("PRIMARY"), 2, 1)
                If i < b AndAlso toks(i).IsWord("CLUSTERED", "NONCLUSTERED") Then i += 1
                If i < b AndAlso toks(i).IsOp("(") Then
                    Dim j = Parser.MatchParen(toks, i)
                    Put(sb, ColList(i + 1, j, cols)) : i = j + 1
                End If
            ElseIf k.IsWord("WITH") AndAlso i + 1 < b AndAlso toks(i + 1).IsOp("(") Then
                i = Parser.MatchParen(toks, i + 1) + 1
            ElseIf k.IsWord("ON", "TEXTIMAGE_ON") AndAlso i + 1 < b AndAlso toks(i + 1).IsName Then
                i += 2
            ElseIf k.IsWord("IDENTITY") Then
                Put(sb, "GENERATED BY DEFAULT AS IDENTITY") : i += 1
                If i < b AndAlso toks(i).IsOp("(") Then
                    Dim j = Parser.MatchParen(toks, i)
                    Dim ar = EmitArgs(i + 1, j)
                    If ar.Count = 2 Then Put(sb, "(START WITH " & ar(0) & " INCREMENT BY " & ar(1) & ")")
                    i = j + 1
                End If
            ElseIf k.IsWord("NOT") AndAlso i + 1 < b AndAlso toks(i + 1).IsWord("NULL") Then
                Put(sb, "NOT NULL") : i += 2
            ElseIf k.IsWord("NULL") Then
                Put(sb, "NULL") : i += 1
            ElseIf k.IsWord("DEFAULT") Then
                Dim j = i + 1
                If j < b AndAlso toks(j).IsOp("(") Then j = Parser.MatchParen(toks, j) + 1 Else j += 1
                Put(sb, "DEFAULT " & Emit(i + 1, j, False)) : i = j
            ElseIf k.IsWord("FOREIGN") Then
                i += 2
                Dim j = Parser.MatchParen(toks, i)
                Put(sb, "FOREIGN KEY " & ColList(i + 1, j, cols)) : i = j + 1
            ElseIf k.IsWord("REFERENCES") Then
                Dim ps As New List(Of String)
                Dim j = ReadChain(i + 1, b, ps)
                Dim rel = FindRelParts(ps, toks(i))
                Put(sb, "REFERENCES " & If(rel IsNot Nothing, Q(rel.Schema) & "." & Q(rel.Name), String.Join(".", ps.Select(Function(p) Q(p)))))
                i = j
                If i < b AndAlso toks(i).IsOp("(") Then
                    Dim e = Parser.MatchParen(toks, i)
                    Put(sb, ColList(i + 1, e, If(rel IsNot Nothing, rel.Cols, Nothing))) : i = e + 1
                End If
            ElseIf k.IsWord("CHECK") Then
                Dim j = Parser.MatchParen(toks, i + 1)
                Put(sb, "CHECK (" & Emit(i + 2, j, False) & ")") : i = j + 1
            ElseIf k.IsWord("COLLATE") Then
                i += 2
            ElseIf k.IsWord("ROWGUIDCOL", "SPARSE", "CLUSTERED", "NONCLUSTERED", "ASC", "DESC") Then
                i += 1
            Else
                Put(sb, Emit(i, i + 1, False)) : i += 1
            End If
        End While
        Return sb.ToString()
    End Function

End Class
