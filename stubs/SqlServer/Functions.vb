' Part of the SQL Server stand-in for the ERP's databases: CREATE FUNCTION in T-SQL becomes a
' PostgreSQL function (inline table-valued: LANGUAGE sql; scalar: PL/pgSQL).

Public Module SelAssign
    Private ReadOnly ListEnd As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "FROM", "WHERE", "GROUP", "ORDER", "HAVING", "UNION", "INTO", "OPTION", "EXCEPT", "INTERSECT"}

    ''' <summary>SELECT [TOP n] @a = x, @b = y FROM ... becomes SELECT [TOP n] x AS [c1], y AS [c2] FROM ...;
    ''' the variables are added to vars in order.</summary>
    Public Function Rewrite(toks As List(Of Tok), vars As List(Of String)) As List(Of Tok)
        Dim r As New List(Of Tok) From {toks(0)}
        Dim i = 1
        If toks(i).IsWord("DISTINCT", "ALL") Then r.Add(toks(i)) : i += 1
        If toks(i).IsWord("TOP") Then
            r.Add(toks(i)) : i += 1
            If toks(i).IsOp("(") Then
                Dim j = Parser.MatchParen(toks, i)
                r.AddRange(toks.GetRange(i, j - i + 1)) : i = j + 1
            Else
                r.Add(toks(i)) : i += 1
            End If
        End If
        Dim n = 0
        Do
            If i + 1 >= toks.Count OrElse toks(i).Kind <> TokKind.Var OrElse Not toks(i + 1).IsOp("=") Then
                Throw New TsqlException("A SELECT statement that assigns a value to a variable must not be combined with data-retrieval operations.", 141)
            End If
            vars.Add(toks(i).Text)
            i += 2
            Dim d = 0, s = i
            While i < toks.Count
                If toks(i).IsOp("(") Then d += 1
                If toks(i).IsOp(")") Then d -= 1
                If d = 0 AndAlso (toks(i).IsOp(",") OrElse (toks(i).Kind = TokKind.Word AndAlso ListEnd.Contains(toks(i).Text))) Then Exit While
                i += 1
            End While
            r.AddRange(toks.GetRange(s, i - s))
            n += 1
            r.Add(New Tok(TokKind.Word, "AS")) : r.Add(New Tok(TokKind.QName, "c" & n))
            If i < toks.Count AndAlso toks(i).IsOp(",") Then
                r.Add(toks(i)) : i += 1
            Else
                Exit Do
            End If
        Loop
        r.AddRange(toks.GetRange(i, toks.Count - i))
        Return r
    End Function
End Module

Public Class FunctionTranslator
    Private ReadOnly cat As Catalog
    ''' <summary>Returns (name, type) of the columns of a SELECT text.</summary>
    Private ReadOnly describe As Func(Of String, List(Of String()))
    Private ReadOnly declared As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly decls As New List(Of String)
    Private retType As String

    Public Sub New(c As Catalog, describeSelect As Func(Of String, List(Of String())))
        cat = c : describe = describeSelect
    End Sub

    Private Shared Function Q(s As String) As String
        Return Translator.Q(s)
    End Function

    ''' <summary>The PostgreSQL statements that create the function.</summary>
    Public Function Translate(toks As List(Of Tok)) As List(Of String)
        Dim i = 1
        Dim replace = toks(0).IsWord("ALTER")
        If toks(i).IsWord("OR") Then replace = True : i += 2
        i += 1 ' FUNCTION
        Dim parts As New List(Of String) From {toks(i).Text}
        i += 1
        While toks(i).IsOp(".")
            parts.Add(toks(i + 1).Text) : i += 2
        End While
        ' SQL Server puts a new function with no schema in its name into the creating user's
        ' default schema, but here it always goes to dbo.
        Dim schema = "dbo"
        If parts.Count > 1 Then
            schema = parts(parts.Count - 2)
            If cat.Schemas.ContainsKey(schema) Then schema = cat.Schemas(schema)
        End If
        Dim fname = Q(schema) & "." & Q(parts(parts.Count - 1))

        ' parameters
        Dim pnames As New List(Of String), ptypes As New List(Of String)
        If Not toks(i).IsOp("(") Then Throw New TsqlException("Incorrect syntax near '" & toks(i).Text & "'.", 102)
        Dim close = Parser.MatchParen(toks, i)
        Dim a = i + 1
        While a < close
            Dim k = a + 1
            If toks(k).IsWord("AS") Then k += 1
            pnames.Add(toks(a).Text)
            ptypes.Add(Translator.ReadType(toks, k))
            ' Everything after the type up to the comma is skipped, so a parameter default such as
            ' = 0 is dropped, while SQL Server keeps the default and lets a caller pass DEFAULT
            ' for that argument.
            While k < close AndAlso Not toks(k).IsOp(",") : k += 1 : End While
            a = k + 1
        End While
        i = close + 1
        If Not toks(i).IsWord("RETURNS") Then Throw New TsqlException("Incorrect syntax near '" & toks(i).Text & "'.", 102)
        i += 1
        Dim inline = toks(i).IsWord("TABLE")
        If toks(i).Kind = TokKind.Var Then Throw New TsqlException("Multi-statement table-valued functions are not supported by the stand-in.", 50000)
        If inline Then i += 1 Else retType = Translator.ReadType(toks, i)
        ' Options before AS, such as WITH SCHEMABINDING or RETURNS NULL ON NULL INPUT, are skipped
        ' and have no effect. In SQL Server, RETURNS NULL ON NULL INPUT makes a scalar function
        ' give NULL without running its body when any argument is NULL.
        While i < toks.Count AndAlso Not toks(i).IsWord("AS") : i += 1 : End While
        i += 1

        Dim result As New List(Of String)
        Dim sig = String.Join(", ", ptypes)
        ' ALTER FUNCTION becomes a conditional drop followed by a create, so altering a function
        ' that does not exist creates it, whereas SQL Server fails because there is nothing to
        ' alter.
        If replace Then result.Add("DROP FUNCTION IF EXISTS " & fname & "(" & sig & ")")

        If inline Then
            If Not toks(i).IsWord("RETURN") Then Throw New TsqlException("Incorrect syntax near '" & toks(i).Text & "'.", 102)
            i += 1
            Dim last = toks.Count - 1
            While last > i AndAlso toks(last).IsOp(";") : last -= 1 : End While
            Dim body As List(Of Tok)
            If toks(i).IsOp("(") AndAlso Parser.MatchParen(toks, i) = last Then
                body = toks.GetRange(i + 1, last - i - 1)
            Else
                body = toks.GetRange(i, last - i + 1)
            End If
            Dim index = Function(v As String) As Integer
                            Dim x = pnames.FindIndex(Function(p) String.Equals(p, v, StringComparison.OrdinalIgnoreCase))
                            If x < 0 Then Throw New TsqlException("Must declare the scalar variable """ & v & """.", 137)
                            Return x
                        End Function
            Dim sql = New Translator(cat) With {.VarMap = Function(v) "$" & (index(v) + 1)}.Translate(body)
            Dim probe = New Translator(cat) With {.VarMap = Function(v) "CAST(NULL AS " & ptypes(index(v)) & ")"}.Translate(body)
            Dim cols = describe(probe)
            Dim ps As New List(Of String)
            For x = 0 To pnames.Count - 1
                ps.Add(Q("p_" & pnames(x).TrimStart("@"c).ToLowerInvariant()) & " " & ptypes(x))
            Next
            result.Add("CREATE FUNCTION " & fname & "(" & String.Join(", ", ps) & ") RETURNS TABLE(" &
                       String.Join(", ", cols.Select(Function(c) Q(c(0)) & " " & c(1))) & ") LANGUAGE sql STABLE AS $tds$" & vbLf &
                       sql & vbLf & "$tds$")
            Return result
        End If

        ' scalar function: BEGIN ... END as PL/pgSQL
        Dim ps2 As New List(Of String)
        For x = 0 To pnames.Count - 1
            declared.Add(pnames(x))
            ps2.Add(V(pnames(x)) & " " & ptypes(x))
        Next
        Dim stmts = Parser.ParseBatch(toks.GetRange(i, toks.Count - i))
        Dim sb As New StringBuilder()
        For Each s In stmts
            Gen(s, sb)
        Next
        ' The trailing RETURN NULL lets a body whose last statement is not RETURN run and give
        ' NULL, whereas SQL Server refuses to create such a scalar function.
        result.Add("CREATE FUNCTION " & fname & "(" & String.Join(", ", ps2) & ") RETURNS " & retType & " LANGUAGE plpgsql AS $tds$" & vbLf &
                   "DECLARE" & vbLf & String.Join(vbLf, decls) & vbLf & "tds_r record;" & vbLf &
                   "BEGIN" & vbLf & sb.ToString() & "RETURN NULL;" & vbLf & "END" & vbLf & "$tds$")
        Return result
    End Function

    Private Function V(name As String) As String
        If Not declared.Contains(name) Then Throw New TsqlException("Must declare the scalar variable """ & name & """.", 137)
        Return Q("v_" & name.Substring(1).ToLowerInvariant())
    End Function

    Private Function Expr(ts As List(Of Tok)) As String
        Return New Translator(cat) With {.VarMap = AddressOf V}.Translate(ts)
    End Function

    Private Sub Gen(s As Stmt, sb As StringBuilder)
        Select Case s.Kind
            Case StmtKind.Block
                For Each x In s.Body
                    Gen(x, sb)
                Next
            Case StmtKind.[Declare]
                Dim t = s.Toks
                Dim i = 1
                While i < t.Count
                    Dim name = t(i).Text
                    Dim k = i + 1
                    If t(k).IsWord("AS") Then k += 1
                    If t(k).IsWord("TABLE") Then Throw New TsqlException("Table variables are not supported by the stand-in.", 50000)
                    Dim typ = Translator.ReadType(t, k)
                    If declared.Add(name) Then decls.Add(V(name) & " " & typ & ";")
                    If k < t.Count AndAlso t(k).IsOp("=") Then
                        Dim d = 0, st = k + 1
                        k += 1
                        While k < t.Count
                            If t(k).IsOp("(") Then d += 1
                            If t(k).IsOp(")") Then d -= 1
                            If d = 0 AndAlso t(k).IsOp(",") Then Exit While
                            k += 1
                        End While
                        sb.Append(V(name) & " := (" & Expr(t.GetRange(st, k - st)) & ");" & vbLf)
                    End If
                    i = k + 1
                End While
            Case StmtKind.SetVar
                Dim t = s.Toks
                Dim target = V(t(1).Text)
                Dim e = Expr(t.GetRange(3, t.Count - 3))
                Dim op = t(2).Text
                If op = "=" Then
                    sb.Append(target & " := (" & e & ");" & vbLf)
                Else
                    sb.Append(target & " := " & target & " " & op.Substring(0, 1) & " (" & e & ");" & vbLf)
                End If
            Case StmtKind.SelVar
                Dim vars As New List(Of String)
                Dim q = SelAssign.Rewrite(s.Toks, vars)
                sb.Append("FOR tds_r IN " & Expr(q) & " LOOP" & vbLf)
                For k = 0 To vars.Count - 1
                    sb.Append(V(vars(k)) & " := tds_r.""c" & (k + 1) & """;" & vbLf)
                Next
                sb.Append("END LOOP;" & vbLf)
            Case StmtKind.[If]
                sb.Append("IF " & Expr(s.Toks) & " THEN" & vbLf)
                Gen(s.ThenS, sb)
                If s.ElseS IsNot Nothing Then
                    sb.Append("ELSE" & vbLf)
                    Gen(s.ElseS, sb)
                End If
                sb.Append("END IF;" & vbLf)
            Case StmtKind.[Return]
                If s.Toks.Count > 1 Then
                    sb.Append("RETURN CAST((" & Expr(s.Toks.GetRange(1, s.Toks.Count - 1)) & ") AS " & retType & ");" & vbLf)
                Else
                    sb.Append("RETURN NULL;" & vbLf)
                End If
            Case StmtKind.Sql
                sb.Append(Expr(s.Toks) & ";" & vbLf)
            Case StmtKind.SetOpt, StmtKind.Noop
            Case Else
                Throw New TsqlException("This statement is not supported inside a function by the stand-in.", 50000)
        End Select
    End Sub
End Class
