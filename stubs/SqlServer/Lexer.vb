' Part of the SQL Server stand-in for the ERP's databases: the T-SQL tokenizer.

Public Enum TokKind
    Word        ' bare identifier or keyword
    QName       ' [bracketed] or "quoted" identifier (Text holds the name without quotes)
    Str         ' 'string' (Text holds the value, quotes undoubled)
    NStr        ' N'string'
    Num
    Bin         ' 0x... literal
    Var         ' @name or @@name
    Op          ' operator or punctuation
End Enum

Public Class Tok
    Public Kind As TokKind
    Public Text As String
    Public Line As Integer

    Public Sub New(k As TokKind, t As String, Optional line As Integer = 0)
        Kind = k : Text = t : Me.Line = line
    End Sub

    Public ReadOnly Property Up As String
        Get
            Return Text.ToUpperInvariant()
        End Get
    End Property

    ''' <summary>True for a bare word equal (case-insensitive) to one of the given words.</summary>
    Public Function IsWord(ParamArray words() As String) As Boolean
        If Kind <> TokKind.Word Then Return False
        For Each w In words
            If String.Equals(Text, w, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Public Function IsOp(s As String) As Boolean
        Return Kind = TokKind.Op AndAlso Text = s
    End Function

    Public ReadOnly Property IsName As Boolean
        Get
            Return Kind = TokKind.Word OrElse Kind = TokKind.QName
        End Get
    End Property

    Public Overrides Function ToString() As String
        Select Case Kind
            Case TokKind.QName : Return "[" & Text.Replace("]", "]]") & "]"
            Case TokKind.Str : Return "'" & Text.Replace("'", "''") & "'"
            Case TokKind.NStr : Return "N'" & Text.Replace("'", "''") & "'"
            Case Else : Return Text
        End Select
    End Function
End Class

Public Module Lexer

    Public Function Tokenize(sql As String) As List(Of Tok)
        Dim r As New List(Of Tok)
        Dim i = 0, n = sql.Length, line = 1
        While i < n
            Dim c = sql(i)
            If c = vbLf Then line += 1 : i += 1 : Continue While
            If Char.IsWhiteSpace(c) Then i += 1 : Continue While
            ' comments
            If c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                While i < n AndAlso sql(i) <> vbLf : i += 1 : End While
                Continue While
            End If
            If c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                Dim depth = 1 : i += 2
                While i < n AndAlso depth > 0
                    If sql(i) = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                        depth += 1 : i += 2
                    ElseIf sql(i) = "*"c AndAlso i + 1 < n AndAlso sql(i + 1) = "/"c Then
                        depth -= 1 : i += 2
                    Else
                        If sql(i) = vbLf Then line += 1
                        i += 1
                    End If
                End While
                Continue While
            End If
            ' N'...' literal
            If (c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c Then
                Dim s = ReadQuoted(sql, i + 1, "'"c, "'"c, line)
                r.Add(New Tok(TokKind.NStr, s.Item1, line)) : i = s.Item2
                Continue While
            End If
            If c = "'"c Then
                Dim s = ReadQuoted(sql, i, "'"c, "'"c, line)
                r.Add(New Tok(TokKind.Str, s.Item1, line)) : i = s.Item2
                Continue While
            End If
            If c = "["c Then
                Dim s = ReadQuoted(sql, i, "["c, "]"c, line)
                r.Add(New Tok(TokKind.QName, s.Item1, line)) : i = s.Item2
                Continue While
            End If
            ' Double-quoted text is always read as an identifier, as SQL Server does with
            ' QUOTED_IDENTIFIER ON. With that setting OFF, SQL Server reads it as a string
            ' literal, which this lexer never does.
            If c = """"c Then
                Dim s = ReadQuoted(sql, i, """"c, """"c, line)
                r.Add(New Tok(TokKind.QName, s.Item1, line)) : i = s.Item2
                Continue While
            End If
            If c = "0"c AndAlso i + 1 < n AndAlso (sql(i + 1) = "x"c OrElse sql(i + 1) = "X"c) Then
                Dim j = i + 2
                While j < n AndAlso Uri.IsHexDigit(sql(j)) : j += 1 : End While
                r.Add(New Tok(TokKind.Bin, sql.Substring(i + 2, j - i - 2), line)) : i = j
                Continue While
            End If
            If Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1))) Then
                Dim j = i
                While j < n AndAlso (Char.IsDigit(sql(j)) OrElse sql(j) = "."c) : j += 1 : End While
                If j < n AndAlso (sql(j) = "e"c OrElse sql(j) = "E"c) AndAlso j + 1 < n AndAlso
                   (Char.IsDigit(sql(j + 1)) OrElse ((sql(j + 1) = "+"c OrElse sql(j + 1) = "-"c) AndAlso j + 2 < n AndAlso Char.IsDigit(sql(j + 2)))) Then
                    j += 2
                    While j < n AndAlso Char.IsDigit(sql(j)) : j += 1 : End While
                End If
                r.Add(New Tok(TokKind.Num, sql.Substring(i, j - i), line)) : i = j
                Continue While
            End If
            If c = "@"c Then
                Dim j = i + 1
                While j < n AndAlso (sql(j) = "@"c OrElse IsIdentChar(sql(j))) : j += 1 : End While
                r.Add(New Tok(TokKind.Var, sql.Substring(i, j - i), line)) : i = j
                Continue While
            End If
            If Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                Dim j = i + 1
                While j < n AndAlso IsIdentChar(sql(j)) : j += 1 : End While
                r.Add(New Tok(TokKind.Word, sql.Substring(i, j - i), line)) : i = j
                Continue While
            End If
            ' operators
            If i + 1 < n Then
                Dim two = sql.Substring(i, 2)
                Select Case two
                    Case "<=", ">=", "<>", "!=", "!<", "!>", "+=", "-=", "*=", "/=", "%=", "&=", "|=", "^="
                        r.Add(New Tok(TokKind.Op, two, line)) : i += 2
                        Continue While
                End Select
            End If
            ' Any other character becomes a one-character operator here. This includes the $ of a
            ' money constant such as $12.50, which SQL Server reads as a single literal.
            r.Add(New Tok(TokKind.Op, c.ToString(), line)) : i += 1
        End While
        Return r
    End Function

    Private Function IsIdentChar(c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "#"c OrElse c = "$"c
    End Function

    ''' <summary>Reads a quoted item starting at the opening char; a doubled closing char is an escape.</summary>
    Private Function ReadQuoted(sql As String, start As Integer, open As Char, close As Char, ByRef line As Integer) As Tuple(Of String, Integer)
        Dim sb As New StringBuilder()
        Dim i = start + 1
        While i < sql.Length
            Dim c = sql(i)
            If c = close Then
                If i + 1 < sql.Length AndAlso sql(i + 1) = close Then
                    sb.Append(close) : i += 2 : Continue While
                End If
                Return Tuple.Create(sb.ToString(), i + 1)
            End If
            If c = vbLf Then line += 1
            sb.Append(c) : i += 1
        End While
        Throw New TsqlException("Unclosed quotation mark after the character string '" & sb.ToString() & "'.", 105)
    End Function

End Module

''' <summary>An error found by the stand-in itself, with the SQL Server error number to report.</summary>
Public Class TsqlException
    Inherits Exception
    Public Number As Integer
    Public Sub New(msg As String, Optional number As Integer = 50000)
        MyBase.New(msg)
        Me.Number = number
    End Sub
End Class
