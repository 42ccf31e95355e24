' Drives the Optima ERP through its COM objects to create, extend, approve and cancel trade
' documents, and creates the SQL tables and functions the application relies on. Each public
' document operation follows one order: JK_CDN_LogowanieAutomatyczne builds the application object
' and logs in, Login.CreateSession opens a session, objects are fetched or created in that
' session, Zapis_Sesji saves, and Wylogowanie unlocks and releases the application. The ERP
' objects live in ThreadStatic fields, so concurrent requests each work on their own, while the
' log file is shared and written under a lock. Failures are logged through _writeFileLOG and
' mostly returned as message strings or swallowed, not thrown to the caller. Tabele_SQL and
' Funkcje_SQL create each database object only when it does not exist yet.
Imports JK_WWW_Rezerwacje.Module1

Module GenerujDokumenty


    ' The ERP objects, and the page that logs, are kept per thread: each request has its own.
    <ThreadStatic> Public OPTApplication As CDNBase.Application
    <ThreadStatic> Public Login As CDNBase.ILogin
    <ThreadStatic> Public Sesja As CDNBase.AdoSession

    ''' <summary>
    ''' Not ThreadStatic, so every thread shares this value; it starts at 1 and Dodaj_Dokument
    ''' overwrites it with the ID of the source warehouse each time it creates a new document.
    ''' </summary>
    Dim _Magazyn_ID As Integer = 1

    ''' <summary>
    ''' Reassigned by each operation after its session is created; a value from an earlier call on
    ''' the same thread stays here until the next assignment.
    ''' </summary>
    <ThreadStatic> Dim Faktury As CDNHlmn.DokumentyHaMag
    <ThreadStatic> Dim Faktura As CDNHlmn.IDokumentHaMag
    <ThreadStatic> Dim Kontrahenci As CDNBase.ICollection
    <ThreadStatic> Dim Kontrahent As CDNHeal.IKontrahent
    <ThreadStatic> Dim FormyPlatnosci As CDNBase.ICollection

    <ThreadStatic> Dim Magazyny As CDNHlmn.Magazyny
    <ThreadStatic> Dim Magazyn_Zrodlowy As CDNHlmn.IMagazyn
    <ThreadStatic> Dim Magazyn_Docelowy As CDNHlmn.IMagazyn

    ''' <summary>
    ''' Shared by all threads; _writeFileLOG replaces it with a new writer inside the lock and
    ''' closes it before leaving, so outside the lock it refers to a closed writer.
    ''' </summary>
    Public writeFileLOG As System.IO.TextWriter
    Private ReadOnly writeFileLOG_Blokada As New Object
    ''' <summary>
    ''' Untyped and passed as the form argument of every log call; _writeFileLOG reaches
    ''' form.context.Request through late binding, so any object with that shape works here.
    ''' </summary>
    <ThreadStatic> Public _GarlaTo_WS_Optima
    ''' <summary>
    ''' Opens, appends to and closes the log file on every call, one call at a time. The address is
    ''' the X-Forwarded-For list with each entry followed by " # " ("a, b" gives "a #  b # "),
    ''' otherwise REMOTE_ADDR. If the request cannot be read, the address stays empty and the line is
    ''' still written.
    ''' </summary>
    Public Sub _writeFileLOG(ByVal _par As String, ByVal form As Object)
        Dim ip As String = ""
        Try
            ' Late-bound access: a form of the wrong shape, or Nothing, throws here and the empty
            ' Catch below keeps the address empty.
            Dim forwardedAddresses As String = form.context.Request.ServerVariables("HTTP_X_FORWARDED_FOR")
            If String.IsNullOrEmpty(forwardedAddresses) Then
                ip = form.context.Request.ServerVariables("REMOTE_ADDR")
            Else
                Dim result() = forwardedAddresses.Split(",")
                For Each address In result
                    ip += address & " # "
                Next
            End If
        Catch ex As Exception
        End Try
        ' Only one thread at a time opens the file; two StreamWriters opening the same file for
        ' writing would fail with a sharing error.
        SyncLock writeFileLOG_Blokada
            ' The path prefix is joined directly to the date, so LOG_Path must end with a
            ' separator for the file to land inside that folder; appending gives one file per day.
            writeFileLOG = New System.IO.StreamWriter(My.Settings.LOG_Path & Format(Now(), "yyyy_MM_dd") & ".log", True)
            Try
                writeFileLOG.WriteLine("")
                ' Each entry is a blank line followed by "address ; time with milliseconds ;
                ' message".
                writeFileLOG.WriteLine(ip & " ; " & Format(Now(), "yyyy-MM-dd HH:mm:ss:fff") & " ; " & _par)
                writeFileLOG.Flush()
            Finally
                writeFileLOG.Close()
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns an empty string on success, otherwise a message. On success Login is set and the
    ''' process working directory points at the Optima folder.
    ''' </summary>
    Public Function JK_CDN_LogowanieAutomatyczne() As String

        Dim Optima_User, Optima_Haslo, Optima_Firma As String

        Optima_User = My.Settings.Optima_User
        Optima_Haslo = My.Settings.Optima_Haslo
        ' Appending "" turns a missing setting into an empty string; inside the Try this value is
        ' replaced by the one read from the registry.
        Optima_Firma = My.Settings.Optima_Firma & ""

        OPTApplication = New CDNBase.Application

        Dim Komunikat_blad As String = ""

        _writeFileLOG("Rozpoczynam logowanie do Optimy...", _GarlaTo_WS_Optima)

        Try
            ' Replace removes every "CDN_" in the registry value, not only a leading one; for
            ' example "CDN_ABC" gives "ABC". A failed registry read reaches the outer Catch and
            ' returns an error message.
            Optima_Firma = Replace(Rejestr_Odczytaj("Serwer_Baza_Akronim"), "CDN_", "")


            ' The current directory is set for the whole process, not just this thread, so
            ' concurrent requests all see the same folder.
            System.Environment.CurrentDirectory = My.Settings.Sciezka_Optima

            My.Computer.FileSystem.CurrentDirectory = My.Settings.Sciezka_Optima

            ' A second application object is created once the directory points at the Optima
            ' folder; the one created above is replaced.
            OPTApplication = New CDNBase.Application
            OPTApplication.HASPServerCommandLine = My.Settings._Serwer_HASP

            Dim pom0 = OPTApplication.HASPConnection


            Try
                ' A blank module setting falls to the plain login in the Else branch. The list is
                ' upper-cased and split on ";", but its entries are not trimmed one by one:
                ' "kp;ha;crm+" sets KP, HA_MAG and CRM_P, while "KP; KH" also sets KP but not KH,
                ' because " KH" matches no case. Unknown codes are ignored.
                If Not My.Settings._Serwer_Licencje.Trim = "" Then
                    Dim _Lista_modulow() As String = My.Settings._Serwer_Licencje.Trim.ToUpper.Split(";")
                    Dim ANL, CRM, CRM_P, KB1, KB_P, KP, KH, KH_P, ST, FA, HA_MAG, SRW, OBR, HA_P, CDN_DET, CDN_BIU, CDN_SRW, CDN_OBD As Boolean
                    'KP;KH;ANL;HA;CRM;DET;BIU;SR
                    KP = False : KH = False : ST = False : FA = False : HA_MAG = False
                    SRW = False : OBR = False : ANL = False : CRM = False : CRM_P = False : KH_P = False
                    CDN_DET = False : CDN_BIU = False : CDN_SRW = False : CDN_OBD = False : KB1 = False
                    KB_P = False : HA_P = False
                    For Each _Modul As String In _Lista_modulow
                        Select Case _Modul
                            Case "KP" : KP = True
                            Case "KH" : KH = True
                            Case "ST" : ST = True
                            Case "FA" : FA = True
                            ' Both "MAG" and "HA" set the same flag. Note the non-obvious pairs
                            ' below: "PK" sets SRW, "PK+" sets OBR, and "SRW" sets CDN_SRW.
                            Case "MAG", "HA" : HA_MAG = True
                            Case "PK" : SRW = True
                            Case "PK+" : OBR = True
                            Case "ANL" : ANL = True
                            Case "CRM" : CRM = True
                            Case "CRM+" : CRM_P = True
                            Case "KH+" : KH_P = True
                            Case "DET" : CDN_DET = True
                            Case "BIU" : CDN_BIU = True
                            Case "SRW" : CDN_SRW = True
                            Case "OBD" : CDN_OBD = True
                            Case "KB" : KB1 = True
                            Case "KB+" : KB_P = True
                            Case "HA+" : HA_P = True
                        End Select
                    Next

                    ' The flags are passed by position in an order that differs from their
                    ' declaration order, so any new module must be put at the position Login
                    ' expects.
                    Login = OPTApplication.Login(Optima_User, Optima_Haslo, Optima_Firma, KP, KH, KH_P, ST, FA, HA_MAG, SRW, OBR, CRM, ANL, CDN_DET, CDN_BIU, CDN_SRW, CDN_OBD, KB1, KB_P, HA_P, CRM_P)
                    Komunikat_blad = ""
                Else
                    Login = OPTApplication.Login(Optima_User, Optima_Haslo, Optima_Firma)
                    Komunikat_blad = ""
                End If
            Catch ex As Exception
                ' If the login with modules throws, the error is logged (with the inner message
                ' when there is one) and the plain login is tried; if that also throws, the outer
                ' Catch returns its message.
                If Not IsNothing(ex.InnerException) Then

                    _writeFileLOG("Błąd logowania do Optimy - problem z modułami - logowanie wg ustawień operatora! " & vbNewLine & ex.Message & vbNewLine & ex.InnerException.Message, _GarlaTo_WS_Optima)

                Else
                    _writeFileLOG("Błąd logowania do Optimy - problem z modułami - logowanie wg ustawień operatora! " & vbNewLine & ex.Message, _GarlaTo_WS_Optima)

                End If
                Login = OPTApplication.Login(Optima_User, Optima_Haslo, Optima_Firma)
                Komunikat_blad = ""
            End Try

            ' A login that raised no exception can still report a HASP error; the function then
            ' returns the message while Login stays set.
            If OPTApplication.HASPErrorDesc.Trim <> "" Then
                _writeFileLOG("HASPError (sprawdź w konfiguracji aplikacji ustawienia wymaganych modułów): " & OPTApplication.HASPErrorDesc.Trim, _GarlaTo_WS_Optima)
                Return "HASPError (sprawdź w konfiguracji aplikacji ustawienia wymaganych modułów): " & OPTApplication.HASPErrorDesc.Trim
            Else
                Komunikat_blad = ""
            End If
            _writeFileLOG("Logowanie do Optimy poprawne.", _GarlaTo_WS_Optima)
        Catch ex As Exception
            _writeFileLOG("Błąd logowania do Optimy! " & vbNewLine & ex.Message, _GarlaTo_WS_Optima)
            Return "Błąd logowania do Optimy! " & vbNewLine & ex.Message
        End Try

        Return Komunikat_blad
    End Function


    ''' <summary>
    ''' Returns an empty string when the save succeeds, otherwise a message that has already been
    ''' logged, so callers only test the result for blank.
    ''' </summary>
    Public Function Zapis_Sesji() As String
        Zapis_Sesji = ""
        Try
            Sesja.Save()
        Catch ex As Exception
            _writeFileLOG("BŁĄD => Zapis_Sesji (" & ex.Message & ")", _GarlaTo_WS_Optima)
            Return "BŁĄD => Zapis_Sesji (" & ex.Message & ")"
        End Try


    End Function

    ''' <summary>
    ''' Login is cleared before UnlockApp; if OPTApplication is Nothing the call throws and the
    ''' error is only logged. Sesja keeps its reference until the next CreateSession assigns it.
    ''' </summary>
    Sub Wylogowanie()
        Try
            Login = Nothing
            OPTApplication.UnlockApp()
            OPTApplication = Nothing
        Catch ex As Exception
            _writeFileLOG("BŁĄD => Wylogowanie (" & ex.Message & ")", _GarlaTo_WS_Optima)
        End Try

    End Sub

    ''' <summary>
    ''' Kept per thread and overwritten on every call.
    ''' </summary>
    <ThreadStatic> Public Atrybut_Zamiennik
    ''' <summary>
    ''' Each item must be indexable: (0) quantity, (1) item ID, (2) flag, where only 1 adds the
    ''' substitute attribute with value TAK. An exception stops the loop, is logged and thrown on,
    ''' so the caller saves nothing.
    ''' </summary>
    Sub Dodaj_Pozycje_Faktury(ByVal Faktura As CDNHlmn.IDokumentHaMag, ByVal Pozycje_Dokumentu As ArrayList)
        'Towar(0) <-- ilość towaru
        'Towar(1) <-- ID towaru
        'Towar(2) <-- oznaczenie, czy ND czy nie

        Dim Elementy As CDNBase.ICollection
        Dim Pozycje_Faktury As CDNHlmn.IElementHaMag
        Dim pom_obj

        '**************************
        If _Licencja_Text_local = "Licencja wygasła!" Then Exit Sub
        '**************************

        Try
            ' When the licence text matches, the sub returns before this point, so nothing is
            ' added. The substitute attribute definition is looked up by the code from Oddaj_KNF,
            ' then by the code in My.Settings; if both fail it is Nothing and items get no
            ' attribute.
            Elementy = Faktura.Elementy
            Try
                Atrybut_Zamiennik = Sesja.CreateObject("CDN.DefAtrybuty").item("DeA_Kod = '" & _
                                                            Oddaj_KNF("Atrybut_Zamiennika").Trim & "'")

            Catch ex As Exception
                Try
                    Atrybut_Zamiennik = Sesja.CreateObject("CDN.DefAtrybuty").item("DeA_Kod = '" & _
                                                            My.Settings.Atrybut_Zamiennika & "'")

                Catch ex2 As Exception
                    Atrybut_Zamiennik = Nothing
                End Try

            End Try

            For Each Towar As Object In Pozycje_Dokumentu

                ' Items are only added to the document's element collection here; nothing is saved
                ' until the caller runs Zapis_Sesji.
                Pozycje_Faktury = Elementy.AddNew
                Pozycje_Faktury.TowarID = Towar(1)
                Pozycje_Faktury.Ilosc = Towar(0)

                'dodajemy atrybut do faktury, jeśli "nie dostępne" i atrybut jest zdefiniowany
                If Not IsNothing(Atrybut_Zamiennik) Then
                    If Towar(2) = 1 Then
                        pom_obj = Pozycje_Faktury.Atrybuty.AddNew
                        pom_obj.DeAId = Atrybut_Zamiennik.ID
                        pom_obj.Kod = Atrybut_Zamiennik.Kod
                        pom_obj.Wartosc = "TAK"
                    End If
                End If

            Next

        Catch ex As Exception
            _writeFileLOG("BŁĄD => Dodaj_Pozycje_Faktury (" & ex.Message & ")", _GarlaTo_WS_Optima)
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Returns the document's full number on success, or a message: the licence text, a login or
    ''' save message, or an error text. "NOWE" (trimmed, any case) creates a new document; any other
    ''' value appends items to the document with that full number.
    ''' </summary>
    Public Function Dodaj_Dokument(ByVal _Czy_Demo As Boolean, ByVal Kontrahent_Kod_Optima As String, ByVal Numer_Dokumentu As String, ByVal Pozycje_Dokumentu As ArrayList) As String


        Dim _Wynik As String = Numer_Dokumentu
        Dim _Komunikat As String

        '**************************
        If _Licencja_Text_local = "Licencja wygasła!" Then
            _writeFileLOG("BŁĄD => Dodaj_Dokument (Licencja wygasła!)", _GarlaTo_WS_Optima)

            ' This return comes before any login, so no logout is needed.
            Return "Licencja wygasła!"
        End If
        '**************************
        Dim Numerator As OP_KASBOLib.Numerator
        Dim pom_obj
        Try
            _Komunikat = JK_CDN_LogowanieAutomatyczne()

            If _Komunikat.Trim = "" Then

                ' Reached only when the login returned an empty message; every path after this
                ' reaches Wylogowanie below, including the error path.
                Sesja = Login.CreateSession
                Faktury = Sesja.CreateObject("CDN.DokumentyHaMag")
                If Numer_Dokumentu.Trim.ToUpper <> "NOWE" Then
                    ' Single quotes are doubled so the number stays inside the SQL literal: A'B
                    ' becomes 'A''B'.
                    Faktura = Faktury.Item("TrN_NumerPelny='" & Replace(Numer_Dokumentu, "'", "''") & "'")
                Else


                    Faktury = Sesja.CreateObject("CDN.DokumentyHaMag")
                    Kontrahenci = Sesja.CreateObject("CDN.Kontrahenci")
                    FormyPlatnosci = Sesja.CreateObject("CDN.FormyPlatnosci")
                    Magazyny = Sesja.CreateObject("CDN.Magazyny")
                    ' Source and target are both looked up by the same default warehouse ID.
                    Magazyn_Zrodlowy = Magazyny.Item("Mag_MagId = " & pom_id_mag_domyslny)
                    Magazyn_Docelowy = Magazyny.Item("Mag_MagId = " & pom_id_mag_domyslny)
                    _Magazyn_ID = Magazyn_Zrodlowy.ID

                    Faktura = Faktury.AddNew
                    ' The contractor is found by comparing Knt_KntID with the given code as a
                    ' quoted string, with quotes doubled as above.
                    Kontrahent = Kontrahenci.Item("Knt_KntID='" & Replace(Kontrahent_Kod_Optima, "'", "''") & "'")
                    Faktura.Rodzaj = 308000
                    Faktura.TypDokumentu = 308
                    ' New documents start with Bufor = 1; Zatwierdz_Dokument later sets it to 0,
                    ' and Kasuj_Dokument with czy_Bufor deletes them rather than cancelling them.
                    Faktura.Bufor = 1

                    ' The numerator's document definition is found by the symbol from Oddaj_KNF.
                    ' The series is set only when the configured value is not blank; otherwise the
                    ' numerator keeps what it already holds.
                    Numerator = Faktura.Numerator

                    pom_obj = Sesja.CreateObject("CDN.DefinicjeDokumentow").Item("DDf_Symbol='" & Oddaj_KNF("Symbol_dokumentu_RO").Trim & "'")
                    Numerator.DefinicjaDokumentu = pom_obj
                    If Oddaj_KNF("Seria_dokumentu_RO").Trim <> "" Then
                        Numerator.Rejestr = Oddaj_KNF("Seria_dokumentu_RO").Trim
                    End If

                    Faktura.MagazynZrodlowy = Magazyn_Zrodlowy

                    Faktura.Podmiot = Kontrahent

                End If

                ' Dodaj_Pozycje_Faktury throws again after logging, so an item failure reaches the
                ' Catch below and the session is never saved.
                Dodaj_Pozycje_Faktury(Faktura, Pozycje_Dokumentu)

                ' The full number is read only after a successful save; a failed save returns the
                ' save message instead.
                _Komunikat = Zapis_Sesji()
                If _Komunikat.Trim = "" Then
                    _Wynik = Faktura.NumerPelny
                Else
                    _Wynik = _Komunikat
                End If


            Else
                _Wynik = _Komunikat
            End If

        Catch ex As Exception
            _Wynik = "BŁĄD => Dodaj_Dokument (" & ex.Message & ")"
            _writeFileLOG("BŁĄD => Dodaj_Dokument (" & ex.Message & ")", _GarlaTo_WS_Optima)

        End Try
        Wylogowanie()

        Return _Wynik
    End Function

    ''' <summary>
    ''' The login message is not checked here; any later exception is logged and swallowed, and the
    ''' caller gets no result.
    ''' </summary>
    Public Sub Kasuj_Pozycje(ByVal _Czy_Demo As Boolean, ByVal Numer_Dokumentu As String, ByVal ID_Pozycji As Integer)



        Try
            JK_CDN_LogowanieAutomatyczne()

            Sesja = Login.CreateSession
            Faktury = Sesja.CreateObject("CDN.DokumentyHaMag")
            Faktura = Faktury.Item("TrN_NumerPelny='" & Replace(Numer_Dokumentu, "'", "''") & "'")
            Dim Elementy As CDNBase.ICollection = Faktura.Elementy
            ' Deletes the element whose TrE_TrEID equals ID_Pozycji; the Integer is joined without
            ' quotes.
            Elementy.Delete("TrE_TrEID = " & ID_Pozycji)

            ' Zapis_Sesji logs its own failure, so its result is not used here.
            Zapis_Sesji()

        Catch ex As Exception
            _writeFileLOG("BŁĄD => Kasuj_Pozycje (" & ex.Message & ")", _GarlaTo_WS_Optima)

        End Try
        Wylogowanie()
    End Sub

    ''' <summary>
    ''' The document is approved and saved before the e-mail is built, so a failure in the mail part
    ''' leaves it approved. A failed save sends no e-mail.
    ''' </summary>
    Public Sub Zatwierdz_Dokument(ByVal _Czy_Demo As Boolean, ByVal Numer_Dokumentu As String, ByVal _DO As String, ByVal _DataTable As System.Web.UI.WebControls.GridView, ByVal _Uwagi As String, ByVal _Termin As String)


        Try

            JK_CDN_LogowanieAutomatyczne()

            Sesja = Login.CreateSession
            Faktury = Sesja.CreateObject("CDN.DokumentyHaMag")
            Faktura = Faktury.Item("TrN_NumerPelny = '" & Replace(Numer_Dokumentu, "'", "''") & "'")
            ' Setting Bufor to 0 takes effect only through the save below.
            Faktura.Bufor = 0

            ' Exit Try skips the e-mail but still reaches Wylogowanie after the Catch.
            If Zapis_Sesji().Trim <> "" Then Exit Try

            ' The setting is compared case-insensitively with "TRUE". Subject and body get the
            ' same placeholders: with "Rezerwacja @@TrN_NumerPelny@@" the subject becomes
            ' "Rezerwacja " followed by the document's full number.
            If Oddaj_KNF("Wysylac_Email").ToUpper = "TRUE" Then
                Dim _Temat_Email As String = Oddaj_KNF("Temat_Email")
                _Temat_Email = _Temat_Email.Replace("@@TrN_NumerPelny@@", Faktura.NumerPelny)
                _Temat_Email = _Temat_Email.Replace("@@Knt_Kod@@", Faktura.Podmiot.Akronim)
                _Temat_Email = _Temat_Email.Replace("@@Knt_Nazwa1@@", Faktura.Podmiot.Nazwa1)
                _Temat_Email = _Temat_Email.Replace("@@TerminRezerwacji@@", _Termin)


                Dim _Tresc_Email As String = Oddaj_KNF("Wiadomosc_Email")
                _Tresc_Email = _Tresc_Email.Replace("@@TrN_NumerPelny@@", Faktura.NumerPelny)
                _Tresc_Email = _Tresc_Email.Replace("@@Knt_Kod@@", Faktura.Podmiot.Akronim)
                _Tresc_Email = _Tresc_Email.Replace("@@Knt_Nazwa1@@", Faktura.Podmiot.Nazwa1)
                _Tresc_Email = _Tresc_Email.Replace("@@TerminRezerwacji@@", _Termin)
                ' The item list is built only when the body holds its placeholder; each grid row
                ' becomes one block framed by line breaks.
                If InStr(_Tresc_Email, "@@PozycjeDokumentu@@") > 0 Then
                    Dim _Tmp_Pozycje As String = ""

                    For Each sRow As System.Web.UI.WebControls.GridViewRow In _DataTable.Rows
                        ' Grid columns are read by fixed index: 3 code, 1 quantity, 6 unit, 2
                        ' price, 9 net value, 5 name (4 is Zamiennik). Template cells return empty Text.
                        _Tmp_Pozycje &= vbNewLine & "Kod: " & sRow.Cells(3).Text & "; Ilość zamawiana: " & sRow.Cells(1).Text & "; JM: " & sRow.Cells(6).Text & "; Cena: " & sRow.Cells(2).Text & "; Wartość Netto: " & sRow.Cells(9).Text & "; Nazwa: " & sRow.Cells(5).Text & vbNewLine
                    Next
                    _Tresc_Email = _Tresc_Email.Replace("@@PozycjeDokumentu@@", _Tmp_Pozycje)

                End If

                ' The notes heading and the notes are always appended, even when _Uwagi is empty.
                _Tresc_Email &= vbNewLine & "Uwagi do dokumentu: "
                _Tresc_Email &= vbNewLine & _Uwagi


                ' The mail is sent only when subject, body and recipient are all non-blank; the
                ' configured credentials user is passed both as the first and as the third
                ' argument.
                If _Temat_Email.Trim <> "" And _Tresc_Email.Trim <> "" And _DO.Trim <> "" Then
                    JK_Wyslij_PoczteSMTP_local(Oddaj_KNF("_smtp_client_Credentials_User"), _DO, Oddaj_KNF("_smtp_client_Credentials_User"), _Temat_Email, _Tresc_Email, True, Nothing)
                End If
            End If


        Catch ex As Exception
            _writeFileLOG("BŁĄD => Zatwierdz_Dokument (" & ex.Message & ")", _GarlaTo_WS_Optima)

        End Try
        Wylogowanie()

    End Sub

    ''' <summary>
    ''' With czy_Bufor the document is deleted from the collection by its full number; otherwise it
    ''' is fetched and cancelled with AnulujDok on its own ID. Either change becomes permanent only
    ''' through the save.
    ''' </summary>
    Public Sub Kasuj_Dokument(ByVal _Czy_Demo As Boolean, ByVal Numer_Dokumentu As String, ByVal czy_Bufor As Boolean)


        Try
            JK_CDN_LogowanieAutomatyczne()

            Sesja = Login.CreateSession
            Faktury = Sesja.CreateObject("CDN.DokumentyHaMag")
            If czy_Bufor Then
                Faktury.Delete("TrN_NumerPelny = '" & Replace(Numer_Dokumentu, "'", "''") & "'")
            Else
                Faktura = Faktury.Item("TrN_NumerPelny = '" & Replace(Numer_Dokumentu, "'", "''") & "'")
                Faktura.AnulujDok(Faktura.ID)
            End If
            Zapis_Sesji()

        Catch ex As Exception
            _writeFileLOG("BŁĄD => Kasuj_Dokument (" & ex.Message & ")", _GarlaTo_WS_Optima)
        End Try
        Wylogowanie()
    End Sub

    ''' <summary>
    ''' Each script checks sys.objects for a user table first, so running this again changes
    ''' nothing. All three run against the "WWW" target.
    ''' </summary>
    Public Sub Tabele_SQL()
        Dim _Sql As String = ""


        _Sql &= "IF not EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[WWW_RO_KNF]') AND type in (N'U'))" & vbNewLine
        _Sql &= "begin" & vbNewLine
        _Sql &= "SET ANSI_NULLS ON" & vbNewLine
        _Sql &= "SET QUOTED_IDENTIFIER ON" & vbNewLine
        _Sql &= "CREATE TABLE [dbo].[WWW_RO_KNF](" & vbNewLine
        _Sql &= "[WWW_RO_KNF_ID] [int] IDENTITY(1,1) NOT NULL," & vbNewLine
        _Sql &= "[WWW_RO_KNF_Parametr] [nvarchar](250) NOT NULL," & vbNewLine
        _Sql &= "[WWW_RO_KNF_Wartosc] [nvarchar](max) NOT NULL," & vbNewLine
        _Sql &= "CONSTRAINT [PK_WWW_RO_KNF] PRIMARY KEY CLUSTERED " & vbNewLine
        _Sql &= "(" & vbNewLine
        _Sql &= "[WWW_RO_KNF_ID] Asc" & vbNewLine
        _Sql &= ")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]" & vbNewLine
        _Sql &= ") ON [PRIMARY]" & vbNewLine
        _Sql &= "end" & vbNewLine

        Tabela_WykonajPolecenie_local(_Sql, "WWW")

        _Sql = "IF not EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[WWW_RO_LOG]') AND type in (N'U'))" & vbNewLine
        _Sql &= "begin" & vbNewLine
        _Sql &= "SET ANSI_NULLS ON" & vbNewLine
        _Sql &= "SET QUOTED_IDENTIFIER ON" & vbNewLine
        _Sql &= "CREATE TABLE [dbo].[WWW_RO_LOG](" & vbNewLine
        _Sql &= "[WWW_RO_LOG_ID] [int] IDENTITY(1,1) NOT NULL," & vbNewLine
        _Sql &= "[WWW_RO_LOG_Data] [datetime] NOT NULL," & vbNewLine
        _Sql &= "[WWW_RO_LOG_Login] [nvarchar](50) NOT NULL," & vbNewLine
        _Sql &= "[WWW_RO_LOG_IP] [nvarchar](50) NOT NULL," & vbNewLine
        _Sql &= "[WWW_RO_LOG_Poprawne] [int] NOT NULL," & vbNewLine
        _Sql &= "[WWW_RO_LOG_Wynik] [nvarchar](50) NOT NULL," & vbNewLine
        _Sql &= "CONSTRAINT [PK_WWW_RO_LOG] PRIMARY KEY CLUSTERED " & vbNewLine
        _Sql &= "(" & vbNewLine
        _Sql &= "[WWW_RO_LOG_ID] Asc" & vbNewLine
        _Sql &= ")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]" & vbNewLine
        _Sql &= ") ON [PRIMARY]" & vbNewLine
        _Sql &= "end" & vbNewLine

        Tabela_WykonajPolecenie_local(_Sql, "WWW")


        ' The seed row is inserted inside the same begin/end as CREATE TABLE, so it is added only
        ' when the table is created and never again.
        _Sql = "IF not EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[JK_Operatorzy]') AND type in (N'U'))" & vbNewLine
        _Sql &= "begin" & vbNewLine
        _Sql &= "SET ANSI_NULLS ON" & vbNewLine
        _Sql &= "SET QUOTED_IDENTIFIER ON" & vbNewLine
        _Sql &= "CREATE TABLE [dbo].[JK_Operatorzy](" & vbNewLine
        _Sql &= "[ID] [int] IDENTITY(1,1) NOT NULL," & vbNewLine
        _Sql &= "[Aplikacja] [nvarchar](50) NOT NULL," & vbNewLine
        _Sql &= "[Operator] [nvarchar](50) NOT NULL," & vbNewLine
        _Sql &= "[Haslo] [nvarchar](50) NOT NULL," & vbNewLine
        _Sql &= "[Param_1] [bit] NULL," & vbNewLine
        _Sql &= "[ParamT_1] [nvarchar](250) NULL," & vbNewLine
        _Sql &= "[Param_2] [bit] NULL," & vbNewLine
        _Sql &= "[ParamT_2] [nvarchar](250) NULL," & vbNewLine
        _Sql &= "[Param_3] [bit] NULL," & vbNewLine
        _Sql &= "[ParamT_3] [nvarchar](250) NULL," & vbNewLine
        _Sql &= "[Param_4] [bit] NULL," & vbNewLine
        _Sql &= "[ParamT_4] [nvarchar](250) NULL," & vbNewLine
        _Sql &= "[Param_5] [bit] NULL," & vbNewLine
        _Sql &= "[ParamT_5] [nvarchar](250) NULL," & vbNewLine
        _Sql &= "[Param_6] [bit] NULL," & vbNewLine
        ' ParamT_6 is nvarchar(max) because its seed value, a select list with column aliases, is
        ' the longest of the text parameters.
        _Sql &= "[ParamT_6] [nvarchar](max) NULL," & vbNewLine
        _Sql &= "[Param_7] [bit] NULL," & vbNewLine
        _Sql &= "[ParamT_7] [nvarchar](250) NULL," & vbNewLine
        _Sql &= "[Param_8] [bit] NULL," & vbNewLine
        _Sql &= "[ParamT_8] [nvarchar](250) NULL," & vbNewLine
        _Sql &= "[Param_9] [bit] NULL," & vbNewLine
        _Sql &= "[ParamT_9] [nvarchar](250) NULL," & vbNewLine
        _Sql &= "CONSTRAINT [PK_Operatorzy] PRIMARY KEY CLUSTERED " & vbNewLine
        _Sql &= "(" & vbNewLine
        _Sql &= "[ID] Asc" & vbNewLine
        _Sql &= ")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]" & vbNewLine
        _Sql &= ") ON [PRIMARY]" & vbNewLine
        _Sql &= "" & vbNewLine
        _Sql &= "INSERT INTO JK_Operatorzy (Aplikacja, Operator, Haslo, Param_1, ParamT_1, Param_2, ParamT_2, Param_3, ParamT_3, Param_4, ParamT_4, Param_5, ParamT_5, Param_6, ParamT_6, Param_7, ParamT_7, Param_8, ParamT_8, Param_9, ParamT_9) VALUES     ('JK_WWW_Rezerwacje', 'Admin', '<ADMIN_PASSWORD>', 0, '3', 0, 'kontakt@firma.example', 0, '000 000 000', 0, 'Administrator', NULL, 'DEMO_FIRMA', NULL,'Twr_Nazwa as [Nazwa], Twr_Kod as [Kod],Twr_JM as [JM],Twr_NumerKat as [Numer kat.],Twr_EAN as [EAN],Cdo as [Cena domyślna],Cde as [Cena detaliczna],Ck as [Cena klienta],cRk as [Cena klienta po rabacie],DOST as [Dostepność],StMag as [Stan.mag.],Z_d as [Zdjęcie]',NULL, '0,1,2,3,4,5,6,7,8,9,10,11', NULL, '1', NULL, '3,1') " & vbNewLine
        _Sql &= "end" & vbNewLine

        Tabela_WykonajPolecenie_local(_Sql, "WWW")


    End Sub

    ''' <summary>
    ''' Each function is created only when sys.objects on the "FIRMA" target has no function of that
    ''' name; an existing definition is never replaced. Every CREATE FUNCTION is sent on its own
    ''' because SQL Server requires it to be the first statement of a batch.
    ''' </summary>
    Public Sub Funkcje_SQL()
        Dim _Sql As String = ""

        Dim dt As System.Data.DataTable = Nothing
        dt = Tabela_Select_local("*", "sys.objects", "object_id = OBJECT_ID(N'[dbo].[JK_Dostepne_MAG_TWR]') AND type in (N'FN', N'IF', N'TF', N'FS', N'FT')", "", "FIRMA")

        If dt.Rows.Count = 0 Then
            ' For one item and one warehouse, takes the TwrIlosci row with the latest TwI_Data on
            ' or before @Data and returns available = quantity minus reservations; quantity 10
            ' with 3 reserved gives 7. @Data is converted with style 102, that is yyyy.mm.dd.
            _Sql = "CREATE FUNCTION [dbo].[JK_Dostepne_MAG_TWR](@Data varchar(50), @MAG_ID int, @Twr_ID int) " & vbNewLine
            _Sql &= "RETURNS TABLE with encryption " & vbNewLine
            _Sql &= "AS" & vbNewLine
            _Sql &= "Return" & vbNewLine
            _Sql &= "(" & vbNewLine
            _Sql &= "SELECT  CDN.Towary.Twr_TwrId as Twr_TwrId, Magazyny.Mag_MagId as Mag_MagId, CDN.Towary.Twr_Kod as Twr_Kod, CDN.TwrIlosci.TwI_Ilosc - CDN.TwrIlosci.TwI_Rezerwacje AS TwI_Dostepne, CDN.TwrIlosci.TwI_Ilosc as TwI_Ilosc, CDN.TwrIlosci.TwI_Braki as TwI_Braki, CDN.TwrIlosci.TwI_Rezerwacje as TwI_Rezerwacje, CDN.TwrIlosci.TwI_Zamowienia as TwI_Zamowienia, Magazyny.Mag_Symbol as Mag_Symbol" & vbNewLine
            _Sql &= "FROM         CDN.TwrIlosci INNER JOIN (SELECT TwrIlosci_1.TwI_TwrId AS IDTOWARU, TwrIlosci_1.TwI_MagId AS MAGID, MAX(TwrIlosci_1.TwI_Data) AS OSTDATA FROM CDN.TwrIlosci AS TwrIlosci_1 INNER JOIN CDN.Magazyny AS Magazyny_1 ON Magazyny_1.Mag_MagId = TwrIlosci_1.TwI_MagId WHERE (TwrIlosci_1.TwI_Data <= CONVERT(DATETIME, @Data, 102)) GROUP BY TwrIlosci_1.TwI_TwrId, TwrIlosci_1.TwI_MagId) AS OSTSTANY ON OSTSTANY.IDTOWARU = CDN.TwrIlosci.TwI_TwrId AND OSTSTANY.OSTDATA = CDN.TwrIlosci.TwI_Data AND OSTSTANY.MAGID = CDN.TwrIlosci.TwI_MagId INNER JOIN CDN.Magazyny AS Magazyny ON Magazyny.Mag_MagId = CDN.TwrIlosci.TwI_MagId INNER JOIN CDN.Towary ON CDN.TwrIlosci.TwI_TwrId = CDN.Towary.Twr_TwrId" & vbNewLine
            _Sql &= "WHERE TwI_TwrId=@Twr_ID and Mag_MagId=@MAG_ID" & vbNewLine
            _Sql &= ")" & vbNewLine
            Tabela_WykonajPolecenie_local(_Sql, "FIRMA")
        End If

        dt = Tabela_Select_local("*", "sys.objects", "object_id = OBJECT_ID(N'[dbo].[JK_Dostepne_TWR]') AND type in (N'FN', N'IF', N'TF', N'FS', N'FT')", "", "FIRMA")

        If dt.Rows.Count = 0 Then
            ' Same query without the warehouse filter, so it returns one row per warehouse that
            ' holds the item.
            _Sql = "CREATE FUNCTION [dbo].[JK_Dostepne_TWR](@Data varchar(50), @Twr_ID int) " & vbNewLine
            _Sql &= "RETURNS TABLE with encryption " & vbNewLine
            _Sql &= "AS" & vbNewLine
            _Sql &= "RETURN " & vbNewLine
            _Sql &= "(" & vbNewLine
            _Sql &= "SELECT  CDN.Towary.Twr_TwrId as Twr_TwrId, Magazyny.Mag_MagId as Mag_MagId, CDN.Towary.Twr_Kod as Twr_Kod, CDN.TwrIlosci.TwI_Ilosc - CDN.TwrIlosci.TwI_Rezerwacje AS TwI_Dostepne, CDN.TwrIlosci.TwI_Ilosc as TwI_Ilosc, CDN.TwrIlosci.TwI_Braki as TwI_Braki, CDN.TwrIlosci.TwI_Rezerwacje as TwI_Rezerwacje, CDN.TwrIlosci.TwI_Zamowienia as TwI_Zamowienia, Magazyny.Mag_Symbol as Mag_Symbol" & vbNewLine
            _Sql &= "FROM         CDN.TwrIlosci INNER JOIN (SELECT TwrIlosci_1.TwI_TwrId AS IDTOWARU, TwrIlosci_1.TwI_MagId AS MAGID, MAX(TwrIlosci_1.TwI_Data) AS OSTDATA FROM CDN.TwrIlosci AS TwrIlosci_1 INNER JOIN CDN.Magazyny AS Magazyny_1 ON Magazyny_1.Mag_MagId = TwrIlosci_1.TwI_MagId WHERE (TwrIlosci_1.TwI_Data <= CONVERT(DATETIME, @Data, 102)) GROUP BY TwrIlosci_1.TwI_TwrId, TwrIlosci_1.TwI_MagId) AS OSTSTANY ON OSTSTANY.IDTOWARU = CDN.TwrIlosci.TwI_TwrId AND OSTSTANY.OSTDATA = CDN.TwrIlosci.TwI_Data AND OSTSTANY.MAGID = CDN.TwrIlosci.TwI_MagId INNER JOIN CDN.Magazyny AS Magazyny ON Magazyny.Mag_MagId = CDN.TwrIlosci.TwI_MagId INNER JOIN CDN.Towary ON CDN.TwrIlosci.TwI_TwrId = CDN.Towary.Twr_TwrId" & vbNewLine
            _Sql &= "WHERE TwI_TwrId=@Twr_ID" & vbNewLine
            _Sql &= ")" & vbNewLine
            Tabela_WykonajPolecenie_local(_Sql, "FIRMA")
        End If


        dt = Tabela_Select_local("*", "sys.objects", "object_id = OBJECT_ID(N'[dbo].[JK_CenaPoRabacie]') AND type in (N'FN', N'IF', N'TF', N'FS', N'FT')", "", "FIRMA")

        If dt.Rows.Count = 0 Then
            ' A price number of 0 means the item's default price. Discount type 0 is a percentage:
            ' 200 with 15 gives 200 * 85 / 100 = 170. Any other type uses RabatCena as the price,
            ' and type 1 also takes the price type from TypCenyNB. A gross price (type 2) is then
            ' reduced by its VAT share: 123 at 23 gives 123 - 123 * 23 / 123 = 100.
            _Sql = " create function [dbo].[JK_CenaPoRabacie](@PodmiotId INT, @Twr_Id INT, @Twr_NumerCeny INT, @Twr_Stawka DECIMAL(5,2))" & vbNewLine
            _Sql &= " RETURNS  DECIMAL(15,2) with encryption " & vbNewLine
            _Sql &= " AS" & vbNewLine
            _Sql &= " BEGIN" & vbNewLine
            _Sql &= " declare @cenaPoRabacie DECIMAL(15,2), @wartoscRabatu DECIMAL(15,2), @TypRabatu SMALLINT, @TwC_Typ TINYINT, @TwC_Wartosc DECIMAL(15,2)" & vbNewLine
            _Sql &= " if @Twr_NumerCeny = 0 " & vbNewLine
            _Sql &= " select @Twr_NumerCeny= Twr_TwCNumer from cdn.Towary where Twr_TwrId= @twr_id" & vbNewLine
            _Sql &= " SELECT TOP 1 @TwC_Typ = TwC_Typ,  @TwC_Wartosc = TwC_Wartosc  FROM cdn.TwrCeny JOIN cdn.Towary ON Twr_TwrId = TwC_TwrId AND TwC_TwrId = @Twr_Id AND TwC_TwCNumer = @Twr_NumerCeny" & vbNewLine
            _Sql &= " SELECT TOP 1 @TypRabatu = TypRabatu, @WartoscRabatu = RabatCena, @TwC_Typ = CASE WHEN TypRabatu = 1 THEN TypCenyNB ELSE @TwC_Typ END  FROM CDN.fnObliczRabat ( 1, @PodmiotId, @Twr_Id, getdate() )" & vbNewLine
            _Sql &= " IF @TypRabatu = 0  -- rabat procentowy" & vbNewLine
            _Sql &= " SET  @CenaPoRabacie  = @TwC_Wartosc * (100 - @WartoscRabatu) / 100" & vbNewLine
            _Sql &= " ELSE              -- rabat stała cena" & vbNewLine
            _Sql &= " SELECT @CenaPoRabacie  = @WartoscRabatu, @WartoscRabatu  = 0" & vbNewLine
            _Sql &= " SET @CenaPoRabacie = @CenaPoRabacie " & vbNewLine
            _Sql &= " IF @TwC_Typ = 2 -- cena brutto, to przelicz na netto" & vbNewLine
            _Sql &= " SET @CenaPoRabacie = @CenaPoRabacie -  ( @CenaPoRabacie * ( @Twr_Stawka / ( 100 + @Twr_Stawka ) ) )" & vbNewLine
            _Sql &= " return  @CenaPoRabacie" & vbNewLine
            _Sql &= " end" & vbNewLine
            Tabela_WykonajPolecenie_local(_Sql, "FIRMA")
        End If

    End Sub


End Module
