' Builds and runs a product listing query over CDN.Towary, and fills GridView row panels with
' product photos and descriptions. Oddaj_Cennik reads the user's column list, search text, sort
' and filters from session keys prefixed with the session ID. It turns marker columns (StMag,
' DOST, Cde, Cdo, Ck, cRk, Z_d) into warehouse availability subqueries, price joins and a photo
' flag, and returns the resulting DataTable. It also sets the session flag "Zdjecia", which its
' own photo-only filter reads. The three Wczytaj_ methods are called per grid row with a product
' ID. The photo methods write each picture's binary data to the Zdjecia folder the first time it
' is needed, then reference it by URL.
Imports System.IO

Public Module Pom_Cennik

    ''' <summary>
    ''' Returns the product rows as a DataTable, or Nothing if building or running the final query
    ''' throws. _zerowe keeps products with no stock in the default warehouse, ile_pokazac = -1
    ''' means no row limit, and _magazyny is a comma-separated list of warehouse IDs. A non-empty
    ''' _NR_Grid adds the CDN.Rabaty filter. Errors in each optional column block are logged, and
    ''' the method carries on without that block.
    ''' </summary>
    Public Function Oddaj_Cennik(ByVal _form As Object, ByVal _zerowe As Boolean, ByVal ile_pokazac As Integer, ByVal _magazyny As String, ByVal Optima_Kod_Atrybutu_FOTO_DeA_DeAId As Integer, ByVal _NR_Grid As String) As DataTable

        ' The select list is the user's saved columns plus the description and ID columns.
        ' twr_opis and Twr_TwrId also appear in the fixed GROUP BY tail, so these extra columns
        ' stay valid under grouping.
        Dim pom_Lista_Kolumn As String = _form.Session(_form.Session.SessionID.ToString & "Użytkownik_Kolumny") & IIf(_form.Session(_form.Session.SessionID.ToString & "Użytkownik_Kolumny").ToString.Trim <> "", " , ", "") & " twr_opis as [pom_twr_opis], twr_twrid as [ID], twr_twrid "
        ' The join on CDN.TwrGrupy can give a product one row per group link. The later GROUP BY
        ' folds these rows back into one, which is why every price column is wrapped in min().
        Dim pom_Grupy_Optima As String = "CDN.Towary RIGHT OUTER JOIN CDN.TwrGrupy ON CDN.Towary.Twr_TwrId = CDN.TwrGrupy.TwG_GIDNumer"

        ' Builds a bracketed OR condition that matches the trimmed search text anywhere in code,
        ' name, EAN or catalogue number. Single quotes are doubled so the text stays inside the
        ' SQL literal.
        Dim pom_Szukaj As String = ""
        If Not IsNothing(_form.Session(_form.Session.SessionID.ToString & "Cennik_Towary_Szukaj")) Then
            If _form.Session(_form.Session.SessionID.ToString & "Cennik_Towary_Szukaj").ToString.Trim <> "" Then
                pom_Szukaj = pom_Szukaj & " ( "
                pom_Szukaj = pom_Szukaj & "    twr_kod like '%" & _form.Session(_form.Session.SessionID.ToString & "Cennik_Towary_Szukaj").ToString.Trim.Replace("'", "''") & "%'"
                pom_Szukaj = pom_Szukaj & " or twr_nazwa like '%" & _form.Session(_form.Session.SessionID.ToString & "Cennik_Towary_Szukaj").ToString.Trim.Replace("'", "''") & "%'"
                pom_Szukaj = pom_Szukaj & " or twr_ean like '%" & _form.Session(_form.Session.SessionID.ToString & "Cennik_Towary_Szukaj").ToString.Trim.Replace("'", "''") & "%'"
                pom_Szukaj = pom_Szukaj & " or Twr_NumerKat like '%" & _form.Session(_form.Session.SessionID.ToString & "Cennik_Towary_Szukaj").ToString.Trim.Replace("'", "''") & "%'"
                pom_Szukaj = pom_Szukaj & " ) "
            End If
        End If

        ' The sort column is wrapped in brackets, with any "]" doubled, so the stored value is
        ' always read as one identifier.
        Dim pom_SORT As String = ""
        If Not IsNothing(_form.Session(_form.Session.SessionID.ToString & "Cennik_SORT")) Then
            pom_SORT = "[" & CStr(_form.Session(_form.Session.SessionID.ToString & "Cennik_SORT")).Replace("]", "]]") & "]"
        End If

        ' The direction is used only when a sort column exists and the stored value is ASC or DESC
        ' in any letter case. Any other value leaves the default order.
        Dim pom_SORT_Kierunek As String = ""
        If pom_SORT <> "" Then
            If Not IsNothing(_form.Session(_form.Session.SessionID.ToString & "Cennik_SORT_Kierunek")) Then
                Dim pom_Kierunek As String = CStr(_form.Session(_form.Session.SessionID.ToString & "Cennik_SORT_Kierunek")).Trim
                If pom_Kierunek.Equals("ASC", StringComparison.OrdinalIgnoreCase) OrElse pom_Kierunek.Equals("DESC", StringComparison.OrdinalIgnoreCase) Then
                    pom_SORT_Kierunek = pom_Kierunek
                End If
            End If
        End If

        Dim pom_Grupy As String = ""
        ' Each selected group, producer and supplier entry goes through Long.Parse. A non-numeric
        ' entry therefore throws out of the method before any query runs, because these loops are
        ' not inside a Try.
        For Each row As String In Tbl_Cennik_Grupy_Zaznaczone
            pom_Grupy = pom_Grupy & IIf(pom_Grupy.Trim <> "", " , ", "") & Long.Parse(row.Trim).ToString
        Next
        Dim pom_Producenci As String = ""
        For Each row As String In Tbl_Cennik_Producenci_Zaznaczone
            pom_Producenci = pom_Producenci & IIf(pom_Producenci.Trim <> "", " , ", "") & Long.Parse(row.Trim).ToString
        Next
        Dim pom_Dostawcy As String = ""
        For Each row As String In Tbl_Cennik_Dostawcy_Zaznaczone
            ' The price list pages store each supplier id in single quotes; they are taken off here.
            pom_Dostawcy = pom_Dostawcy & IIf(pom_Dostawcy.Trim <> "", " , ", "") & Long.Parse(row.Trim.Trim("'"c)).ToString
        Next


        'Wszystkie kolumny oprócz Stan.mag i Dostępność
        Dim pom As String = _form.Session(_form.Session.SessionID.ToString & "Użytkownik_Kolumny") & IIf(_form.Session(_form.Session.SessionID.ToString & "Użytkownik_Kolumny").ToString.Trim <> "", ",", "")
        ' Strips every " as [alias]" so that only the bare column tokens remain. For "Nazwa as
        ' [Nazwa], StMag as [Stan.mag.]," the first pass gives "Nazwa  , StMag as [Stan.mag.],",
        ' and the next pass plus the space removal gives "Nazwa,StMag,". Each pass cuts at the
        ' first "]", which belongs to the first alias still left.
        While True
            If InStr(pom, " as [") > 0 Then
                pom = Mid(pom, 1, InStr(pom, " as [")) & " " & Mid(pom, InStr(pom, "]") + 1)
            Else
                Exit While
            End If
        End While
        ' With spaces gone, pom is a comma-terminated token list. The marker tests below look for
        ' "Token," in it. Whatever is left after the markers are removed becomes the start of the
        ' GROUP BY list.
        pom = pom.Replace(" ", "")

        If _magazyny.Trim <> "" Then
            ' Normalises the warehouse IDs through Long.Parse, so "3, 5" becomes "3,5". This runs
            ' outside any Try, so a non-numeric ID propagates to the caller.
            _magazyny = String.Join(",", Array.ConvertAll(_magazyny.Split(","c), Function(s As String) Long.Parse(s.Trim).ToString))
        End If
        ' Reads the symbols of the active warehouses of type 1, limited to the requested IDs when
        ' any are given. These symbols are used only for the column headers below.
        Dim pom_Mag As DataTable = Tabela_Select_local("Mag_Symbol, Mag_MagID", "cdn.magazyny", "Mag_NieAktywny=0 and Mag_Typ=1 " & IIf(_magazyny.Trim <> "", " and Mag_MagID in (" & _magazyny & ") ", ""), "Mag_Symbol", "FIRMA")
        ' For an empty _magazyny, Split yields one empty element. The loops from 1 then do not
        ' run, and only the default warehouse pom_id_mag_domyslny is used.
        Dim pom_Mag_pom() As String = _magazyny.Split(",")
        Dim pom_Mag_select As String
        Try
            ' StMag is removed from the grouping tokens because it becomes a per-row subquery
            ' rather than a grouped column.
            If InStr(pom, "StMag,") > 0 Then
                pom = pom.Replace("StMag,", "")
                pom_Mag_select = ""
                ' The first requested warehouse, or the default one, supplies the main column. If
                ' it is missing from pom_Mag, index 0 throws, and the catch below logs the error
                ' with the original StMag text left in the select list.
                Dim pom_MagD() As DataRow = pom_Mag.Select("Mag_MagID=" & IIf(_magazyny.Trim <> "", pom_Mag_pom(0), pom_id_mag_domyslny))
                Dim pom_Mag_symbol As String = pom_MagD(0)("Mag_Symbol")
                ' Calls dbo.JK_Dostepne_MAG_TWR for the current date, the warehouse and the row's
                ' product. No result gives 0.
                Dim pom_Mag_query As String = "   ISNULL((SELECT TwI_Dostepne FROM dbo.JK_Dostepne_MAG_TWR(GETDATE()," & IIf(_magazyny.Trim <> "", pom_Mag_pom(0), pom_id_mag_domyslny) & ", twr_twrid) AS JK_Dostepne_MAG_TWR_1), 0) "
                pom_Mag_select = pom_Mag_query & " as [Mag.gł. " & pom_Mag_symbol & "]"
                ' Every further warehouse gets its own column. With "3,5" and symbols A and B, the
                ' headers are [Mag.gł. A] and [Mag. B].
                For pom_cnt As Integer = 1 To pom_Mag_pom.Length - 1
                    Dim pom_Mag_query_ile As String = "   ISNULL((SELECT TwI_Dostepne FROM dbo.JK_Dostepne_MAG_TWR(GETDATE()," & pom_Mag_pom(pom_cnt) & ", Twr_TwrID) AS JK_Dostepne_MAG_TWR_1), 0) "
                    Dim pom_Mag_ID() As DataRow = pom_Mag.Select("Mag_MagID=" & pom_Mag_pom(pom_cnt))
                    Dim pom_Mag_ID_symbol As String = pom_Mag_ID(0)("Mag_Symbol")
                    pom_Mag_select = pom_Mag_select & IIf(pom_Mag_select.Trim <> "", " , ", "") & pom_Mag_query_ile & " as [Mag. " & pom_Mag_ID_symbol & "]"
                Next
                ' The replacement matches only the exact text "StMag as [Stan.mag.]". Any other
                ' spacing in the saved column list leaves it unchanged.
                pom_Lista_Kolumn = pom_Lista_Kolumn.Replace("StMag as [Stan.mag.]", pom_Mag_select)
            End If
        Catch ex As Exception
            GenerujDokumenty._writeFileLOG("BŁĄD => Oddaj_Cennik [StMag] (_zerowe: " & _zerowe & ", ile_pokazac: " & ile_pokazac & ", _magazyny: " & _magazyny & ") " & vbNewLine & "BŁĄD: " & ex.Message, GenerujDokumenty._GarlaTo_WS_Optima)
        End Try

        Try
            If InStr(pom, "DOST,") > 0 Then
                pom = pom.Replace("DOST,", "")
                ' The range setting has the form "from-to". When it is blank, "1-999" is saved and
                ' read back, so the split below always has something to parse unless the stored
                ' value lacks a dash. In that case index 1 throws and the block is logged.
                Dim pom_zakres_txt As String = Oddaj_KNF("Dostepnosc_Ilosc_Srednio")
                If pom_zakres_txt.Trim = "" Then
                    Zapisz_KNF("Dostepnosc_Ilosc_Srednio", "1-999", True)
                    pom_zakres_txt = Oddaj_KNF("Dostepnosc_Ilosc_Srednio")
                End If
                Dim pom_zakres_od As String = pom_zakres_txt.Split("-")(0)
                Dim pom_zakres_do As String = pom_zakres_txt.Split("-")(1)

                Dim pom_Dostepnosc_pom As String = ""
                Dim pom_Dostepnosc_pom_MagD() As DataRow = pom_Mag.Select("Mag_MagID=" & IIf(_magazyny.Trim <> "", pom_Mag_pom(0), pom_id_mag_domyslny))
                Dim pom_Dostepnosc_pom_Mag_symbol As String = pom_Dostepnosc_pom_MagD(0)("Mag_Symbol")
                ' pom_zakres_od - 1 converts the text to a number. For range "10-50": 10–50 gives
                ' 'średnio', 1–9 shows the number itself, 0 or less gives 'brak', above 50 gives
                ' 'dużo', and no row gives 'brak'. With the default "1-999", the second range is
                ' 1–0 and is never hit.
                Dim pom_Dostepnosc_pom_Mag_query As String = " ISNULL ((SELECT CASE WHEN isnull(TwI_Dostepne, 0) BETWEEN " & pom_zakres_od & " AND " & pom_zakres_do & " THEN 'średnio' WHEN isnull(TwI_Dostepne, 0) BETWEEN 1 AND " & pom_zakres_od - 1 & " THEN cast(isnull(TwI_Dostepne, 0) as nvarchar) WHEN isnull(TwI_Dostepne, 0) <= 0 THEN 'brak' ELSE 'dużo' END AS Expr1 FROM dbo.JK_Dostepne_MAG_TWR(GETDATE()," & IIf(_magazyny.Trim <> "", pom_Mag_pom(0), pom_id_mag_domyslny) & ", Twr_TwrID) AS JK_Dostepne_MAG_TWR_1), 'brak') "
                pom_Dostepnosc_pom = pom_Dostepnosc_pom_Mag_query & " as [Dost.gł. " & pom_Dostepnosc_pom_Mag_symbol & "]"
                ' Availability columns follow the same warehouse order and header pattern as the
                ' stock columns, using the prefixes "Dost.gł. " and "Dost. ".
                For pom_cnt As Integer = 1 To pom_Mag_pom.Length - 1
                    Dim pom_Dostepnosc_pom_Mag_query_ile As String = " ISNULL ((SELECT CASE WHEN isnull(TwI_Dostepne, 0) BETWEEN " & pom_zakres_od & " AND " & pom_zakres_do & " THEN 'średnio' WHEN isnull(TwI_Dostepne, 0) BETWEEN 1 AND " & pom_zakres_od - 1 & " THEN cast(isnull(TwI_Dostepne, 0) as nvarchar) WHEN isnull(TwI_Dostepne, 0) <= 0 THEN 'brak' ELSE 'dużo' END AS Expr1 FROM dbo.JK_Dostepne_MAG_TWR(GETDATE()," & pom_Mag_pom(pom_cnt) & ", Twr_TwrID) AS JK_Dostepne_MAG_TWR_1), 'brak') "
                    Dim pom_Dostepnosc_MagD() As DataRow = pom_Mag.Select("Mag_MagID=" & pom_Mag_pom(pom_cnt))
                    Dim pom_Dostepnosc_pom_Mag_symbol2 As String = pom_Dostepnosc_MagD(0)("Mag_Symbol")
                    pom_Dostepnosc_pom = pom_Dostepnosc_pom & IIf(pom_Dostepnosc_pom.Trim <> "", " , ", "") & pom_Dostepnosc_pom_Mag_query_ile & " as [Dost. " & pom_Dostepnosc_pom_Mag_symbol2 & "]"
                Next
                pom_Lista_Kolumn = pom_Lista_Kolumn.Replace("DOST as [Dostepność]", pom_Dostepnosc_pom)
            End If
        Catch ex As Exception
            GenerujDokumenty._writeFileLOG("BŁĄD => Oddaj_Cennik [DOST] (_zerowe: " & _zerowe & ", ile_pokazac: " & ile_pokazac & ", _magazyny: " & _magazyny & ") " & vbNewLine & "BŁĄD: " & ex.Message, GenerujDokumenty._GarlaTo_WS_Optima)
        End Try

        ' Collects extra WHERE fragments, each ending in "and", for the price blocks below.
        Dim pom_zapytanie_add As String = ""
        Try
            ' Cde becomes the lowest price among the joined price rows. The CDN.DefCeny join plus
            ' the DfC_DfCId condition limits it to the price definition whose name is stored in
            ' the "Cena_Detaliczna" setting. If no such definition exists, Rows(0) throws after
            ' the join and column text have already been changed.
            If InStr(pom, "Cde,") > 0 Then
                pom = pom.Replace("Cde,", "")
                pom_Lista_Kolumn = pom_Lista_Kolumn.Replace("Cde", "min(Cde1.TwC_Wartosc)")
                pom_Grupy_Optima = pom_Grupy_Optima & " INNER JOIN CDN.TwrCeny AS Cde1 ON CDN.Towary.Twr_TwrId = Cde1.TwC_TwrID INNER JOIN CDN.DefCeny ON Cde1.TwC_TwCNumer = CDN.DefCeny.DfC_Lp "
                Dim pom_Cena As DataTable = Tabela_Select_local("DfC_DfCId", "CDN.DefCeny", "(DfC_Nazwa = N'" & Oddaj_KNF("Cena_Detaliczna").ToString.Trim.Replace("'", "''") & "')", "", "FIRMA")
                pom_zapytanie_add = pom_zapytanie_add & " DfC_DfCId = " & pom_Cena.Rows(0)("DfC_DfCId") & " and "
            End If
        Catch ex As Exception
            GenerujDokumenty._writeFileLOG("BŁĄD => Oddaj_Cennik [Cde] (_zerowe: " & _zerowe & ", ile_pokazac: " & ile_pokazac & ", _magazyny: " & _magazyny & ") " & vbNewLine & "BŁĄD: " & ex.Message, GenerujDokumenty._GarlaTo_WS_Optima)
        End Try

        Try
            ' Cdo takes the price row whose number equals the product's own Twr_TwCNumer, so it
            ' needs no extra WHERE condition.
            If InStr(pom, "Cdo,") > 0 Then
                pom = pom.Replace("Cdo,", "")
                pom_Lista_Kolumn = pom_Lista_Kolumn.Replace("Cdo", "min(Cdo1.TwC_Wartosc)")
                pom_Grupy_Optima = pom_Grupy_Optima & " INNER JOIN CDN.TwrCeny AS Cdo1 ON CDN.Towary.Twr_TwrId = Cdo1.TwC_TwrID AND CDN.Towary.Twr_TwCNumer = Cdo1.TwC_TwCNumer "
            End If
        Catch ex As Exception
            GenerujDokumenty._writeFileLOG("BŁĄD => Oddaj_Cennik [Cdo] (_zerowe: " & _zerowe & ", ile_pokazac: " & ile_pokazac & ", _magazyny: " & _magazyny & ") " & vbNewLine & "BŁĄD: " & ex.Message, GenerujDokumenty._GarlaTo_WS_Optima)
        End Try

        Try
            ' In "Button_Handlowiec" mode the current customer ID is used, otherwise the operator
            ' ID from session. A blank value falls back to the operator ID. The customer row is
            ' read even when neither Ck nor cRk is requested, and a missing row sends both to the
            ' catch.
            Dim pom_Knt_ID As String = IIf(_form.Session(_form.Session.SessionID.ToString & "Button_Handlowiec"), _form.Session(_form.Session.SessionID.ToString & "Aktualny_Klient_ID"), _form.Session(_form.Session.SessionID.ToString & "Użytkownik_Optima_OperatorID"))
            If pom_Knt_ID.Trim = "" Then
                pom_Knt_ID = _form.Session(_form.Session.SessionID.ToString & "Użytkownik_Optima_OperatorID")
            End If
            Dim pom_Cena_knt_ceny As DataTable = Tabela_Select_local("knt_kntid, Knt_Ceny", "CDN.Kontrahenci", " Knt_KntID = " & pom_Knt_ID & "", "", "FIRMA")

            If InStr(pom, "Ck,") > 0 Then
                ' A customer with Knt_Ceny set takes prices from that price number, filtered to
                ' this customer. A value of 0 falls back to the product's own price number, as Cdo
                ' does, under the alias Cdo2 so that it does not clash with Cdo1.
                If pom_Cena_knt_ceny.Rows(0)("Knt_Ceny") <> 0 Then
                    pom = pom.Replace("Ck,", "")
                    pom_Lista_Kolumn = pom_Lista_Kolumn.Replace("Ck", "min(Ck1.TwC_Wartosc)")
                    pom_Grupy_Optima = pom_Grupy_Optima & " INNER JOIN CDN.TwrCeny AS Ck1 ON CDN.Towary.Twr_TwrId = Ck1.TwC_TwrID INNER JOIN CDN.Kontrahenci ON Ck1.TwC_TwCNumer = CDN.Kontrahenci.Knt_Ceny "
                    pom_zapytanie_add = pom_zapytanie_add & " Knt_KntID = " & pom_Knt_ID & " and "
                Else
                    pom = pom.Replace("Ck,", "")
                    pom_Lista_Kolumn = pom_Lista_Kolumn.Replace("Ck", "min(Cdo2.TwC_Wartosc)")
                    pom_Grupy_Optima = pom_Grupy_Optima & " INNER JOIN CDN.TwrCeny AS Cdo2 ON CDN.Towary.Twr_TwrId = Cdo2.TwC_TwrID AND CDN.Towary.Twr_TwCNumer = Cdo2.TwC_TwCNumer "
                End If
            End If

            ' cRk is computed per product by dbo.JK_CenaPoRabacie. It receives the customer ID,
            ' the product, the customer's price number and the product's twr_stawka. It is wrapped
            ' in min() because of the GROUP BY.
            If InStr(pom, "cRk,") > 0 Then
                pom = pom.Replace("cRk,", "")
                pom_Lista_Kolumn = pom_Lista_Kolumn.Replace("cRk", "min( dbo.JK_CenaPoRabacie(" & pom_Cena_knt_ceny.Rows(0)("knt_kntid") & ",Twr_TwrID, " & pom_Cena_knt_ceny.Rows(0)("Knt_Ceny") & " ,twr_stawka) )")

            End If
        Catch ex As Exception
            GenerujDokumenty._writeFileLOG("BŁĄD => Oddaj_Cennik [Ck] (_zerowe: " & _zerowe & ", ile_pokazac: " & ile_pokazac & ", _magazyny: " & _magazyny & ") " & vbNewLine & "BŁĄD: " & ex.Message, GenerujDokumenty._GarlaTo_WS_Optima)
        End Try

        'Czy jest Zdjecia ...
        Dim pom_Kolumny As String = _form.Session(_form.Session.SessionID.ToString & "Użytkownik_Kolumny")
        ' The "Zdjecia" session flag records whether the user's columns include Z_d. The
        ' photo-only filter below reads it.
        If InStr(pom_Kolumny, "Z_d") > 0 Then
            _form.Session(_form.Session.SessionID.ToString & "Zdjecia") = True
        Else
            _form.Session(_form.Session.SessionID.ToString & "Zdjecia") = False
        End If
        pom = pom.Replace("Z_d,", "")
        ' Z_d is removed from the select list in three spacing variants, because it is not a
        ' database column.
        pom_Lista_Kolumn = pom_Lista_Kolumn.Replace("Z_d as [Zdjęcie]  ,", "").Replace("Z_d as [Zdjęcie],", "").Replace("Z_d as [Zdjęcie] ,", "")
        ' Unless _zerowe is set, only products whose summed availability in the default warehouse
        ' is above 0 are kept. This filter always uses pom_id_mag_domyslny, not the requested
        ' warehouses.
        Dim pom_DOST As String = " ( ISNULL((SELECT sum(TwI_Dostepne) FROM dbo.JK_Dostepne_MAG_TWR(GETDATE()," & pom_id_mag_domyslny & ", Twr_TwrID) AS JK_Dostepne_TWR_1), 0) > 0 ) and "
        If _zerowe Then
            pom_DOST = ""
        End If

        'Utworzenie zapytania
        ' Every optional fragment ends with "and", so "Twr_NieAktywny = 0" always closes the
        ' chain.
        Dim pom_Twr As String = pom_Szukaj & IIf(pom_Szukaj.Trim <> "", " AND ", "") & pom_zapytanie_add & pom_DOST & " Twr_NieAktywny = 0 " & IIf(pom_Grupy.Trim <> "", " and ( (CDN.TwrGrupy.TwG_GIDTyp = 16) AND (CDN.TwrGrupy.TwG_GrOTyp = - 16) AND (CDN.TwrGrupy.TwG_GrONumer IN (" & pom_Grupy & ")) ) ", "") & IIf(pom_Producenci.Trim <> "", " AND (Twr_PrdID IN (" & pom_Producenci & ")) ", "") & IIf(pom_Dostawcy.Trim <> "", " AND (Twr_KntId IN (" & pom_Dostawcy & ")) ", "")
        ' When no sort column is stored, this is empty, and the direction is ignored.
        Dim pom_Sortowanie As String = (pom_SORT & " " & pom_SORT_Kierunek).Trim
        ' Session producer and supplier selections are put in front as further IN filters, on top
        ' of the ones built from the Tbl_ lists. These entries are parsed without removing quotes,
        ' so each must be plain digits.
        Dim pom_Producenci_Lista As ArrayList = _form.Session(_form.Session.SessionID.ToString & "Cennik_Producenci_Zaznaczone")
        If Not IsNothing(pom_Producenci_Lista) Then
            If pom_Producenci_Lista.Count > 0 Then
                Dim _Producenci_ As String = ""
                For Each row As String In _form.Session(_form.Session.SessionID.ToString & "Cennik_Producenci_Zaznaczone")
                    _Producenci_ = _Producenci_ & IIf(_Producenci_.Trim <> "", " , ", "") & Long.Parse(row.Trim).ToString
                Next
                If _Producenci_.Trim <> "" Then
                    pom_Twr = " (Twr_PrdID in (" & _Producenci_ & ")) and " & pom_Twr
                End If
            End If
        End If

        Dim pom_Dostawcy_Lista As ArrayList = _form.Session(_form.Session.SessionID.ToString & "Cennik_Dostawcy_Zaznaczone")
        If Not IsNothing(pom_Dostawcy_Lista) Then
            If pom_Dostawcy_Lista.Count > 0 Then
                Dim _Dostawcy_ As String = ""
                For Each row As String In _form.Session(_form.Session.SessionID.ToString & "Cennik_Dostawcy_Zaznaczone")
                    _Dostawcy_ = _Dostawcy_ & IIf(_Dostawcy_.Trim <> "", " , ", "") & Long.Parse(row.Trim).ToString
                Next
                If _Dostawcy_.Trim <> "" Then
                    pom_Twr = " (Twr_KntId in (" & _Dostawcy_ & ")) and " & pom_Twr
                End If
            End If
        End If

        Try
            ' ile_pokazac = 50 gives " top (50) " ahead of the column list, and -1 leaves the row
            ' count unlimited.
            Dim pom_top As String = IIf(ile_pokazac = -1, "", " top (" & ile_pokazac & ") ") & pom_Lista_Kolumn

            ' Photo-only mode needs all three session flags. The earlier conditions are bracketed
            ' so that the added EXISTS applies to all of them. A product qualifies if it has an
            ' attribute of the given photo attribute ID linked to binary data.
            If _form.Session(_form.Session.SessionID.ToString & "Zdjecia") = True And _form.Session(_form.Session.SessionID.ToString & "Cennik_Pokaz_Zdjecia") = True And _form.Session(_form.Session.SessionID.ToString & "Cennik_Pokaz_ZdjeciaTylko") = True Then
                pom_Twr = "(" & pom_Twr & ") and (exists(SELECT   CDN.TwrAtrybuty.TwA_TwrId FROM CDN.TwrAtrybuty INNER JOIN CDN.DaneBinarne ON CDN.TwrAtrybuty.TwA_DABID = CDN.DaneBinarne.DAB_DABID WHERE (CDN.TwrAtrybuty.TwA_DeAId = " & Optima_Kod_Atrybutu_FOTO_DeA_DeAId & ") AND (CDN.TwrAtrybuty.TwA_TwrId = twr_twrid)))"
            End If

            ' With a grid number, the list keeps only products that have a CDN.Rabaty row of type
            ' 13 for the current operator as subject type 1.
            If _NR_Grid.Trim <> "" Then
                pom_Twr = pom_Twr & " and (exists(SELECT Rab_Typ FROM CDN.Rabaty WHERE (Rab_Typ = 13) AND (Rab_TwrId = twr_twrid) AND (Rab_PodmiotTyp = 1) AND (Rab_PodmiotId = " & _form.Session(_form.Session.SessionID.ToString & "Użytkownik_Optima_OperatorID") & ") ))"
            End If

            ' The GROUP BY is appended to the condition text. pom still ends in a comma when
            ' non-empty, which joins it to the fixed Twr_TwGGIDNumer, twr_opis and Twr_TwrId
            ' columns.
            pom_Twr = pom_Twr & " GROUP BY  " & pom & "  CDN.Towary.Twr_TwGGIDNumer, twr_opis, CDN.Towary.Twr_TwrId"
            Dim pom_Towary2 As DataTable
            pom_Towary2 = Tabela_Select_local(pom_top, pom_Grupy_Optima, pom_Twr, pom_Sortowanie, "FIRMA")

            ' Replaces Ó and ó in the Nazwa, kod and pom_twr_opis columns. If the user's columns
            ' lack Nazwa or kod, Item throws, the error is logged, and Nothing is returned.
            ' AcceptChanges leaves the rows unmodified after the edit.
            For Each Wiersz As DataRow In pom_Towary2.Rows
                Wiersz.Item("Nazwa") = Wiersz.Item("Nazwa").ToString.Replace("Ó", "O").Replace("ó", "o")
                Wiersz.Item("kod") = Wiersz.Item("kod").ToString.Replace("Ó", "O").Replace("ó", "o")
                Wiersz.Item("pom_twr_opis") = Wiersz.Item("pom_twr_opis").ToString.Replace("Ó", "O").Replace("ó", "o")
                pom_Towary2.AcceptChanges()
            Next
            Return pom_Towary2

        Catch ex As Exception
            GenerujDokumenty._writeFileLOG("BŁĄD => Oddaj_Cennik [Rabaty] (_zerowe: " & _zerowe & ", ile_pokazac: " & ile_pokazac & ", _magazyny: " & _magazyny & ") " & vbNewLine & "BŁĄD: " & ex.Message, GenerujDokumenty._GarlaTo_WS_Optima)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Fills the "Panel_Zdjecia" + grid number panel of a row with every photo stored under
    ''' attribute DeA_DeAId for the product. A value of -1 or below, or a missing panel, leaves the
    ''' panel empty or untouched. Any exception is swallowed, so the panel may end up only partly
    ''' filled.
    ''' </summary>
    Public Sub Wczytaj_Zdjecie_Kafelek(ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs, ByVal ID_Towaru As Integer, ByVal DeA_DeAId As Integer, ByVal _Nr_Grid As String, ByVal _Wielkosc_Foto As Integer)
        Try
            Dim Kontrolka_Panel As Web.UI.WebControls.Panel = TryCast(e.Row.FindControl("Panel_Zdjecia" & _Nr_Grid), Web.UI.WebControls.Panel)
            If Not IsNothing(Kontrolka_Panel) Then
                Kontrolka_Panel.Controls.Clear()
                If DeA_DeAId > -1 Then
                    Dim pom_DAB As DataTable = Tabela_Select_local("DAB_DabID, DAB_NazwaPliku", "CDN.TwrAtrybuty INNER JOIN CDN.DaneBinarne ON CDN.TwrAtrybuty.TwA_DABID = CDN.DaneBinarne.DAB_DABID RIGHT OUTER JOIN CDN.Towary ON CDN.TwrAtrybuty.TwA_TwrId = CDN.Towary.Twr_TwrId", "(CDN.TwrAtrybuty.TwA_DeAId = " & DeA_DeAId & ") AND (CDN.Towary.Twr_TwrId = " & ID_Towaru & ") ", "", "FIRMA")

                    If pom_DAB.Rows.Count > 0 Then
                        Dim i As Integer = 0
                        For Each row As DataRow In pom_DAB.Rows
                            i = i + 1
                            Dim pom_foto As String = row("DAB_NazwaPliku")
                            If Not System.IO.File.Exists(My.Request.PhysicalApplicationPath + "Zdjecia\" + pom_foto + ".jpg") Then
                                Dim _Zdjecia As DataTable = Tabela_Select_local("DAB_Wartosc", "CDN.DaneBinarne", "DAB_DabID=" & row("DAB_DabID"), "", "FIRMA")
                                If _Zdjecia.Rows.Count > 0 Then
                                    Dim _foto_byte As Byte() = _Zdjecia.Rows(0)("DAB_Wartosc")
                                    Dim stream As New FileStream(My.Request.PhysicalApplicationPath + "Zdjecia\" + pom_foto + ".jpg", FileMode.Create)
                                    stream.Write(_foto_byte, 0, _foto_byte.Length)
                                    stream.Flush()
                                    stream.Close()
                                End If
                            End If
                            Dim pom_img_dodatkowa As New System.Web.UI.WebControls.Image
                            pom_img_dodatkowa.ID = "M_" & pom_foto
                            ' With several photos, each image takes 85% of the width to leave room
                            ' for the arrows. A single photo takes 100%, and both are capped at
                            ' _Wielkosc_Foto pixels.
                            pom_img_dodatkowa.Attributes.Add("style", "height:auto;  width:" & IIf(pom_DAB.Rows.Count > 1, 85, 100) & "%; max-width:" & _Wielkosc_Foto & "px;   ")
                            pom_img_dodatkowa.ImageUrl = "Zdjecia\" + pom_foto + ".jpg"
                            Kontrolka_Panel.Controls.Add(pom_img_dodatkowa)
                            ' The arrow goes after every photo except the last. For three photos
                            ' the order is image, arrow, image, arrow, image.
                            If pom_DAB.Rows.Count > 1 And i < pom_DAB.Rows.Count Then
                                Dim pom_img_strzalka As New System.Web.UI.WebControls.Image
                                pom_img_strzalka.ID = "S_" & pom_foto
                                pom_img_strzalka.Attributes.Add("style", "height:auto;  width:20px; max-width:20px;   ")
                                pom_img_strzalka.ImageUrl = "Resources\W_Prawo_szare.png"
                                Kontrolka_Panel.Controls.Add(pom_img_strzalka)
                            End If
                        Next
                        ' Horizontal scrolling is turned on only when there is more than one photo
                        ' to scroll through.
                        If pom_DAB.Rows.Count > 1 Then
                            Kontrolka_Panel.ScrollBars = Web.UI.WebControls.ScrollBars.Horizontal
                        Else
                            Kontrolka_Panel.ScrollBars = Web.UI.WebControls.ScrollBars.None
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds a ul list in the "Panel_Zdjecia" + grid number panel with one li per stored photo. It
    ''' uses the same file cache as Wczytaj_Zdjecie_Kafelek. Errors are swallowed.
    ''' </summary>
    Public Sub Wczytaj_Zdjecia(ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs, ByVal ID_Towaru As Integer, ByVal DeA_DeAId As Integer, ByVal _Nr_Grid As String)
        Try
            Dim Kontrolka_Panel As Web.UI.WebControls.Panel = TryCast(e.Row.FindControl("Panel_Zdjecia" & _Nr_Grid), Web.UI.WebControls.Panel)
            If Not IsNothing(Kontrolka_Panel) Then
                Kontrolka_Panel.Controls.Clear()

                If DeA_DeAId > -1 Then
                    Dim pom_DAB As DataTable = Tabela_Select_local("DAB_DabID, DAB_NazwaPliku", "CDN.TwrAtrybuty INNER JOIN CDN.DaneBinarne ON CDN.TwrAtrybuty.TwA_DABID = CDN.DaneBinarne.DAB_DABID RIGHT OUTER JOIN CDN.Towary ON CDN.TwrAtrybuty.TwA_TwrId = CDN.Towary.Twr_TwrId", "(CDN.TwrAtrybuty.TwA_DeAId = " & DeA_DeAId & ") AND (CDN.Towary.Twr_TwrId = " & ID_Towaru & ") ", "", "FIRMA")
                    If pom_DAB.Rows.Count > 0 Then
                        Dim items As New System.Web.UI.HtmlControls.HtmlGenericControl("ul")
                        items.Attributes.Add("class", "enlarge")

                        For Each row As DataRow In pom_DAB.Rows
                            Dim pom_foto As String = row("DAB_NazwaPliku")
                            If Not System.IO.File.Exists(My.Request.PhysicalApplicationPath + "Zdjecia\" + pom_foto + ".jpg") Then
                                Dim _Zdjecia As DataTable = Tabela_Select_local("DAB_Wartosc", "CDN.DaneBinarne", "DAB_DabID=" & row("DAB_DabID"), "", "FIRMA")
                                If _Zdjecia.Rows.Count > 0 Then
                                    Dim _foto_byte As Byte() = _Zdjecia.Rows(0)("DAB_Wartosc")
                                    Dim stream As New FileStream(My.Request.PhysicalApplicationPath + "Zdjecia\" + pom_foto + ".jpg", FileMode.Create)
                                    stream.Write(_foto_byte, 0, _foto_byte.Length)
                                    stream.Flush()
                                    stream.Close()
                                End If
                            End If

                            ' Each li holds a 40 px high thumbnail, with ID "M_" plus the file
                            ' name. It also holds a span with the same picture at its natural
                            ' size, with ID "L_" plus the file name. A file name that repeats in
                            ' one row would therefore give duplicate control IDs.
                            Dim items_i As New System.Web.UI.HtmlControls.HtmlGenericControl("li")

                            Dim pom_img_dodatkowa As New System.Web.UI.WebControls.Image
                            pom_img_dodatkowa.ID = "M_" & pom_foto
                            pom_img_dodatkowa.Height = 40
                            pom_img_dodatkowa.Attributes.Add("class", "enlarge")
                            pom_img_dodatkowa.ImageUrl = "Zdjecia\" + pom_foto + ".jpg"

                            items_i.Controls.Add(pom_img_dodatkowa)

                            Dim items_i_boczny As New System.Web.UI.WebControls.Image
                            items_i_boczny.ID = "L_" & pom_foto
                            items_i_boczny.ImageUrl = "Zdjecia\" + pom_foto + ".jpg"

                            Dim pom_sT As New System.Web.UI.HtmlControls.HtmlGenericControl("span")

                            pom_sT.Controls.Add(items_i_boczny)
                            items_i.Controls.Add(pom_sT)

                            items.Controls.Add(items_i)
                        Next
                        Kontrolka_Panel.Controls.Add(items)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Puts a description icon and a label with the product text into the "Panel_Opis" + grid
    ''' number panel. A blank description leaves the panel cleared, and errors are swallowed.
    ''' </summary>
    Public Sub Wczytaj_Opisy(ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs, ByVal ID_Towaru As Integer, ByVal pom_Twr_Opis As String, ByVal _Nr_Grid As String)
        Try
            Dim Kontrolka_Panel As Web.UI.WebControls.Panel = TryCast(e.Row.FindControl("Panel_Opis" & _Nr_Grid), Web.UI.WebControls.Panel)
            If Not IsNothing(Kontrolka_Panel) Then
                Kontrolka_Panel.Controls.Clear()

                ' An empty GridView cell arrives as "&nbsp;", so it is treated as no description.
                If pom_Twr_Opis.Trim <> "" And pom_Twr_Opis.Trim <> "&nbsp;" Then
                    Dim items As New System.Web.UI.HtmlControls.HtmlGenericControl("ul")
                    items.Attributes.Add("class", "enlarge")

                    Dim items_i As New System.Web.UI.HtmlControls.HtmlGenericControl("li")

                    Dim pom_img_dodatkowa As New System.Web.UI.WebControls.Image
                    pom_img_dodatkowa.ID = "M1_" & ID_Towaru
                    pom_img_dodatkowa.Height = 20
                    pom_img_dodatkowa.Attributes.Add("class", "enlarge")
                    pom_img_dodatkowa.ImageUrl = "DOKUMENT_NOWY_32X32.ico"

                    items_i.Controls.Add(pom_img_dodatkowa)

                    Dim pom_img_dodatkowa_label As New System.Web.UI.WebControls.Label
                    pom_img_dodatkowa_label.ID = "L_" & ID_Towaru
                    ' The description is placed in the label text as it is, between fixed markup
                    ' that adds 44 characters.
                    pom_img_dodatkowa_label.Text = "Opis towaru:<br /><br /></p>" & pom_Twr_Opis & "</p><br /><br />"
                    pom_img_dodatkowa_label.BackColor = Drawing.Color.WhiteSmoke
                    pom_img_dodatkowa_label.BorderWidth = 10
                    pom_img_dodatkowa_label.BorderColor = Drawing.Color.WhiteSmoke

                    ' Font and width depend on the full label length, including those 44
                    ' characters. A 400-character description gives 444, which means 12 pt at 200
                    ' px. A 1000-character description gives 1044, which means 11 pt at 300 px.
                    ' Anything over 1456 characters gets 10 pt at 400 px.
                    If pom_img_dodatkowa_label.Text.Length < 500 Then       'czcionka 12
                        pom_img_dodatkowa_label.Font.Size = 12
                        pom_img_dodatkowa_label.Width = 200
                    Else
                        If pom_img_dodatkowa_label.Text.Length > 1500 Then  'czcionka 10
                            pom_img_dodatkowa_label.Font.Size = 10
                            pom_img_dodatkowa_label.Width = 400
                        Else                                                'czcionka 11
                            pom_img_dodatkowa_label.Font.Size = 11
                            pom_img_dodatkowa_label.Width = 300
                        End If
                    End If

                    Dim pom_sT As New System.Web.UI.HtmlControls.HtmlGenericControl("span")
                    pom_sT.Attributes.Add("class", "enlarge")
                    pom_sT.Controls.Add(pom_img_dodatkowa_label)
                    items_i.Controls.Add(pom_sT)

                    items.Controls.Add(items_i)


                    Kontrolka_Panel.Controls.Add(items)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

End Module
