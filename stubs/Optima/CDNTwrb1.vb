' Stand-in for the ERP's COM API, namespace CDNTwrb1: goods (CDN.Towary) and their prices (CDN.TwrCeny).
Namespace CDNTwrb1

    Public Class Towary
        Private ReadOnly sesja As CDNBase.AdoSession

        Friend Sub New(ByVal sesja As CDNBase.AdoSession)
            Me.sesja = sesja
        End Sub

        ''' <summary>New goods with one price per price definition, written at Save.</summary>
        Public Function AddNew() As Towar
            Dim t As New Towar
            For Each r As DataRow In sesja.Wczytaj("SELECT DfC_Lp, DfC_Nieaktywna, DfC_Typ FROM CDN.DefCeny ORDER BY DfC_Lp").Rows
                t.Ceny.Add(New ICena With {.Numer = r("DfC_Lp"), .Nieaktywna = If(IsDBNull(r("DfC_Nieaktywna")), 0, CInt(r("DfC_Nieaktywna"))), .Typ = r("DfC_Typ")})
            Next
            sesja.Zmiana(Sub(cmd) t.Zapisz(cmd))
            Return t
        End Function
    End Class

    Public Class Towar
        Public Property Kod As String = ""
        Public Property Nazwa As String = ""
        Public Property JM As String = ""
        Public Property Stawka As Decimal
        Public Property Flaga As Integer
        Public Property StawkaZak As Decimal
        Public Property FlagaZak As Integer
        Public Property Opis As String = ""
        Public ReadOnly Property Ceny As New List(Of ICena)

        Friend Sub Zapisz(ByVal cmd As SqlCommand)
            Dim id As Integer = CDNBase.AdoSession.Wykonaj(cmd, "INSERT INTO CDN.Towary (Twr_Kod, Twr_Nazwa, Twr_JM, Twr_Stawka, Twr_Flaga, Twr_StawkaZak, Twr_FlagaZak, Twr_Opis, Twr_NieAktywny) " &
                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, 0); SELECT @@IDENTITY", Kod, Nazwa, JM, Stawka, Flaga, StawkaZak, FlagaZak, Opis)
            ' Every goods item belongs to a group: new ones to the root of the group tree.
            CDNBase.AdoSession.Wykonaj(cmd, "INSERT INTO CDN.TwrGrupy (TwG_GIDTyp, TwG_GIDNumer, TwG_GrOTyp, TwG_GrONumer, TwG_Kod, TwG_Nazwa) " &
                "SELECT 16, @p0, -16, TwG_GIDNumer, @p1, '' FROM CDN.TwrGrupy WHERE TwG_GIDTyp = -16 AND TwG_GrONumer = -1; " &
                "UPDATE CDN.Towary SET Twr_TwGGIDNumer = (SELECT TwG_GrONumer FROM CDN.TwrGrupy WHERE TwG_GIDTyp = 16 AND TwG_GIDNumer = @p0) WHERE Twr_TwrId = @p0", id, Kod)
            For Each c In Ceny
                CDNBase.AdoSession.Wykonaj(cmd, "INSERT INTO CDN.TwrCeny (TwC_TwrID, TwC_TwCNumer, TwC_Wartosc, TwC_Typ) VALUES (@p0, @p1, @p2, @p3)", id, c.Numer, c.Wartosc, c.Typ)
            Next
        End Sub
    End Class

    Public Class ICena
        Public Property Numer As Integer
        Public Property Nieaktywna As Integer
        Public Property Wartosc As Decimal
        Friend Typ As Integer
    End Class

End Namespace
