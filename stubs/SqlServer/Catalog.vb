' Part of the SQL Server stand-in for the ERP's databases: the names of a database (schemas,
' tables, views, columns, functions and their result columns), looked up case-insensitively so
' that T-SQL names can be emitted with PostgreSQL's exact spelling.

Imports System.Collections.Concurrent

Public Class RelInfo
    Public Schema As String
    Public Name As String
    Public IsFunc As Boolean
    Public RetSet As Boolean
    Public Cols As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public ArgTypes As New List(Of String)
End Class

Public Class Catalog
    Public ReadOnly Schemas As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly Rels As New Dictionary(Of String, List(Of RelInfo))(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly Funcs As New Dictionary(Of String, List(Of RelInfo))(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly AllCols As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Private Shared ReadOnly Cache As New ConcurrentDictionary(Of String, Catalog)()

    Public Shared Function [Get](db As String, conn As NpgsqlConnection, tx As NpgsqlTransaction) As Catalog
        Dim c As Catalog = Nothing
        If Cache.TryGetValue(db, c) Then Return c
        c = Load(conn, tx)
        Cache(db) = c
        Return c
    End Function

    Public Shared Sub Invalidate(db As String)
        Dim c As Catalog = Nothing
        Cache.TryRemove(db, c)
    End Sub

    Private Shared Function Load(conn As NpgsqlConnection, tx As NpgsqlTransaction) As Catalog
        Dim c As New Catalog()
        Using cmd As New NpgsqlCommand("SELECT nspname FROM pg_namespace WHERE nspname !~ '^pg_' AND nspname <> 'information_schema'", conn, tx)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    c.Schemas(r.GetString(0)) = r.GetString(0)
                End While
            End Using
        End Using
        Dim sql = "SELECT n.nspname, c.relname, a.attname FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace " &
                  "LEFT JOIN pg_attribute a ON a.attrelid = c.oid AND a.attnum > 0 AND NOT a.attisdropped " &
                  "WHERE c.relkind IN ('r','v','m','f','p') AND n.nspname !~ '^pg_' AND n.nspname <> 'information_schema' " &
                  "ORDER BY c.oid, a.attnum"
        Using cmd As New NpgsqlCommand(sql, conn, tx)
            Using r = cmd.ExecuteReader()
                Dim cur As RelInfo = Nothing
                While r.Read()
                    Dim s = r.GetString(0), n = r.GetString(1)
                    If cur Is Nothing OrElse cur.Schema <> s OrElse cur.Name <> n Then
                        cur = New RelInfo With {.Schema = s, .Name = n}
                        AddTo(c.Rels, n, cur)
                    End If
                    If Not r.IsDBNull(2) Then
                        Dim col = r.GetString(2)
                        If Not cur.Cols.ContainsKey(col) Then cur.Cols(col) = col
                        If Not c.AllCols.ContainsKey(col) Then c.AllCols(col) = col
                    End If
                End While
            End Using
        End Using
        sql = "SELECT n.nspname, p.proname, p.proretset, " &
              "ARRAY(SELECT format_type(t, NULL) FROM unnest(p.proargtypes::oid[]) WITH ORDINALITY u(t, o) ORDER BY o), " &
              "CASE WHEN p.proargmodes IS NULL THEN ARRAY(SELECT a.attname::text FROM pg_type ty JOIN pg_attribute a ON a.attrelid = ty.typrelid " &
              "  AND a.attnum > 0 AND NOT a.attisdropped WHERE ty.oid = p.prorettype ORDER BY a.attnum) " &
              "ELSE ARRAY(SELECT nm FROM unnest(p.proargnames, p.proargmodes::text[]) u(nm, md) WHERE md IN ('o','t','b')) END " &
              "FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace " &
              "WHERE n.nspname !~ '^pg_' AND n.nspname NOT IN ('information_schema', 'public', 'sys')"
        Using cmd As New NpgsqlCommand(sql, conn, tx)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    Dim f As New RelInfo With {.Schema = r.GetString(0), .Name = r.GetString(1), .IsFunc = True, .RetSet = r.GetBoolean(2)}
                    f.ArgTypes.AddRange(CType(r.GetValue(3), String()))
                    For Each col As String In CType(r.GetValue(4), String())
                        If col Is Nothing Then Continue For
                        If Not f.Cols.ContainsKey(col) Then f.Cols(col) = col
                        If Not c.AllCols.ContainsKey(col) Then c.AllCols(col) = col
                    Next
                    AddTo(c.Funcs, f.Name, f)
                End While
            End Using
        End Using
        Return c
    End Function

    Private Shared Sub AddTo(d As Dictionary(Of String, List(Of RelInfo)), key As String, r As RelInfo)
        Dim l As List(Of RelInfo) = Nothing
        If Not d.TryGetValue(key, l) Then
            l = New List(Of RelInfo)
            d(key) = l
        End If
        l.Add(r)
    End Sub

    ''' <summary>A table or view; without a schema the search path dbo, public is tried first.</summary>
    Public Function FindRel(schema As String, name As String) As RelInfo
        Return Pick(Rels, schema, name)
    End Function

    ''' <summary>A function; with nargs >= 0 an overload taking that many arguments is preferred.</summary>
    Public Function FindFunc(schema As String, name As String, Optional nargs As Integer = -1) As RelInfo
        Dim f = Pick(Funcs, schema, name)
        If f Is Nothing OrElse nargs < 0 OrElse f.ArgTypes.Count = nargs Then Return f
        Dim better = Funcs(name).FirstOrDefault(Function(x) x.Schema = f.Schema AndAlso x.ArgTypes.Count = nargs)
        Return If(better, f)
    End Function

    Private Shared Function Pick(d As Dictionary(Of String, List(Of RelInfo)), schema As String, name As String) As RelInfo
        Dim l As List(Of RelInfo) = Nothing
        If Not d.TryGetValue(name, l) Then Return Nothing
        If schema IsNot Nothing Then
            Dim exact = l.FirstOrDefault(Function(x) x.Schema = schema AndAlso x.Name = name)
            If exact IsNot Nothing Then Return exact
            Return l.FirstOrDefault(Function(x) String.Equals(x.Schema, schema, StringComparison.OrdinalIgnoreCase))
        End If
        For Each s In {"dbo", "public"}
            Dim x = l.FirstOrDefault(Function(y) y.Schema = s)
            If x IsNot Nothing Then Return x
        Next
        ' With no schema given, and neither dbo nor public holding the name, the first object of
        ' that name in any schema is returned. SQL Server resolves an unqualified name only
        ' through the caller's default schema and dbo, and otherwise reports an invalid object
        ' name.
        Return l(0)
    End Function
End Class
