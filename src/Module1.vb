Imports System.Web
Imports System.Data.SqlClient


''' <summary>
''' Holds the shared SQL Server connections to three databases and the helpers that build and run
''' SQL text against them. Each helper picks its database by the key "WWW", "FIRMA" or "KNF".
''' Settings come from a cached copy of the WWW_RO_KNF table: Oddaj_KNF reads it, Zapisz_KNF writes
''' a value and reloads it, and the mail sender takes its SMTP values from it.
''' Ustal_PolaczeniaFirmowa opens the company connection, and on its first call it also sends a
''' usage line and runs the license check, which fills the _Licencja_* fields from registry values
''' or from a file fetched over FTP. The Ustal_* routines must run before any helper that reads the
''' connection fields, because even Tabela_Select_local reads the database name out of them.
''' </summary>
Module Module1

    ''' <summary>
    ''' Shared by every caller of this module. The insert and command helpers run directly on these
    ''' connections, and Tabela_Select_local reads the catalog name from their connection strings. A
    ''' field stays Nothing until its Ustal_* routine assigns it.
    ''' </summary>
    Public Connection_BazaWWW As SqlConnection
    Public Connection_BazaFirmowa As SqlConnection
    Public Connection_BazaKNF As SqlConnection

    Private conStr_BazaWWW As String = ""
    Private conStr_BazaFirmowa As String = ""
    Private conStr_BazaKNF As String = ""

    ''' <summary>
    ''' JK_Licencja_WWW sets this to True, so Ustal_PolaczeniaFirmowa sends the usage line and
    ''' checks the license only on its first call in the process.
    ''' </summary>
    Public _Czy_Wersja_Demo_sprawdzono As Boolean = False
    ''' <summary>
    ''' Declared as String but assigned the Boolean result of IIf in JK_Licencja_WWW, so it holds
    ''' the text "True" or "False".
    ''' </summary>
    Public _Czy_Wersja_Demo As String
    ''' <summary>
    ''' Filled by JK_Licencja_WWW. Each field starts as "", and JK_Licencja_WWW compares the date
    ''' field before it has set it.
    ''' </summary>
    Public _Licencja_Wersja_local As String = ""
    Public _Licencja_Wersja_Nr_local As String = ""
    Public _Licencja_Text_local As String = ""
    Public _Licencja_Data_local As String = ""
    Public _Licencja_NIP_local As String = ""
    Public _device_info As String = String.Empty

    ''' <summary>
    ''' Holds parameter/value rows. Oddaj_KNF needs it loaded first, and Zapisz_KNF replaces it
    ''' after each write.
    ''' </summary>
    Public pom__dt_KNF As DataTable = Nothing

    ''' <summary>
    ''' Keys the user has ticked in the price-list trees. ArrayList.IndexOf compares with Equals, so
    ''' PopulateTreeView only finds a group when it was stored as a String.
    ''' </summary>
    Public Tbl_Cennik_Grupy_Zaznaczone As New ArrayList
    Public Tbl_Cennik_Producenci_Zaznaczone As New ArrayList
    Public Tbl_Cennik_Producenci_Zaznaczone_Indeksy As New ArrayList
    Public Tbl_Cennik_Dostawcy_Zaznaczone As New ArrayList
    Public Tbl_Cennik_Dostawcy_Zaznaczone_Indeksy As New ArrayList

    Public pom_id_mag_domyslny As Integer = -1

    ''' <summary>
    ''' Boolean columns get a CheckBoxField and every other type gets a BoundField. Header, data
    ''' field and sort expression all use the column name. The new column is always appended, so the
    ''' return value is its index: a grid with 3 columns returns 3.
    ''' </summary>
    Function Dodaj_Column_Do_Grid_Kafelki(ByVal _Grid As System.Web.UI.WebControls.GridView, ByVal _col As System.Data.DataColumn) As Integer

        If _col.DataType.Name = "Boolean" Then
            Dim pp As New System.Web.UI.WebControls.CheckBoxField
            pp.HeaderText = _col.ColumnName
            pp.DataField = _col.ColumnName
            pp.SortExpression = _col.ColumnName
            _Grid.Columns.Add(pp)
        Else
            Dim pp As New System.Web.UI.WebControls.BoundField
            pp.HeaderText = _col.ColumnName
            pp.DataField = _col.ColumnName
            pp.SortExpression = _col.ColumnName
            _Grid.Columns.Add(pp)
        End If
        Return _Grid.Columns.Count - 1

    End Function

    ''' <summary>
    ''' Builds the tree recursively. Each row becomes a node whose Value is its TwG_GIDNumer. Rows
    ''' with parentId -1 go into tree.Nodes and the rest go under treeNode. Each row needs Nazwa and
    ''' TwG_GIDNumer columns. Child queries select "TwG_GIDNumer, " &amp; pom_nazwa and then read
    ''' row("Nazwa"), so pom_nazwa must produce a column named Nazwa. Only "GRUPY" sets check state
    ''' and builds children; other _co values add a flat list.
    ''' </summary>
    Public Sub PopulateTreeView(ByVal dtParent As DataTable, ByVal parentId As Integer, ByVal treeNode As System.Web.UI.WebControls.TreeNode, ByVal pom_nazwa As String, ByVal tree As System.Web.UI.WebControls.TreeView, ByVal _co As String)
        For Each row As DataRow In dtParent.Rows
            Dim child As New System.Web.UI.WebControls.TreeNode()
            child.Text = row("Nazwa")

            ' This Select compares _co exactly, but the later ones trim and upper-case it. So "
            ' grupy" builds the children but leaves every node unchecked.
            Select Case _co

                Case "GRUPY"
                    child.Checked = (Tbl_Cennik_Grupy_Zaznaczone.IndexOf(row("TwG_GIDNumer").ToString) > -1)

                Case "DOSTAWCY"

                Case "PRODUCENCI"


            End Select

            child.Value = row("TwG_GIDNumer").ToString
            ' A link that does nothing, so clicking a node neither navigates nor posts back.
            child.NavigateUrl = "javascript: void (0)"

            If parentId = -1 Then

                tree.Nodes.Add(child)

                Select Case _co.Trim.ToUpper
                    Case "GRUPY"
                        ' Selects the groups whose parent number equals this node's Value. That
                        ' Value becomes the next call's parentId, so recursion ends at a level
                        ' whose query returns no rows.
                        PopulateTreeView(Tabela_Select_local("TwG_GIDNumer, " & pom_nazwa, "cdn.TwrGrupy", "((TwG_GidTyp=-16 and TwG_GrOTyp=-16 ) or TwG_GrONumer=-1 ) and TwG_GrONumer = " & child.Value, "TwG_GrONumer, TwG_GIDNumer", "Firma"), Integer.Parse(child.Value), child, pom_nazwa, tree, _co)

                    Case "DOSTAWCY"

                    Case "PRODUCENCI"
                End Select

            Else
                ' Below the top level the child goes under the node passed in, and the same query
                ' descends one more level.
                treeNode.ChildNodes.Add(child)

                Select Case _co.Trim.ToUpper
                    Case "GRUPY"
                        PopulateTreeView(Tabela_Select_local("TwG_GIDNumer, " & pom_nazwa, "cdn.TwrGrupy", "((TwG_GidTyp=-16 and TwG_GrOTyp=-16 ) or TwG_GrONumer=-1 ) and TwG_GrONumer = " & child.Value, "TwG_GrONumer, TwG_GIDNumer", "Firma"), Integer.Parse(child.Value), child, pom_nazwa, tree, _co)

                    Case "DOSTAWCY"

                    Case "PRODUCENCI"

                End Select

            End If


        Next
    End Sub

    ''' <summary>
    ''' DataTable.Select with the parameter quoted inside the filter expression. Returns the value
    ''' of the first matching row, or "" when no row matches.
    ''' </summary>
    Public Function Oddaj_KNF(ByVal _Par As String) As String
        Dim ROW As DataRow() = pom__dt_KNF.Select("WWW_RO_KNF_Parametr = '" & _Par & "'")
        If ROW.Length > 0 Then
            Return ROW(0)("WWW_RO_KNF_Wartosc")
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Updates first and inserts only when the update touched no row; both paths double single
    ''' quotes. If several rows share the parameter, the update changes all of them and returns
    ''' their count, so no insert runs. With _odswiez True the cache is reloaded, so Oddaj_KNF sees
    ''' the new value.
    ''' </summary>
    Public Sub Zapisz_KNF(ByVal _Par As String, ByVal _Value As String, Optional ByVal _odswiez As Boolean = True)

        ' The update gives -1 when it fails and the insert gives 0; a failed save throws.
        Dim _Zapisano As Integer = Tabela_WykonajPolecenie_local("update WWW_RO_KNF set WWW_RO_KNF_Wartosc = '" & Replace(_Value, "'", "''") & "' where WWW_RO_KNF_Parametr = '" & Replace(_Par, "'", "''") & "'", "WWW")
        ' Zero rows updated means the parameter is new. The insert returns the new WWW_RO_KNF_ID,
        ' for example 42, and that positive value passes the check below.
        If _Zapisano = 0 Then
            'Insert
            _Zapisano = Tabela_Insert_local("Insert into WWW_RO_KNF (WWW_RO_KNF_Parametr, WWW_RO_KNF_Wartosc) VALUES ('" & Replace(_Par, "'", "''") & "' , '" & Replace(_Value, "'", "''") & "' )", "WWW_RO_KNF_ID", "WWW_RO_KNF", "WWW")
            'NIE MA
        End If
        If _Zapisano <= 0 Then Throw New Exception("BŁĄD => Zapisz_KNF (" & _Par & ")")

        ' A failed read keeps the settings read before.
        If _odswiez Then
            ' The If operator keeps the old table only when the select returns Nothing. An empty
            ' result table still replaces the cache.
            pom__dt_KNF = If(Tabela_Select_local("*", "WWW_RO_KNF", "", "", "WWW"), pom__dt_KNF)
        End If


    End Sub

    ''' <summary>
    ''' Builds a plain-text ISO-8859-2 message and sends it synchronously through an SmtpClient set
    ''' from the KNF cache. Any exception, including a malformed address or a missing attachment
    ''' file, is logged and returns False.
    ''' </summary>
    Function JK_Wyslij_PoczteSMTP_local(ByVal _Od As String, ByVal _Do As String, ByVal _Dw As String, ByVal _Temat As String, ByVal _Wiadomosc As String, ByVal _SendAsync As Boolean, Optional ByVal _Lista_Zalacznikow As ArrayList = Nothing) As Boolean

        Try

            Dim eMailMessage As New System.Net.Mail.MailMessage

            eMailMessage.From = New System.Net.Mail.MailAddress(_Od)

            If _Do.Trim.Length > 0 Then
                ' Splits on ";" without trimming. An empty piece, such as the one after a trailing
                ' ";", makes MailAddress throw, and the whole send returns False.
                For Each pom_Do As String In _Do.Split(";")
                    eMailMessage.To.Add(New System.Net.Mail.MailAddress(pom_Do))
                Next
            End If

            If _Dw.Trim.Length > 0 Then
                For Each pom_dw As String In _Dw.Split(";")
                    eMailMessage.CC.Add(New System.Net.Mail.MailAddress(pom_dw))
                Next
            End If

            eMailMessage.Subject = _Temat

            If Not IsNothing(_Lista_Zalacznikow) Then
                ' Each entry is a file path, and the file is opened as an attachment.
                For Each pom_att As String In _Lista_Zalacznikow
                    eMailMessage.Attachments.Add(New System.Net.Mail.Attachment(pom_att))
                Next
            End If

            eMailMessage.Body = _Wiadomosc

            eMailMessage.IsBodyHtml = False

            eMailMessage.BodyEncoding = System.Text.Encoding.GetEncoding("iso-8859-2")

            Dim stmpClient As New System.Net.Mail.SmtpClient

            stmpClient.Host = Oddaj_KNF("_smtp_client_Host")
            stmpClient.Credentials = New System.Net.NetworkCredential(Oddaj_KNF("_smtp_client_Credentials_User"), Oddaj_KNF("_smtp_client_Credentials_Pass"))

            stmpClient.EnableSsl = False
            ' The stored port text is converted to Integer implicitly. An empty or non-numeric
            ' value throws here and ends in the Catch.
            stmpClient.Port = Oddaj_KNF("_smtp_client_Port")

            stmpClient.TargetName = Oddaj_KNF("_smtp_client_TargetName")

            stmpClient.Send(eMailMessage)

            Return True
        Catch ex As Exception
            GenerujDokumenty._writeFileLOG("BŁĄD => JK_Wyslij_PoczteSMTP_local (" & ex.Message & ")", GenerujDokumenty._GarlaTo_WS_Optima)
            Return False
        End Try
    End Function

    Public Sub Ustal_PolaczeniaWWW()
        Try

            ' Server, user, password and the integrated-security switch come from My.Settings.
            ' Only the catalog differs between the three Ustal_* routines.
            conStr_BazaWWW = "Data Source=" & My.Settings._Serwer &
                                ";Initial Catalog=" & My.Settings._Serwer_BazaWWW & ";" &
                                IIf(My.Settings._Serwer_Integrated_Security, "Integrated Security=True", "user id=" & My.Settings._Serwer_User & ";password=" & My.Settings._Serwer_Haslo).ToString

            ' Opened before it is shared, so no other request gets a connection that is still opening.
            Dim _Polaczenie As New SqlConnection(conStr_BazaWWW)
            _Polaczenie.Open()
            Connection_BazaWWW = _Polaczenie

        Catch ex As Exception
            GenerujDokumenty._writeFileLOG("BŁĄD => Ustal_PolaczeniaWWW (" & ex.Message & ")", GenerujDokumenty._GarlaTo_WS_Optima)
        End Try


    End Sub

    ''' <summary>
    ''' Returns True only when the license version, trimmed and upper-cased, is "DEMO". Returns
    ''' False otherwise and on any exception.
    ''' </summary>
    Public Function Ustal_PolaczeniaFirmowa() As Boolean
        Ustal_PolaczeniaFirmowa = False
        Try

            conStr_BazaFirmowa = "Data Source=" & My.Settings._Serwer &
                                ";Initial Catalog=" & My.Settings._Serwer_BazaFirmowa & ";" &
                                IIf(My.Settings._Serwer_Integrated_Security, "Integrated Security=True", "user id=" & My.Settings._Serwer_User & ";password=" & My.Settings._Serwer_Haslo).ToString

            Connection_BazaFirmowa = New SqlConnection(conStr_BazaFirmowa)
            Connection_BazaFirmowa.Open()

            ' This order matters. The upload and the license check both read CDN.Firma through
            ' Tabela_Select_local with "FIRMA", which takes its catalog from
            ' Connection_BazaFirmowa, so that field must be assigned first.
            If Not _Czy_Wersja_Demo_sprawdzono Then
                JK_UploadFile_WWW("JK_WWW_Rezerwacje", My.Computer, My.User)
                JK_Licencja_WWW()
            End If
            Ustal_PolaczeniaFirmowa = IIf(_Licencja_Wersja_local.Trim.ToUpper = "DEMO", True, False)


        Catch ex As Exception
            GenerujDokumenty._writeFileLOG("BŁĄD => Ustal_PolaczeniaFirmowa (" & ex.Message & ")", GenerujDokumenty._GarlaTo_WS_Optima)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as Ustal_PolaczeniaWWW. The field changes only after Open succeeds, so a
    ''' failure keeps any earlier connection.
    ''' </summary>
    Public Sub Ustal_PolaczeniaKNF()
        Try

            conStr_BazaKNF = "Data Source=" & My.Settings._Serwer &
                                ";Initial Catalog=" & My.Settings._Serwer_Baza_KNF & ";" &
                                IIf(My.Settings._Serwer_Integrated_Security, "Integrated Security=True", "user id=" & My.Settings._Serwer_User & ";password=" & My.Settings._Serwer_Haslo).ToString

            Dim _Polaczenie As New SqlConnection(conStr_BazaKNF)
            _Polaczenie.Open()
            Connection_BazaKNF = _Polaczenie

        Catch ex As Exception
            GenerujDokumenty._writeFileLOG("BŁĄD => Ustal_PolaczeniaKNF (" & ex.Message & ")", GenerujDokumenty._GarlaTo_WS_Optima)
        End Try


    End Sub

    ''' <summary>
    ''' Builds the SELECT text and leaves out FROM, WHERE or ORDER BY when that argument is blank.
    ''' For example ("*", "WWW_RO_KNF", "", "", "WWW") gives "SELECT * FROM WWW_RO_KNF". Runs on its
    ''' own connection inside Using and takes no lock on the shared ones. Returns the filled table,
    ''' or Nothing after logging the SQL text and the error.
    ''' </summary>
    Public Function Tabela_Select_local(ByVal _select As String, ByVal _from As String, ByVal _filtr As String, ByVal _sortuj As String, ByVal _Connection_Baza As String) As DataTable

        Tabela_Select_local = Nothing

        Dim pom_tekst As String = "SELECT " & _select.Trim &
                                    IIf(_from.Trim <> "", " FROM " & _from.Trim, "").ToString &
                                    IIf(_filtr.Trim <> "", " WHERE " & _filtr.Trim, "").ToString &
                                    IIf(_sortuj.Trim <> "", " order by " & _sortuj.Trim, "").ToString

        Try
            Dim _tabela As New DataTable
            Dim pom_conStr_BazaWWW As String = ""
            Dim _baza_DB = ""

            Select Case _Connection_Baza.ToUpper
                Case "WWW"
                    ' The catalog is the text after "Initial Catalog=" up to the next ";". For
                    ' "Data Source=S;Initial Catalog=DbX;Integrated Security=True" it is "DbX".
                    ' Server and credentials come from My.Settings at call time. A key outside the
                    ' three cases leaves the connection string empty, so Open throws and the
                    ' function returns Nothing.
                    _baza_DB = Mid(Connection_BazaWWW.ConnectionString, InStr(Connection_BazaWWW.ConnectionString, "Initial Catalog=")).Replace("Initial Catalog=", "").Split(";")(0)

                    pom_conStr_BazaWWW = "Data Source=" & My.Settings._Serwer &
                                ";Initial Catalog=" & _baza_DB & ";" &
                                IIf(My.Settings._Serwer_Integrated_Security, "Integrated Security=True", "user id=" & My.Settings._Serwer_User & ";password=" & My.Settings._Serwer_Haslo).ToString
                Case "FIRMA"
                    _baza_DB = Mid(Connection_BazaFirmowa.ConnectionString, InStr(Connection_BazaFirmowa.ConnectionString, "Initial Catalog=")).Replace("Initial Catalog=", "").Split(";")(0)

                    pom_conStr_BazaWWW = "Data Source=" & My.Settings._Serwer &
                                ";Initial Catalog=" & _baza_DB & ";" &
                                IIf(My.Settings._Serwer_Integrated_Security, "Integrated Security=True", "user id=" & My.Settings._Serwer_User & ";password=" & My.Settings._Serwer_Haslo).ToString

                Case "KNF"
                    _baza_DB = Mid(Connection_BazaKNF.ConnectionString, InStr(Connection_BazaKNF.ConnectionString, "Initial Catalog=")).Replace("Initial Catalog=", "").Split(";")(0)

                    pom_conStr_BazaWWW = "Data Source=" & My.Settings._Serwer &
                                ";Initial Catalog=" & _baza_DB & ";" &
                                IIf(My.Settings._Serwer_Integrated_Security, "Integrated Security=True", "user id=" & My.Settings._Serwer_User & ";password=" & My.Settings._Serwer_Haslo).ToString

            End Select

            Using cnn As New SqlClient.SqlConnection(pom_conStr_BazaWWW)
                cnn.Open()
                Dim sda As New SqlClient.SqlDataAdapter
                sda.SelectCommand = New SqlClient.SqlCommand(pom_tekst, cnn)
                sda.Fill(_tabela)
                cnn.Close()

            End Using

            Return _tabela

        Catch ex As Exception
            Tabela_Select_local = Nothing
            GenerujDokumenty._writeFileLOG("BŁĄD => Tabela_Select_local (" & pom_tekst & ")", GenerujDokumenty._GarlaTo_WS_Optima)
            GenerujDokumenty._writeFileLOG("BŁĄD => Tabela_Select_local (" & ex.Message & ")", GenerujDokumenty._GarlaTo_WS_Optima)
        End Try

    End Function

    Public Function Tabela_Insert_local(ByVal TekstPolecenia As String, ByVal _oddaj As String, ByVal _tabela As String, ByVal _Connection_Baza As String) As Integer
        Tabela_Insert_local = 0
        Try

            ' Appends a select of the key column where it equals @@IDENTITY, the last identity
            ' value generated in this session. ExecuteScalar then returns the new row's ID. When
            ' no row matches, ExecuteScalar gives Nothing, which becomes 0.
            TekstPolecenia += " ; SELECT " & _oddaj & " FROM " & _tabela & " WHERE " & _oddaj & " = @@IDENTITY"

            Dim Comm As New SqlClient.SqlCommand
            ' An unknown key leaves Comm without a connection. SyncLock on Nothing then throws,
            ' and the function returns 0.
            Select Case _Connection_Baza.ToUpper
                Case "WWW"
                    Comm = New SqlCommand(TekstPolecenia, Connection_BazaWWW)

                Case "FIRMA"
                    Comm = New SqlCommand(TekstPolecenia, Connection_BazaFirmowa)

                Case "KNF"
                    Comm = New SqlCommand(TekstPolecenia, Connection_BazaKNF)

            End Select

            ' The connections are module-wide: one command at a time on each.
            SyncLock Comm.Connection
                Tabela_Insert_local = Comm.ExecuteScalar
            End SyncLock

        Catch ex As Exception
            GenerujDokumenty._writeFileLOG("BŁĄD => Tabela_Insert (" & ex.Message & ")", GenerujDokumenty._GarlaTo_WS_Optima)
        End Try


    End Function

    ''' <summary>
    ''' Returns the row count from ExecuteNonQuery, or -1 after any exception, including an unknown
    ''' key. ExecuteNonQuery itself also returns -1 for statements that are not INSERT, UPDATE or
    ''' DELETE, so Zapisz_KNF treats such text as failed.
    ''' </summary>
    Public Function Tabela_WykonajPolecenie_local(ByVal TekstPolecenia As String, ByVal _Connection_Baza As String) As Integer

        Try

            Dim Comm As SqlClient.SqlCommand

            Comm = New SqlCommand
            Select Case _Connection_Baza.ToUpper
                Case "WWW"
                    Comm = New SqlCommand(TekstPolecenia, Connection_BazaWWW)

                Case "FIRMA"
                    Comm = New SqlCommand(TekstPolecenia, Connection_BazaFirmowa)

                Case "KNF"
                    Comm = New SqlCommand(TekstPolecenia, Connection_BazaKNF)

            End Select

            SyncLock Comm.Connection
                Return Comm.ExecuteNonQuery
            End SyncLock

        Catch ex As Exception
            Tabela_WykonajPolecenie_local = -1
            GenerujDokumenty._writeFileLOG("BŁĄD => Tabela_WykonajPolecenie (" & ex.Message & ")", GenerujDokumenty._GarlaTo_WS_Optima)
        End Try



    End Function

    ''' <summary>
    ''' Fills a DataTable from any query text on the shared connection, under the same lock as the
    ''' other helpers. No return type is declared, so it returns Object: the table, or Nothing after
    ''' an error.
    ''' </summary>
    Public Function Tabela_WykonajPolecenie1(ByVal TekstPolecenia As String, ByVal _Connection_Baza As String)

        Tabela_WykonajPolecenie1 = Nothing

        Try

            Dim Comm As SqlClient.SqlDataAdapter

            Comm = New SqlClient.SqlDataAdapter
            Select Case _Connection_Baza.ToUpper
                Case "WWW"
                    Comm = New SqlClient.SqlDataAdapter(TekstPolecenia, Connection_BazaWWW)

                Case "FIRMA"
                    Comm = New SqlClient.SqlDataAdapter(TekstPolecenia, Connection_BazaFirmowa)

                Case "KNF"
                    Comm = New SqlClient.SqlDataAdapter(TekstPolecenia, Connection_BazaKNF)

            End Select

            Dim _wynik As New DataTable

            SyncLock Comm.SelectCommand.Connection
                Comm.Fill(_wynik)
            End SyncLock

            Return _wynik
        Catch ex As Exception
            GenerujDokumenty._writeFileLOG("BŁĄD => Tabela_WykonajPolecenie (" & ex.Message & ")", GenerujDokumenty._GarlaTo_WS_Optima)
        End Try

    End Function

    ''' <summary>
    ''' Fills the _Licencja_* fields and the demo flags. It downloads a fresh license file when the
    ''' Parametry3 marker is missing, Parametry1 is missing or more than 7 days old, the date field
    ''' is before today, Parametry is missing, or the stored license date has passed. Otherwise it
    ''' parses the cached Parametry value. If downloading fails, it falls back to the cached value,
    ''' or to DEMO when there is none.
    ''' </summary>
    Public Sub JK_Licencja_WWW()

        ' Without the marker, all three registry values are removed, so Parametry1 is missing
        ' below and a download is forced.
        If Not JK_Rejestry.Rejestr_Czy_jest("Parametry3") Then
            JK_Rejestry.Rejestr_Usun("Parametry")
            JK_Rejestry.Rejestr_Usun("Parametry1")
            JK_Rejestry.Rejestr_Usun("Parametry2")
        End If

        Dim _czy_trzeba_pobrac_licencje As Boolean = False

        If JK_Rejestry.Rejestr_Czy_jest("Parametry1") Then
            'na podstawie JK_Rejestry.Rejestr_Odczytaj("Parametry1")
            '(co 7 dni pobieranie uaktualnie info o wersji z serwera WWW)
            Dim _czy_przeterminowane As Boolean = (_Licencja_Data_local.Trim < Format(Now.Date, "yyyy-MM-dd"))

            ' Parametry1 holds the time of the last download, stored through JK_Kr. Its first 10
            ' characters are parsed as a date.
            If CDate(Mid(JK_Kr(JK_Rejestry.Rejestr_Odczytaj("Parametry1"), False, "DLL"), 1, 10)).AddDays(7) < Now _
            Or _czy_przeterminowane Then
                _czy_trzeba_pobrac_licencje = True
            Else
                If Not JK_Rejestry.Rejestr_Czy_jest("Parametry") Then
                    _czy_trzeba_pobrac_licencje = True
                Else
                    Dim pom As String = JK_Kr(JK_Rejestry.Rejestr_Odczytaj("Parametry"), False, "DLL")

                    ' Layout is version;text followed by 11 date characters. For a 30-character
                    ' value with ";" at position 6: version is characters 1–5, text is 7–19 (24
                    ' remaining minus 11), and date is 20–30. The version number is read after the
                    ' first space in the version text.
                    If InStr(pom, ";") <> 0 Then
                        _Licencja_Wersja_local = Mid(pom, 1, InStr(pom, ";") - 1)
                        _Licencja_Wersja_Nr_local = CInt(Mid(_Licencja_Wersja_local, InStr(_Licencja_Wersja_local, " ") + 1))
                        _Licencja_Text_local = Mid(pom, InStr(pom, ";") + 1, Len(Mid(pom, InStr(pom, ";") + 1)) - 11)
                    Else
                        _Licencja_Wersja_local = "STANDARD"
                        _Licencja_Wersja_Nr_local = 0
                        _Licencja_Text_local = Mid(pom, 1, Len(pom) - 11)
                    End If

                    _Licencja_Data_local = Mid(pom, Len(pom) - 10)
                    If _Licencja_Data_local.Trim < Format(Now.Date, "yyyy-MM-dd") Then _Licencja_Text_local = "Licencja wygasła!"

                    Try
                        ' A date text that CDate cannot parse lands in the Catch and also forces a
                        ' download.
                        If CDate(_Licencja_Data_local) < Now Then _czy_trzeba_pobrac_licencje = True
                    Catch ex As Exception
                        _czy_trzeba_pobrac_licencje = True
                    End Try
                End If
            End If
        Else
            _czy_trzeba_pobrac_licencje = True
        End If

        If _czy_trzeba_pobrac_licencje Then
            Try

                Dim _Nip_dla_FTP As String = ""
                Dim _dt_NIP As DataTable = Nothing

                ' Ordered by Fir_Numer, so row 0 is Fir_Numer 1101 when that row exists. Its
                ' value, with spaces and hyphens removed, names the file to fetch.
                _dt_NIP = Tabela_Select_local("Fir_Wartosc", "CDN.Firma", "Fir_Numer=1101 or Fir_Numer=1156 or Fir_Numer=1157", "Fir_Numer", "FIRMA")
                If Not IsNothing(_dt_NIP) Then
                    If _dt_NIP.Rows.Count > 0 Then
                        _Nip_dla_FTP += Replace(Replace(_dt_NIP.Rows(0)("Fir_Wartosc"), "-", ""), " ", "")

                        _Licencja_NIP_local = _dt_NIP.Rows(0)("Fir_Wartosc").ToString.Replace(" ", "").Replace("-", "")
                    Else

                    End If
                End If
                Try
                    Dim _source As String
                    Dim reader As System.IO.StreamReader
                    Dim ftpReq As System.Net.FtpWebRequest
                    Dim ftpResp As System.Net.FtpWebResponse
                    Dim respStream As System.IO.Stream

                    ' The file name starts with the cleaned company number. With no company row
                    ' the name begins with "_". Timeout is 2000 ms.
                    ftpReq = System.Net.HttpWebRequest.Create(New Uri("ftp://ftp1.vendor.example/" & _Nip_dla_FTP & "_JK_WWW_Rezerwacje.txt"))
                    ftpReq.Method = System.Net.WebRequestMethods.Ftp.DownloadFile
                    ftpReq.Timeout = 2000
                    ftpReq.Credentials = New System.Net.NetworkCredential("<FTP_USER>", "<FTP_PASSWORD>")
                    ftpResp = CType(ftpReq.GetResponse, System.Net.FtpWebResponse)
                    respStream = ftpResp.GetResponseStream
                    reader = New System.IO.StreamReader(respStream)

                    ' Stores the downloaded text and the current time through JK_Kr, then reads
                    ' back and decodes what was stored. Parsing therefore works on the same text
                    ' that later calls will read from the registry.
                    JK_Rejestry.Rejestr_Zapisz("Parametry", JK_Kr(reader.ReadToEnd, True, "DLL"))
                    JK_Rejestry.Rejestr_Zapisz("Parametry1", JK_Kr(Now.ToString, True, "DLL"))

                    _source = JK_Kr(JK_Rejestry.Rejestr_Odczytaj("Parametry"), False, "DLL")

                    If InStr(_source, ";") <> 0 Then
                        _Licencja_Wersja_local = Mid(_source, 1, InStr(_source, ";") - 1)
                        _Licencja_Wersja_Nr_local = CInt(Mid(_Licencja_Wersja_local, InStr(_Licencja_Wersja_local, " ") + 1))
                        _Licencja_Text_local = Mid(_source, InStr(_source, ";") + 1, Len(Mid(_source, InStr(_source, ";") + 1)) - 11)
                    Else
                        _Licencja_Wersja_local = "STANDARD"
                        _Licencja_Wersja_Nr_local = 0
                        _Licencja_Text_local = Mid(_source, 1, Len(_source) - 11)
                    End If

                    _Licencja_Data_local = Mid(_source, Len(_source) - 10)
                    If _Licencja_Data_local.Trim < Format(Now.Date, "yyyy-MM-dd") Then _Licencja_Text_local = "Licencja wygasła!"

                    reader.Close()
                    ftpResp.Close()

                Catch

                    Dim _source As String
                    Dim reader As System.IO.StreamReader
                    Dim ftpReq As System.Net.FtpWebRequest
                    Dim ftpResp As System.Net.FtpWebResponse
                    Dim respStream As System.IO.Stream

                    ' Reached on any failure with the first server, including the timeout, and
                    ' repeats the same steps against the second server. A failure here goes to the
                    ' outer Catch.
                    ftpReq = System.Net.HttpWebRequest.Create(New Uri("ftp://ftp2.vendor.example/" & _Nip_dla_FTP & "_JK_WWW_Rezerwacje.txt"))
                    ftpReq.Method = System.Net.WebRequestMethods.Ftp.DownloadFile
                    ftpReq.Timeout = 2000
                    ftpReq.Credentials = New System.Net.NetworkCredential("<FTP_USER>", "<FTP_PASSWORD>")
                    ftpResp = CType(ftpReq.GetResponse, System.Net.FtpWebResponse)
                    respStream = ftpResp.GetResponseStream
                    reader = New System.IO.StreamReader(respStream)

                    JK_Rejestry.Rejestr_Zapisz("Parametry", JK_Kr(reader.ReadToEnd, True, "DLL"))
                    JK_Rejestry.Rejestr_Zapisz("Parametry1", JK_Kr(Now.ToString, True, "DLL"))

                    _source = JK_Kr(JK_Rejestry.Rejestr_Odczytaj("Parametry"), False, "DLL")

                    If InStr(_source, ";") <> 0 Then
                        _Licencja_Wersja_local = Mid(_source, 1, InStr(_source, ";") - 1)
                        _Licencja_Wersja_Nr_local = CInt(Mid(_Licencja_Wersja_local, InStr(_Licencja_Wersja_local, " ") + 1))
                        _Licencja_Text_local = Mid(_source, InStr(_source, ";") + 1, Len(Mid(_source, InStr(_source, ";") + 1)) - 11)
                    Else
                        _Licencja_Wersja_local = "STANDARD"
                        _Licencja_Wersja_Nr_local = 0
                        _Licencja_Text_local = Mid(_source, 1, Len(_source) - 11)
                    End If

                    _Licencja_Data_local = Mid(_source, Len(_source) - 10)
                    If _Licencja_Data_local.Trim < Format(Now.Date, "yyyy-MM-dd") Then _Licencja_Text_local = "Licencja wygasła!"

                    reader.Close()
                    ftpResp.Close()

                End Try

            Catch ex As Exception

                ' Neither server answered. With no cached license the version, date and text
                ' become the DEMO values.
                If Not JK_Rejestry.Rejestr_Czy_jest("Parametry") Then
                    _Licencja_Wersja_local = "DEMO"
                    _Licencja_Wersja_Nr_local = 0
                    _Licencja_Text_local = "Wersja NIE jest zarejestrowana !"
                    _Licencja_Data_local = "DEMO"
                Else

                    Dim pom As String = JK_Kr(JK_Rejestry.Rejestr_Odczytaj("Parametry"), False, "DLL")

                    If InStr(pom, ";") <> 0 Then
                        _Licencja_Wersja_local = Mid(pom, 1, InStr(pom, ";") - 1)
                        _Licencja_Wersja_Nr_local = CInt(Mid(_Licencja_Wersja_local, InStr(_Licencja_Wersja_local, " ") + 1))
                        _Licencja_Text_local = Mid(pom, InStr(pom, ";") + 1, Len(Mid(pom, InStr(pom, ";") + 1)) - 11)
                    Else
                        _Licencja_Wersja_local = "STANDARD"
                        _Licencja_Wersja_Nr_local = 0
                        _Licencja_Text_local = Mid(pom, 1, Len(pom) - 11)
                    End If

                    ' In this branch the date is not compared with today, so the text keeps the
                    ' value stored in the registry.
                    _Licencja_Data_local = Mid(pom, Len(pom) - 10)
                End If

            End Try

        End If

        ' Written without JK_Kr, as the marker the next call checks at its start.
        JK_Rejestry.Rejestr_Zapisz("Parametry3", Now.ToString)

        _Czy_Wersja_Demo_sprawdzono = True
        ' Case-sensitive comparison without trimming, unlike Ustal_PolaczeniaFirmowa, which trims
        ' and upper-cases.
        _Czy_Wersja_Demo = IIf(_Licencja_Wersja_local = "DEMO", True, False)
    End Sub

    ''' <summary>
    ''' Builds one ";"-separated line: application name, assembly version, computer name, OS name,
    ''' user name, timestamp, then the company rows. Sends it as a .log file named
    ''' application_version_timestamp to the first FTP server, and to the second if the first fails.
    ''' Every error is swallowed. The parameters are untyped and late bound: _My_Computer needs Name
    ''' and Info.OSFullName, and _My_User needs Name.
    ''' </summary>
    Public Sub JK_UploadFile_WWW(ByVal _My_Application, ByVal _My_Computer, ByVal _My_User)

        Dim s_ As String
        Try
            Dim _tekst_upload As String = ""

            _tekst_upload = ""
            _tekst_upload += _My_Application.Trim & ";"
            _tekst_upload += System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString & ";"
            _tekst_upload += _My_Computer.Name.ToString.Trim & ";"
            _tekst_upload += _My_Computer.Info.OSFullName.ToString.Trim & ";"
            _tekst_upload += _My_User.Name.Trim & ";"
            _tekst_upload += Format(Now(), "yyyy-MM-dd HH:mm:ss") & ";"

            Dim dt_NIP As DataTable = Nothing
            dt_NIP = Tabela_Select_local("Fir_Wartosc", "CDN.Firma", "Fir_Numer=1101 or Fir_Numer=1156 or Fir_Numer=1157", "Fir_Numer", "FIRMA")
            If Not IsNothing(dt_NIP) Then
                If dt_NIP.Rows.Count > 0 Then
                    ' Reads rows 0, 1 and 2. With fewer than three company rows, Rows(1) throws
                    ' and the outer Catch skips the upload entirely.
                    _tekst_upload += dt_NIP.Rows(0)("Fir_Wartosc") & ";"
                    _Licencja_NIP_local = dt_NIP.Rows(0)("Fir_Wartosc").ToString
                    _Licencja_NIP_local = _Licencja_NIP_local.Replace(" ", "").Replace("-", "")
                    ' The second and third rows are joined with a space.
                    _tekst_upload += (dt_NIP.Rows(1)("Fir_Wartosc").ToString.Trim & " " & dt_NIP.Rows(2)("Fir_Wartosc")).Trim & ";"
                    'nazwa
                End If
            End If

            Dim _Nazwa_Dla_FTP As String = ""
            _Nazwa_Dla_FTP = ""
            _Nazwa_Dla_FTP += _My_Application.Trim & "_"
            _Nazwa_Dla_FTP += System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString & "_"
            _Nazwa_Dla_FTP += Format(Now(), "yyyy-MM-dd_HH.mm.ss")

            Dim ftpRequest As System.Net.FtpWebRequest
            Dim Stream As System.IO.Stream
            Dim Section() As Byte

            Try

                ftpRequest = System.Net.HttpWebRequest.Create(New Uri("ftp://ftp1.vendor.example/" & _Nazwa_Dla_FTP & ".log"))
                ftpRequest.Credentials = New System.Net.NetworkCredential("<FTP_UPLOAD_USER>", "<FTP_PASSWORD>")
                ftpRequest.KeepAlive = True
                ftpRequest.Timeout = 2000
                ftpRequest.Method = "STOR"
                ftpRequest.UseBinary = False
                ftpRequest.ContentLength = _tekst_upload.Length

                ' One byte per character, taken from Asc, so the byte count equals
                ' _tekst_upload.Length, the value given to ContentLength. A code that does not fit
                ' in a Byte throws here and moves on to the second server.
                ReDim Section(_tekst_upload.Length - 1)
                For i As Integer = 1 To _tekst_upload.Length
                    Section(i - 1) = Asc(Mid(_tekst_upload, i, 1))
                Next

                Stream = ftpRequest.GetRequestStream

                Stream.Write(Section, 0, _tekst_upload.Length)
                Stream.Close()
                Stream.Dispose()

            Catch

                ' Same request against the second server. Its errors are discarded, so the caller
                ' carries on without knowing whether either upload worked.
                Try

                    ftpRequest = System.Net.HttpWebRequest.Create(New Uri("ftp://ftp2.vendor.example/" & _Nazwa_Dla_FTP & ".log"))
                    ftpRequest.Credentials = New System.Net.NetworkCredential("<FTP_UPLOAD_USER>", "<FTP_PASSWORD>")
                    ftpRequest.KeepAlive = True
                    ftpRequest.Timeout = 2000
                    ftpRequest.Method = "STOR"
                    ftpRequest.UseBinary = False
                    ftpRequest.ContentLength = _tekst_upload.Length

                    ReDim Section(_tekst_upload.Length - 1)
                    For i As Integer = 1 To _tekst_upload.Length
                        Section(i - 1) = Asc(Mid(_tekst_upload, i, 1))
                    Next

                    Stream = ftpRequest.GetRequestStream

                    Stream.Write(Section, 0, _tekst_upload.Length)
                    Stream.Close()
                    Stream.Dispose()

                Catch

                    s_ = ""

                End Try

            End Try

            Exit Sub

        Catch

            s_ = ""

        End Try

        Exit Sub

    End Sub

    ''' <summary>
    ''' Reversible character shift. With _Par2 empty, odd positions move by +15 and even ones by −12
    ''' when _Kr is True, and False applies the opposite shifts. "DLL" uses +13 and −14 instead. Any
    ''' other _Par2 returns "". Example in "DLL" mode with _Kr True: code 65 at position 1 becomes
    ''' 78, and code 66 at position 2 becomes 52. Decoding with _Kr False turns them back.
    ''' </summary>
    Function JK_Kr(ByVal _Par1 As String, ByVal _Kr As Boolean, Optional ByVal _Par2 As String = "") As String

        Dim i, pom1, pom2, pom3, pom4 As Integer
        JK_Kr = ""

        If _Par2 = "" Then
            If _Kr Then
                For i = 1 To _Par1.Length
                    ' True for odd positions: for i = 3, i / 2 is 1.5 while i \ 2 is 1.
                    If (i / 2) <> i \ 2 Then
                        JK_Kr = JK_Kr + Chr(Asc(Mid(_Par1, i, 1)) + 15)
                    Else
                        JK_Kr = JK_Kr + Chr(Asc(Mid(_Par1, i, 1)) - 12)
                    End If
                Next
            Else
                For i = 1 To _Par1.Length
                    If (i / 2) <> i \ 2 Then
                        JK_Kr = JK_Kr + Chr(Asc(Mid(_Par1, i, 1)) - 15)
                    Else
                        JK_Kr = JK_Kr + Chr(Asc(Mid(_Par1, i, 1)) + 12)
                    End If
                Next
            End If
        ElseIf _Par2 = "DLL" Then

            If _Kr Then
                For pom1 = 1 To _Par1.Length
                    If (pom1 / 2) <> pom1 \ 2 Then
                        JK_Kr = JK_Kr + Chr(Asc(Mid(_Par1, pom1, 1)) + 13)
                    Else
                        JK_Kr = JK_Kr + Chr(Asc(Mid(_Par1, pom1, 1)) - 14)
                    End If
                Next
            Else
                For pom2 = 1 To _Par1.Length
                    If (pom2 / 2) <> pom2 \ 2 Then
                        JK_Kr = JK_Kr + Chr(Asc(Mid(_Par1, pom2, 1)) - 13)
                    Else
                        JK_Kr = JK_Kr + Chr(Asc(Mid(_Par1, pom2, 1)) + 14)
                    End If
                Next
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns _par2 only when _par1 is DBNull, otherwise _par1 unchanged. Nothing does not count
    ''' as DBNull.
    ''' </summary>
    Public Function JK_Null(ByVal _par1, ByVal _par2)
        JK_Null = _par1
        If IsDBNull(_par1) Then JK_Null = _par2
    End Function


End Module
