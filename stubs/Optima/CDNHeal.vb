' Stand-in for the ERP's COM API, namespace CDNHeal: contractors (CDN.Kontrahenci).
Namespace CDNHeal

    Public Class Kontrahenci
        Implements CDNBase.ICollection
        Private ReadOnly sesja As CDNBase.AdoSession

        Friend Sub New(ByVal sesja As CDNBase.AdoSession)
            Me.sesja = sesja
        End Sub

        Default Public ReadOnly Property Item(ByVal filtr As String) As Object Implements CDNBase.ICollection.Item
            Get
                ' Only the id, code, first name line and price number are read here, and every
                ' other field of the returned Kontrahent keeps its empty default, unlike the real
                ' object, which carries the whole record.
                Dim t = sesja.Wczytaj("SELECT Knt_KntId, Knt_Kod, Knt_Nazwa1, Knt_Ceny FROM CDN.Kontrahenci WHERE " & filtr)
                If t.Rows.Count = 0 Then Throw New ArgumentException("Brak kontrahenta: " & filtr)
                Dim r = t.Rows(0)
                Return New Kontrahent With {.ID = r("Knt_KntId"), .Akronim = r("Knt_Kod"), .Nazwa1 = r("Knt_Nazwa1"), .Ceny = r("Knt_Ceny")}
            End Get
        End Property

        ''' <summary>A new contractor, written to CDN.Kontrahenci at Save.</summary>
        Public Function AddNew() As Object Implements CDNBase.ICollection.AddNew
            Dim k As New Kontrahent
            sesja.Zmiana(Sub(cmd) k.ID = CDNBase.AdoSession.Wykonaj(cmd,
                "INSERT INTO CDN.Kontrahenci (Knt_Kod, Knt_Nazwa1, Knt_Nazwa2, Knt_Nazwa3, Knt_NipE, Knt_Miasto, Knt_KodPocztowy, Knt_Ulica, Knt_NrDomu, Knt_NrLokalu, " &
                "Knt_Telefon1, Knt_Email, Knt_Opis, Knt_OpiekunTyp, Knt_OpiekunId, Knt_Ceny) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, 0); SELECT @@IDENTITY",
                k.Akronim, k.Nazwa1, k.Nazwa2, k.Nazwa3, k.NipE, k.Adres.Miasto, k.Adres.KodPocztowyZKreska, k.Adres.Ulica, k.Adres.NrDomu, k.Adres.NrLokalu,
                k.Telefon, k.Email, k.Opis, k.OpiekunTyp, k.OpiekunID))
            Return k
        End Function

        Public Sub Delete(ByVal filtr As String) Implements CDNBase.ICollection.Delete
            Throw New NotSupportedException()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Throw New NotSupportedException()
        End Function
    End Class

    Public Class IKontrahent
        Public Property ID As Integer
        Public Property Akronim As String = ""
        Public Property Nazwa1 As String = ""
        ''' <summary>The contractor's own price number, 0 for none.</summary>
        Public Property Ceny As Integer
    End Class

    Public Class Kontrahent
        Inherits IKontrahent
        Public Property Nazwa2 As String = ""
        Public Property Nazwa3 As String = ""
        Public Property NipE As String = ""
        Public Property Adres As New Adres
        Public Property Telefon As String = ""
        Public Property Email As String = ""
        Public Property Opis As String = ""
        Public Property OpiekunTyp As Integer
        Public Property OpiekunID As Integer
    End Class

    Public Class Adres
        Public Property Miasto As String = ""
        Public Property KodPocztowyZKreska As String = ""
        Public Property Ulica As String = ""
        Public Property NrDomu As String = ""
        Public Property NrLokalu As String = ""
    End Class

End Namespace
