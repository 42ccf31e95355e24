' Stand-in for the ERP's COM API, namespace CDNHlmn: trade documents (CDN.TraNag), their lines
' (CDN.TraElem) with attributes (CDN.TraElemAtr), and warehouses.
Namespace CDNHlmn

    Public Class DokumentyHaMag
        Implements CDNBase.ICollection
        Private ReadOnly sesja As CDNBase.AdoSession

        Friend Sub New(ByVal sesja As CDNBase.AdoSession)
            Me.sesja = sesja
        End Sub

        Default Public ReadOnly Property Item(ByVal filtr As String) As Object Implements CDNBase.ICollection.Item
            Get
                Dim t = sesja.Wczytaj("SELECT * FROM CDN.TraNag WHERE " & filtr)
                If t.Rows.Count = 0 Then Throw New ArgumentException("Brak dokumentu: " & filtr)
                Return New IDokumentHaMag(sesja, t.Rows(0))
            End Get
        End Property

        Public Function AddNew() As Object Implements CDNBase.ICollection.AddNew
            Return New IDokumentHaMag(sesja, Nothing)
        End Function

        ''' <summary>Deletes the documents that the filter finds, with their lines, at Save.</summary>
        Public Sub Delete(ByVal filtr As String) Implements CDNBase.ICollection.Delete
            For Each r As DataRow In sesja.Wczytaj("SELECT TrN_TrNID FROM CDN.TraNag WHERE " & filtr).Rows
                Dim id As Integer = r("TrN_TrNID")
                sesja.Zmiana(Sub(cmd)
                                 CDNBase.AdoSession.Wykonaj(cmd, "DELETE FROM CDN.TraElemAtr WHERE TrA_TrEId IN (SELECT TrE_TrEID FROM CDN.TraElem WHERE TrE_TrNId = @p0)", id)
                                 CDNBase.AdoSession.Wykonaj(cmd, "DELETE FROM CDN.TraElem WHERE TrE_TrNId = @p0", id)
                                 CDNBase.AdoSession.Wykonaj(cmd, "DELETE FROM CDN.TraNag WHERE TrN_TrNID = @p0", id)
                             End Sub)
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Throw New NotSupportedException()
        End Function
    End Class

    ''' <summary>A document: header, its lines and totals are written together at Save.</summary>
    Public Class IDokumentHaMag
        Private ReadOnly sesja As CDNBase.AdoSession
        Public Property ID As Integer
        Public Property Rodzaj As Integer
        Public Property TypDokumentu As Integer
        ''' <summary>1 in the buffer, 0 approved, -1 cancelled.</summary>
        Public Property Bufor As Integer
        Public Property NumerPelny As String = ""
        Public Property Numerator As New OP_KASBOLib.Numerator
        Public Property MagazynZrodlowy As IMagazyn
        Public Property Podmiot As Object
        Public ReadOnly Property Elementy As CDNBase.ICollection
        Friend ReadOnly Property Linie As Elementy
            Get
                Return Elementy
            End Get
        End Property
        Private ReadOnly dataDok As Date = Date.Today

        Friend Sub New(ByVal sesja As CDNBase.AdoSession, ByVal wiersz As DataRow)
            Me.sesja = sesja
            Elementy = New Elementy(sesja, Me)
            If wiersz IsNot Nothing Then
                ID = wiersz("TrN_TrNID") : Rodzaj = wiersz("TrN_Rodzaj") : TypDokumentu = wiersz("TrN_TypDokumentu")
                Bufor = wiersz("TrN_Bufor") : NumerPelny = wiersz("TrN_NumerPelny") : dataDok = wiersz("TrN_DataDok")
                Dim kontrahenci As New CDNHeal.Kontrahenci(sesja)
                Podmiot = kontrahenci("Knt_KntId = " & CInt(wiersz("TrN_PodID")))
                Linie.Wczytaj()
            End If
            sesja.Zmiana(AddressOf Zapisz)
        End Sub

        ''' <summary>Cancels an approved document.</summary>
        Public Sub AnulujDok(ByVal id As Integer)
            Bufor = -1
        End Sub

        Private Sub Zapisz(ByVal cmd As SqlCommand)
            If ID = 0 Then
                Dim definicja As CDNBase.Definicja = Numerator.DefinicjaDokumentu
                Dim seria As String = If(Numerator.Rejestr, "")
                Dim numer As Integer = CDNBase.AdoSession.Wykonaj(cmd, "SELECT ISNULL(MAX(TrN_NumerNr), 0) + 1 FROM CDN.TraNag WHERE TrN_DDfId = @p0 AND TrN_Seria = @p1 AND YEAR(TrN_DataDok) = @p2", definicja.ID, seria, dataDok.Year)
                NumerPelny = definicja.Kod & "/" & numer & "/" & dataDok.Year & If(seria <> "", "/" & seria, "")
                ID = CDNBase.AdoSession.Wykonaj(cmd, "INSERT INTO CDN.TraNag (TrN_Rodzaj, TrN_TypDokumentu, TrN_Bufor, TrN_DDfId, TrN_Seria, TrN_NumerNr, TrN_NumerPelny, TrN_DataDok, TrN_DataWys, TrN_MagZrdId, TrN_PodmiotTyp, TrN_PodID, TrN_Opis, TrN_RazemNetto, TrN_RazemVAT, TrN_RazemBrutto) " &
                    "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p7, @p8, 1, @p9, '', 0, 0, 0); SELECT @@IDENTITY",
                    Rodzaj, TypDokumentu, Bufor, definicja.ID, seria, numer, NumerPelny, dataDok, MagazynZrodlowy.ID, Podmiot.ID)
            Else
                CDNBase.AdoSession.Wykonaj(cmd, "UPDATE CDN.TraNag SET TrN_Bufor = @p0 WHERE TrN_TrNID = @p1", Bufor, ID)
            End If
            Linie.Zapisz(cmd)
            CDNBase.AdoSession.Wykonaj(cmd, "UPDATE CDN.TraNag SET TrN_RazemNetto = (SELECT ISNULL(SUM(TrE_WartoscNetto), 0) FROM CDN.TraElem WHERE TrE_TrNId = @p0), " &
                "TrN_RazemBrutto = (SELECT ISNULL(SUM(TrE_WartoscBrutto), 0) FROM CDN.TraElem WHERE TrE_TrNId = @p0) WHERE TrN_TrNID = @p0; " &
                "UPDATE CDN.TraNag SET TrN_RazemVAT = TrN_RazemBrutto - TrN_RazemNetto WHERE TrN_TrNID = @p0", ID)
        End Sub
    End Class

    ''' <summary>The lines of one document.</summary>
    Public Class Elementy
        Implements CDNBase.ICollection
        Private ReadOnly sesja As CDNBase.AdoSession
        Private ReadOnly dokument As IDokumentHaMag
        Private ReadOnly lista As New List(Of ElementHaMag)
        Private ReadOnly usuniete As New List(Of Integer)

        Friend Sub New(ByVal sesja As CDNBase.AdoSession, ByVal dokument As IDokumentHaMag)
            Me.sesja = sesja : Me.dokument = dokument
        End Sub

        Friend Sub Wczytaj()
            For Each r As DataRow In sesja.Wczytaj("SELECT * FROM CDN.TraElem WHERE TrE_TrNId = @p0 ORDER BY TrE_Lp", dokument.ID).Rows
                lista.Add(New ElementHaMag(sesja, dokument, r))
            Next
        End Sub

        Default Public ReadOnly Property Item(ByVal filtr As String) As Object Implements CDNBase.ICollection.Item
            Get
                Return lista.First(Function(e) Wybrane(filtr).Contains(e.ID))
            End Get
        End Property

        Public Function AddNew() As Object Implements CDNBase.ICollection.AddNew
            Dim e As New ElementHaMag(sesja, dokument, Nothing)
            lista.Add(e)
            Return e
        End Function

        Public Sub Delete(ByVal filtr As String) Implements CDNBase.ICollection.Delete
            Dim ids = Wybrane(filtr)
            usuniete.AddRange(ids)
            lista.RemoveAll(Function(e) ids.Contains(e.ID))
        End Sub

        Private Function Wybrane(ByVal filtr As String) As List(Of Integer)
            Return sesja.Wczytaj("SELECT TrE_TrEID FROM CDN.TraElem WHERE TrE_TrNId = @p0 AND (" & filtr & ")", dokument.ID).Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToList()
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return lista.GetEnumerator()
        End Function

        Friend Sub Zapisz(ByVal cmd As SqlCommand)
            For Each id As Integer In usuniete
                CDNBase.AdoSession.Wykonaj(cmd, "DELETE FROM CDN.TraElemAtr WHERE TrA_TrEId = @p0; DELETE FROM CDN.TraElem WHERE TrE_TrEID = @p0", id)
            Next
            usuniete.Clear()
            For i As Integer = 0 To lista.Count - 1
                lista(i).Zapisz(cmd, i + 1)
            Next
        End Sub
    End Class

    Public Class IElementHaMag
        Protected ReadOnly sesja As CDNBase.AdoSession
        Protected ReadOnly dokument As IDokumentHaMag
        Protected kod, nazwa, jm, ean As String
        Protected stawka As Decimal, flaga As Integer, typNB As Integer = 1
        Protected cena, rabatProcent, ileSztuk As Decimal
        Protected towar As Integer
        Public ReadOnly Property Atrybuty As New Atrybuty()

        Friend Sub New(ByVal sesja As CDNBase.AdoSession, ByVal dokument As IDokumentHaMag)
            Me.sesja = sesja : Me.dokument = dokument
        End Sub

        ''' <summary>Fills the goods' data and its price: the contractor's price number, else the goods' default one.</summary>
        Public Property TowarID As Integer
            Get
                Return towar
            End Get
            Set(ByVal value As Integer)
                towar = value
                Dim t = sesja.Wczytaj("SELECT Twr_Kod, Twr_Nazwa, Twr_JM, Twr_EAN, Twr_Opis, Twr_Stawka, Twr_Flaga, Twr_TwCNumer FROM CDN.Towary WHERE Twr_TwrId = @p0", value).Rows(0)
                kod = t("Twr_Kod") : nazwa = t("Twr_Nazwa") : jm = t("Twr_JM") : ean = If(IsDBNull(t("Twr_EAN")), "", t("Twr_EAN"))
                opis = If(IsDBNull(t("Twr_Opis")), "", t("Twr_Opis")) : stawka = t("Twr_Stawka") : flaga = t("Twr_Flaga")
                Dim numerCeny As Integer = t("Twr_TwCNumer")
                If dokument.Podmiot IsNot Nothing AndAlso dokument.Podmiot.Ceny <> 0 Then numerCeny = dokument.Podmiot.Ceny
                Dim c = sesja.Wczytaj("SELECT TwC_Wartosc, TwC_Typ FROM CDN.TwrCeny WHERE TwC_TwrID = @p0 AND TwC_TwCNumer = @p1", value, numerCeny)
                If c.Rows.Count > 0 Then cena = c.Rows(0)("TwC_Wartosc") : typNB = c.Rows(0)("TwC_Typ")
                Przelicz()
            End Set
        End Property

        Public Property Ilosc As Decimal
            Get
                Return ileSztuk
            End Get
            Set(ByVal value As Decimal)
                ileSztuk = value : Przelicz()
            End Set
        End Property

        Protected opis As String = ""
        Protected netto, brutto As Decimal

        ''' <summary>The price after the discount.</summary>
        Protected ReadOnly Property CenaT As Decimal
            Get
                Return Math.Round(cena * (100 - rabatProcent) / 100, 2)
            End Get
        End Property

        ''' <summary>Net and gross from quantity, price and discount, for net (1) and gross (2) prices.</summary>
        Protected Sub Przelicz()
            Dim wartosc As Decimal = Math.Round(ileSztuk * CenaT, 2)
            If typNB = 2 Then
                brutto = wartosc : netto = Math.Round(brutto / (1 + stawka / 100), 2)
            Else
                netto = wartosc : brutto = Math.Round(netto * (1 + stawka / 100), 2)
            End If
        End Sub
    End Class

    Public Class ElementHaMag
        Inherits IElementHaMag
        Public Property ID As Integer

        Friend Sub New(ByVal sesja As CDNBase.AdoSession, ByVal dokument As IDokumentHaMag, ByVal wiersz As DataRow)
            MyBase.New(sesja, dokument)
            If wiersz IsNot Nothing Then
                ID = wiersz("TrE_TrEID") : towar = wiersz("TrE_TwrId") : kod = wiersz("TrE_TwrKod") : nazwa = wiersz("TrE_TwrNazwa")
                jm = wiersz("TrE_Jm") : ean = wiersz("TrE_TwrEAN") : opis = wiersz("TrE_TwrOpis") : stawka = wiersz("TrE_Stawka")
                flaga = wiersz("TrE_Flaga") : typNB = wiersz("TrE_TypNB") : cena = wiersz("TrE_Cena0") : rabatProcent = wiersz("TrE_Rabat")
                ileSztuk = wiersz("TrE_IloscJM") : netto = wiersz("TrE_WartoscNetto") : brutto = wiersz("TrE_WartoscBrutto")
                For Each a As DataRow In sesja.Wczytaj("SELECT * FROM CDN.TraElemAtr WHERE TrA_TrEId = @p0", ID).Rows
                    Atrybuty.Lista.Add(New AtrybutHaMag With {.ID = a("TrA_TrAId"), .DeAId = a("TrA_DeAId"), .Kod = a("TrA_Kod"), .Wartosc = a("TrA_Wartosc")})
                Next
            End If
        End Sub

        Public Property Cena0 As Decimal
            Get
                Return cena
            End Get
            Set(ByVal value As Decimal)
                cena = value : Przelicz()
            End Set
        End Property

        Public Property Rabat As Decimal
            Get
                Return rabatProcent
            End Get
            Set(ByVal value As Decimal)
                rabatProcent = value : Przelicz()
            End Set
        End Property

        Public Property TowarOpis As String
            Get
                Return opis
            End Get
            Set(ByVal value As String)
                opis = value
            End Set
        End Property

        ''' <summary>The line's first attribute; a new one when it has none.</summary>
        Public ReadOnly Property AtrybutHaMag1 As AtrybutHaMag
            Get
                If Atrybuty.Lista.Count = 0 Then Atrybuty.AddNew()
                Return Atrybuty.Lista(0)
            End Get
        End Property

        Friend Sub Zapisz(ByVal cmd As SqlCommand, ByVal lp As Integer)
            Dim wartosci() As Object = {dokument.ID, lp, towar, kod, nazwa, jm, ean, opis, stawka, flaga, typNB, cena, rabatProcent, ileSztuk, netto, brutto, CenaT}
            If ID = 0 Then
                ID = CDNBase.AdoSession.Wykonaj(cmd, "INSERT INTO CDN.TraElem (TrE_TrNId, TrE_Lp, TrE_TwrId, TrE_TwrKod, TrE_TwrNazwa, TrE_Jm, TrE_TwrEAN, TrE_TwrOpis, TrE_Stawka, TrE_Flaga, TrE_TypNB, TrE_Cena0, TrE_Rabat, TrE_IloscJM, TrE_WartoscNetto, TrE_WartoscBrutto, TrE_CenaT) " &
                    "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16); SELECT @@IDENTITY", wartosci)
            Else
                CDNBase.AdoSession.Wykonaj(cmd, "UPDATE CDN.TraElem SET TrE_TrNId = @p0, TrE_Lp = @p1, TrE_TwrId = @p2, TrE_TwrKod = @p3, TrE_TwrNazwa = @p4, TrE_Jm = @p5, TrE_TwrEAN = @p6, TrE_TwrOpis = @p7, TrE_Stawka = @p8, TrE_Flaga = @p9, " &
                    "TrE_TypNB = @p10, TrE_Cena0 = @p11, TrE_Rabat = @p12, TrE_IloscJM = @p13, TrE_WartoscNetto = @p14, TrE_WartoscBrutto = @p15, TrE_CenaT = @p16 WHERE TrE_TrEID = @p17", wartosci.Concat({CObj(ID)}).ToArray())
            End If
            For Each a In Atrybuty.Lista
                If a.ID = 0 Then
                    a.ID = CDNBase.AdoSession.Wykonaj(cmd, "INSERT INTO CDN.TraElemAtr (TrA_TrEId, TrA_DeAId, TrA_Kod, TrA_Wartosc) VALUES (@p0, @p1, @p2, @p3); SELECT @@IDENTITY", ID, a.DeAId, a.Kod, a.Wartosc)
                Else
                    CDNBase.AdoSession.Wykonaj(cmd, "UPDATE CDN.TraElemAtr SET TrA_DeAId = @p0, TrA_Kod = @p1, TrA_Wartosc = @p2 WHERE TrA_TrAId = @p3", a.DeAId, a.Kod, a.Wartosc, a.ID)
                End If
            Next
        End Sub
    End Class

    Public Class Atrybuty
        Friend ReadOnly Lista As New List(Of AtrybutHaMag)

        Public Function AddNew() As AtrybutHaMag
            Dim a As New AtrybutHaMag
            Lista.Add(a)
            Return a
        End Function
    End Class

    Public Class AtrybutHaMag
        Friend ID As Integer
        Public Property DeAId As Integer
        Public Property Kod As String = ""
        Public Property Wartosc As String = ""
    End Class

    Public Class Magazyny
        Private ReadOnly sesja As CDNBase.AdoSession

        Friend Sub New(ByVal sesja As CDNBase.AdoSession)
            Me.sesja = sesja
        End Sub

        Default Public ReadOnly Property Item(ByVal filtr As String) As IMagazyn
            Get
                ' Only the warehouse id is read in this stub; the real warehouse object also
                ' exposes the rest of its record.
                Return New IMagazyn With {.ID = sesja.Wczytaj("SELECT Mag_MagId FROM CDN.Magazyny WHERE " & filtr).Rows(0)(0)}
            End Get
        End Property
    End Class

    Public Class IMagazyn
        Public Property ID As Integer
    End Class

End Namespace
