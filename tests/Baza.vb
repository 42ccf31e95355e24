''' <summary>
''' The tests' own look at the databases, through the SQL Server stand-in, with parameters.
''' </summary>
Public Module Baza
    Public Const Firma As String = "CDN_WSDL"
    Public Const WWW As String = "JK_WWW_Rezerwacje"

    Private Function Polecenie(ByVal baza As String, ByVal sql As String, ByVal parametry() As Object) As SqlCommand
        Dim polaczenie As New SqlConnection("Data Source=127.0.0.1,14330;Initial Catalog=" & baza & ";user id=sa;password=sa")
        polaczenie.Open()
        Dim cmd As New SqlCommand(sql, polaczenie)
        For i As Integer = 0 To parametry.Length - 1
            ' A Nothing argument is sent as DBNull.Value, so it reaches the database as SQL NULL.
            cmd.Parameters.AddWithValue("@p" & i, If(parametry(i), DBNull.Value))
        Next
        Return cmd
    End Function

    Public Function Tabela(ByVal baza As String, ByVal sql As String, ByVal ParamArray parametry() As Object) As DataTable
        Using cmd = Polecenie(baza, sql, parametry)
            Dim t As New DataTable
            t.Load(cmd.ExecuteReader())
            ' Disposing the command does not close its connection, so it is closed here. Load has
            ' already read every row, so closing is safe at this point.
            cmd.Connection.Close()
            Return t
        End Using
    End Function

    Public Function Wartosc(ByVal baza As String, ByVal sql As String, ByVal ParamArray parametry() As Object) As Object
        Using cmd = Polecenie(baza, sql, parametry)
            ' Gives the first column of the first row. It is Nothing when there are no rows and
            ' DBNull for a NULL value.
            Dim w = cmd.ExecuteScalar()
            cmd.Connection.Close()
            Return w
        End Using
    End Function

    Public Function Wykonaj(ByVal baza As String, ByVal sql As String, ByVal ParamArray parametry() As Object) As Integer
        Using cmd = Polecenie(baza, sql, parametry)
            ' The count of affected rows is what the helpers' callers get back.
            Dim n = cmd.ExecuteNonQuery()
            cmd.Connection.Close()
            Return n
        End Using
    End Function
End Module
