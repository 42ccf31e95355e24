' Stand-in for the ERP's COM API, namespace CDNBase: the application, its login and session, and the
' collections the other namespaces build on. It works on the company database through SqlClient.
Namespace CDNBase

    Public Class Application
        Private ReadOnly serwer As String

        ''' <summary>The API keeps its SQL server in its own settings: Optima.ini in the working folder.</summary>
        Public Sub New()
            serwer = "127.0.0.1"
            Dim plik As String = IO.Path.Combine(Environment.CurrentDirectory, "Optima.ini")
            If IO.File.Exists(plik) Then
                For Each linia As String In IO.File.ReadAllLines(plik)
                    If linia.StartsWith("Serwer=") Then serwer = linia.Substring(7).Trim()
                Next
            End If
        End Sub

        Public Property HASPServerCommandLine As String = ""

        ''' <summary>The HASP licence server cannot be reached here: it always refuses.</summary>
        Public ReadOnly Property HASPConnection As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property HASPErrorDesc As String
            Get
                Return "Brak połączenia z serwerem licencji HASP (" & HASPServerCommandLine & ")"
            End Get
        End Property

        ''' <summary>
        ''' In this stub the moduly flags are ignored, and the operator name and password become the
        ''' SQL login on catalogue CDN_ plus firma. The real Login signs in an ERP operator and
        ''' takes the modules that the flags ask for.
        ''' </summary>
        Public Function Login(ByVal operatorOptimy As String, ByVal haslo As String, ByVal firma As String, ByVal ParamArray moduly() As Boolean) As ILogin
            Return New ILogin("Data Source=" & serwer & ";Initial Catalog=CDN_" & firma & ";user id=" & operatorOptimy & ";password=" & haslo)
        End Function

        Public Sub UnlockApp()
        End Sub
    End Class

    Public Class ILogin
        Private ReadOnly polaczenie As String

        Friend Sub New(ByVal polaczenie As String)
            Me.polaczenie = polaczenie
        End Sub

        Public Function CreateSession() As AdoSession
            Return New AdoSession(polaczenie)
        End Function
    End Class

    ''' <summary>Loads objects at once; writes what was changed only on Save, in one transaction.</summary>
    Public Class AdoSession
        Friend ReadOnly Polaczenie As String
        Private ReadOnly zmiany As New List(Of Action(Of SqlCommand))

        Friend Sub New(ByVal polaczenie As String)
            Me.Polaczenie = polaczenie
        End Sub

        ''' <summary>
        ''' Only these seven names are known in this stub, and any other name throws
        ''' ArgumentException; the real session creates many more kinds of object.
        ''' </summary>
        Public Function CreateObject(ByVal nazwa As String, Optional ByVal parametr As Object = Nothing) As Object
            Select Case nazwa.ToUpper()
                Case "CDN.DOKUMENTYHAMAG" : Return New CDNHlmn.DokumentyHaMag(Me)
                Case "CDN.KONTRAHENCI" : Return New CDNHeal.Kontrahenci(Me)
                Case "CDN.MAGAZYNY" : Return New CDNHlmn.Magazyny(Me)
                Case "CDN.TOWARY" : Return New CDNTwrb1.Towary(Me)
                Case "CDN.DEFATRYBUTY" : Return New Slownik(Me, "CDN.DefAtrybuty", "DeA_DeAId", "DeA_Kod")
                Case "CDN.DEFINICJEDOKUMENTOW" : Return New Slownik(Me, "CDN.DokDefinicje", "DDf_DDfID", "DDf_Symbol")
                Case "CDN.FORMYPLATNOSCI" : Return New Slownik(Me, "CDN.FormyPlatnosci", "FPl_FPlId", "FPl_Nazwa")
            End Select
            Throw New ArgumentException("Nieznany obiekt: " & nazwa)
        End Function

        ''' <summary>Registers a write to run at Save.</summary>
        Friend Sub Zmiana(ByVal zapis As Action(Of SqlCommand))
            zmiany.Add(zapis)
        End Sub

        Public Sub Save()
            Using cn As New SqlConnection(Polaczenie)
                cn.Open()
                Using tx = cn.BeginTransaction()
                    For Each zapis In zmiany
                        Using cmd As New SqlCommand("", cn, tx)
                            zapis(cmd)
                        End Using
                    Next
                    tx.Commit()
                End Using
            End Using
            zmiany.Clear()
        End Sub

        ''' <summary>Reads rows; the filter is the caller's SQL condition, values go as @p0, @p1, ...</summary>
        Friend Function Wczytaj(ByVal sql As String, ByVal ParamArray wartosci() As Object) As DataTable
            Using cn As New SqlConnection(Polaczenie)
                cn.Open()
                Using cmd As New SqlCommand(sql, cn)
                    Parametry(cmd, wartosci)
                    Dim t As New DataTable
                    t.Load(cmd.ExecuteReader())
                    Return t
                End Using
            End Using
        End Function

        Friend Shared Sub Parametry(ByVal cmd As SqlCommand, ByVal wartosci() As Object)
            cmd.Parameters.Clear()
            For i As Integer = 0 To wartosci.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(wartosci(i), DBNull.Value))
            Next
        End Sub

        ''' <summary>Runs one command of a Save; returns its first value (e.g. a new id).</summary>
        Friend Shared Function Wykonaj(ByVal cmd As SqlCommand, ByVal sql As String, ByVal ParamArray wartosci() As Object) As Object
            cmd.CommandText = sql
            Parametry(cmd, wartosci)
            Return cmd.ExecuteScalar()
        End Function
    End Class

    Public Interface ICollection
        Inherits IEnumerable
        Default ReadOnly Property Item(ByVal filtr As String) As Object
        Function AddNew() As Object
        Sub Delete(ByVal filtr As String)
    End Interface

    ''' <summary>A read-only list of definitions (attributes, document definitions): ID and Kod of a row.</summary>
    Public Class Slownik
        Implements ICollection
        Private ReadOnly sesja As AdoSession
        Private ReadOnly tabela, klucz, kod As String

        Friend Sub New(ByVal sesja As AdoSession, ByVal tabela As String, ByVal klucz As String, ByVal kod As String)
            Me.sesja = sesja : Me.tabela = tabela : Me.klucz = klucz : Me.kod = kod
        End Sub

        Default Public ReadOnly Property Item(ByVal filtr As String) As Object Implements ICollection.Item
            Get
                Dim t = sesja.Wczytaj("SELECT " & klucz & " AS ID, " & kod & " AS Kod FROM " & tabela & " WHERE " & filtr)
                If t.Rows.Count = 0 Then Throw New ArgumentException("Brak obiektu: " & filtr)
                Return New Definicja With {.ID = t.Rows(0)("ID"), .Kod = t.Rows(0)("Kod")}
            End Get
        End Property

        Public Function AddNew() As Object Implements ICollection.AddNew
            Throw New NotSupportedException()
        End Function

        Public Sub Delete(ByVal filtr As String) Implements ICollection.Delete
            Throw New NotSupportedException()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Throw New NotSupportedException()
        End Function
    End Class

    Public Class Definicja
        Public Property ID As Integer
        Public Property Kod As String
    End Class

End Namespace
