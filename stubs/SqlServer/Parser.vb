' Part of the SQL Server stand-in for the ERP's databases: splits a T-SQL batch into statements
' and control flow (IF/ELSE, BEGIN/END, DECLARE, SET, SELECT @v = ..., RETURN).

Public Enum StmtKind
    Sql         ' a statement handed to PostgreSQL
    [If]
    Block
    [Declare]
    SetVar      ' SET @v = expr
    SelVar      ' SELECT @v = expr, ... [FROM ...]
    SetOpt      ' SET NOCOUNT ON and similar
    [Return]
    Tran        ' BEGIN TRAN / COMMIT / ROLLBACK
    CreateFunc  ' CREATE FUNCTION ... (the rest of the batch)
    Noop        ' PRINT and other statements without effect here
End Enum

Public Class Stmt
    Public Kind As StmtKind
    Public Toks As New List(Of Tok)   ' the statement (Sql, SetVar, SelVar, ...) or the IF condition
    Public Body As List(Of Stmt)      ' Block
    Public ThenS As Stmt, ElseS As Stmt
End Class

Public Class Parser
    Private ReadOnly t As List(Of Tok)
    Private pos As Integer

    ' words that begin a new statement when met at nesting depth 0
    Private Shared ReadOnly Starters As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "SELECT", "INSERT", "UPDATE", "DELETE", "SET", "IF", "BEGIN", "END", "ELSE", "DECLARE", "RETURN",
        "CREATE", "ALTER", "DROP", "EXEC", "EXECUTE", "PRINT", "WHILE", "TRUNCATE", "COMMIT", "ROLLBACK",
        "USE", "RAISERROR", "THROW", "GRANT", "MERGE", "BREAK", "CONTINUE", "GOTO", "SAVE"}

    Public Sub New(toks As List(Of Tok))
        t = toks
    End Sub

    Public Shared Function ParseBatch(toks As List(Of Tok)) As List(Of Stmt)
        Dim p As New Parser(toks)
        Dim r = p.ParseList(False)
        If p.pos < toks.Count Then Throw New TsqlException("Incorrect syntax near '" & toks(p.pos).Text & "'.", 102)
        Return r
    End Function

    Private Function Peek(Optional k As Integer = 0) As Tok
        If pos + k < t.Count Then Return t(pos + k)
        Return Nothing
    End Function

    Private Function ParseList(untilEnd As Boolean) As List(Of Stmt)
        Dim r As New List(Of Stmt)
        While pos < t.Count
            If t(pos).IsOp(";") Then pos += 1 : Continue While
            If untilEnd AndAlso t(pos).IsWord("END") Then Return r
            If t(pos).IsWord("ELSE", "END") Then Exit While
            r.Add(ParseStatement())
        End While
        If untilEnd Then Throw New TsqlException("Incorrect syntax: BEGIN without END.", 102)
        Return r
    End Function

    Private Function ParseStatement() As Stmt
        Dim k = t(pos)
        Dim s As New Stmt()
        If k.IsWord("IF") Then
            pos += 1
            s.Kind = StmtKind.[If]
            s.Toks = Collect(True, "IF")
            If pos >= t.Count Then Throw New TsqlException("Incorrect syntax near the end of the IF statement.", 102)
            s.ThenS = ParseStatement()
            While pos < t.Count AndAlso t(pos).IsOp(";") : pos += 1 : End While
            If pos < t.Count AndAlso t(pos).IsWord("ELSE") Then
                pos += 1
                s.ElseS = ParseStatement()
            End If
            Return s
        End If
        If k.IsWord("BEGIN") Then
            Dim nx = Peek(1)
            If nx IsNot Nothing AndAlso nx.IsWord("TRAN", "TRANSACTION", "DISTRIBUTED") Then
                s.Kind = StmtKind.Tran
                s.Toks = Collect(False, "TRAN")
                Return s
            End If
            pos += 1
            s.Kind = StmtKind.Block
            s.Body = ParseList(True)
            pos += 1 ' END
            Return s
        End If
        If k.IsWord("CREATE", "ALTER") Then
            Dim j = pos + 1
            If t.Count > j + 1 AndAlso t(j).IsWord("OR") Then j += 2
            If j < t.Count AndAlso t(j).IsWord("FUNCTION") Then
                s.Kind = StmtKind.CreateFunc
                s.Toks = t.GetRange(pos, t.Count - pos)
                pos = t.Count
                Return s
            End If
        End If
        If k.IsWord("DECLARE") Then
            s.Kind = StmtKind.[Declare]
            s.Toks = Collect(False, "DECLARE")
            Return s
        End If
        If k.IsWord("SET") Then
            Dim nx = Peek(1)
            s.Kind = If(nx IsNot Nothing AndAlso nx.Kind = TokKind.Var, StmtKind.SetVar, StmtKind.SetOpt)
            s.Toks = Collect(False, "SET")
            Return s
        End If
        If k.IsWord("RETURN") Then
            s.Kind = StmtKind.[Return]
            s.Toks = Collect(False, "RETURN")
            Return s
        End If
        If k.IsWord("COMMIT", "ROLLBACK", "SAVE") Then
            s.Kind = StmtKind.Tran
            s.Toks = Collect(False, "TRAN")
            Return s
        End If
        ' PRINT sends nothing to the client in this stub, unlike SQL Server, which returns the
        ' printed text to the client as an informational message.
        If k.IsWord("PRINT") Then
            s.Kind = StmtKind.Noop
            s.Toks = Collect(False, "PRINT")
            Return s
        End If
        s.Kind = StmtKind.Sql
        s.Toks = Collect(False, k.Up)
        If k.IsWord("SELECT") AndAlso IsSelectAssign(s.Toks) Then s.Kind = StmtKind.SelVar
        Return s
    End Function

    ''' <summary>SELECT [TOP n] @v = ... : the first select-list item assigns a variable.</summary>
    Private Shared Function IsSelectAssign(toks As List(Of Tok)) As Boolean
        Dim i = 1
        If i < toks.Count AndAlso toks(i).IsWord("DISTINCT", "ALL") Then i += 1
        If i < toks.Count AndAlso toks(i).IsWord("TOP") Then
            i += 1
            If i < toks.Count AndAlso toks(i).IsOp("(") Then
                i = MatchParen(toks, i) + 1
            Else
                i += 1
            End If
        End If
        Return i + 1 < toks.Count AndAlso toks(i).Kind = TokKind.Var AndAlso toks(i + 1).IsOp("=") AndAlso Not toks(i).Text.StartsWith("@@")
    End Function

    Public Shared Function MatchParen(toks As List(Of Tok), openAt As Integer) As Integer
        Dim d = 0
        For i = openAt To toks.Count - 1
            If toks(i).IsOp("(") Then d += 1
            If toks(i).IsOp(")") Then
                d -= 1
                If d = 0 Then Return i
            End If
        Next
        Throw New TsqlException("Incorrect syntax: missing ')'.", 102)
    End Function

    ''' <summary>Collects the tokens of one statement (or of an IF condition) up to where the next
    ''' statement starts.</summary>
    Private Function Collect(isCondition As Boolean, kind As String) As List(Of Tok)
        Dim r As New List(Of Tok)
        Dim depth = 0, caseDepth = 0
        Dim seenSource = False, seenSet = False
        Dim first = True
        While pos < t.Count
            Dim k = t(pos)
            If k.IsOp("(") Then depth += 1
            If k.IsOp(")") Then depth -= 1
            If depth = 0 AndAlso Not first Then
                If k.IsOp(";") Then pos += 1 : Exit While
                If k.Kind = TokKind.Word Then
                    If k.IsWord("CASE") Then
                        caseDepth += 1
                    ElseIf k.IsWord("END") AndAlso caseDepth > 0 Then
                        caseDepth -= 1
                    ElseIf caseDepth = 0 AndAlso Starters.Contains(k.Text) AndAlso Not ContinuesStatement(k, r, kind, isCondition, seenSource, seenSet) Then
                        Exit While
                    End If
                End If
            End If
            If depth = 0 AndAlso kind = "INSERT" AndAlso k.IsWord("VALUES") Then seenSource = True
            r.Add(k) : pos += 1
            first = False
        End While
        Return r
    End Function

    Private Shared Function ContinuesStatement(k As Tok, sofar As List(Of Tok), kind As String, isCondition As Boolean,
                                               ByRef seenSource As Boolean, ByRef seenSet As Boolean) As Boolean
        Dim prev = If(sofar.Count > 0, sofar(sofar.Count - 1), Nothing)
        If isCondition Then Return False
        Select Case k.Up
            Case "SELECT"
                If prev IsNot Nothing AndAlso prev.IsWord("UNION", "ALL", "EXCEPT", "INTERSECT") Then Return True
                If kind = "WITH" AndAlso Not seenSource Then seenSource = True : Return True
                If kind = "INSERT" AndAlso Not seenSource Then seenSource = True : Return True
                Return False
            Case "SET"
                If kind = "UPDATE" AndAlso Not seenSet Then seenSet = True : Return True
                If kind = "ALTER" Then Return True
                Return False
            Case "DELETE", "UPDATE", "INSERT"
                If prev IsNot Nothing AndAlso prev.IsWord("ON") Then Return True
                If kind = "WITH" AndAlso Not seenSource Then seenSource = True : Return True
                Return False
            Case "DROP", "ALTER"
                If kind = "ALTER" Then Return True
                Return False
            Case "TRAN", "TRANSACTION"
                Return True
            Case Else
                Return False
        End Select
    End Function

End Class
