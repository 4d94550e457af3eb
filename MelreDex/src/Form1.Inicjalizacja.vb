' Prepares the form before use: it loads or seeds the stored configuration record, checks the
' program version recorded in the database against this build, builds the list of allowed export
' kinds and fills the filter controls with their choices and refresh handlers. A single OK flag
' runs through the steps. Each guarded step runs only while OK is still True, so the first failure
' skips the later guarded steps. Unguarded work (configuration repair, version checks, export
' kinds, export folder, query text) still runs. An export kind is offered only when its bit is set
' in both Liczba_Stanowisk and konf.VInt9, and each such kind registers its document types through
' TypDokDodaj before LoadDokHTypWybr reads TypDok. The final OK is stored in PrgInit and returned.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Uruchomienie inicjalizacji programu
    ''' </summary>
    Public Function InitForm() As Boolean
        ' Starts True so that the first guarded step runs. From then on each guarded step
        ' overwrites OK with its own result.
        Dim OK As Boolean = True
        Dim DtLogWysylki As New DataTable
        Dim ListaTypDok As New List(Of Wybor_Opcji.StrDaneOpcjiPozycje)
        Dim ZapisanyOkres As Integer
        Dim IdTutaj As Boolean
        ' Collects the distinct flag group ids of the offered document types, in order of first
        ' appearance, for ZaladujFlagi.
        Dim LsIdGrupFlag As New List(Of Integer)

        'Ustalenie parametrów setpości
        OK = sql_Select(Myconn.SqlConn, True, DTBanki, "SELECT rb_id, ISNULL (rb_nazwa,'') as nazwa, ISNULL (rb_numer,'') as numer, ISNULL (rb_bank,'') as bank, ISNULL (rb_nazwa,'') + ' ('+ISNULL (rb_numer,'')+')' as opis, rb_Podstawowy FROM dbo.rb__RachBankowy WHERE rb_Status='N' AND rb_TypObiektu=0", "Bład odczytu danych banków", Nothing, 1500, Nothing)
        ' DTBanki, read just above, supplies the default bank. When DefaultData is True there is
        ' no stored record yet, so the block below seeds every value and saves it.
        konf = New Konfiguracja_RALSAZA(Myconn.SqlConn, 0, ProgramNumer, Nothing)
        If konf.DefaultData = True Then
            konf.VBool1 = True
            konf.VBool2 = True
            konf.VBool3 = True
            konf.VBool4 = True
            konf.VBool5 = False
            konf.VBool6 = True
            konf.VBool7 = True

            konf.VStr1 = ""
            konf.VStr2 = ""
            konf.VStr3 = ""
            konf.VStr4 = ""
            konf.VStr5 = ""
            Dim BankPodstawowy As String = ""
            ' Takes the id of the first bank row marked as primary. If no row is marked, VStr4
            ' stays an empty string.
            For Each RowBank As DataRow In DTBanki.Rows
                If Not IsDBNull(RowBank.Item("rb_id")) AndAlso Not IsDBNull(RowBank.Item("rb_podstawowy")) AndAlso CBool(RowBank.Item("rb_podstawowy")) = True Then
                    BankPodstawowy = CStr(RowBank.Item("rb_id"))
                    Exit For
                End If
            Next
            konf.VStr4 = BankPodstawowy

            konf.VInt1 = 0
            konf.VInt2 = 0
            konf.VInt3 = 0
            konf.VInt4 = -1 'Rodzaj eksportu XML lub CSV 
            konf.VInt5 = 0
            konf.VInt6 = 0
            konf.VInt7 = -10000
            konf.VInt8 = -10000
            ' By default every licensed export bit is allowed, because VInt9 copies
            ' Liczba_Stanowisk. In demo mode, or when WersjaUprawenien is 999, only bit 4 is
            ' allowed.
            konf.VInt9 = If(demo = True Or WersjaUprawenien = 999, 4, Liczba_Stanowisk)  'Uprawnienie do eksportów i edycji danych eksportowanych
            konf.VInt10 = 0

            konf.VMoney1 = 1 'Wersja raportu: Bit-0 : 0-Config , 1-Własny 
            konf.VMoney2 = 100001 'Standardowa wersja programu (do wykrywania zmiany)
            konf.VMoney3 = -1 'Wybór wg cechy domyślny na ING Faktoring (-1)
            konf.VMoney4 = Reg_Proj_Wersja_Int

            ' Saving at once means the next start reads this record with DefaultData False and
            ' skips the seeding.
            konf.WriteConfig(Nothing, Nothing)
        End If
        ' Each repair below resets one out-of-range value and saves on its own, so a record with
        ' several bad values is written several times.
        If konf.VMoney2 < 0 Then
            konf.VMoney2 = 100001
            konf.WriteConfig(Nothing, Nothing)
        End If
        If konf.VMoney3 < -1 Then
            konf.VMoney3 = -1
            konf.WriteConfig(Nothing, Nothing)
        End If
        If konf.VMoney4 < 0 Then
            konf.VMoney4 = Reg_Proj_Wersja_Int
            konf.WriteConfig(Nothing, Nothing)
        End If

        'Ustalenie wersji konfiguracji bazy danych (Nie pozwol2 na  uruchamianie nowszego programu 2.1.4 i uruchamianiu na nim stanowiska 2.1.3 
        If konf.VMoney4 < Reg_Proj_Wersja_Int Then
            ' VMoney4 holds the highest program version run against this database. A newer build
            ' asks before raising it, because once it is saved, older stations stop at the check
            ' below. No is the default button.
            If MsgBox("Uwaga !!!" & Environment.NewLine & "Uruchomiono nowszą wersję programu. Wymagana jest aktualizacja programu na wszystkich stanowiskach. Czy kontynuować ?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Pytanie aktualizacja programu") = MsgBoxResult.Yes Then
                konf.VMoney4 = Reg_Proj_Wersja_Int
                konf.WriteConfig(Nothing, Nothing)
            Else
                ' End terminates the whole process at once, so nothing after this point runs.
                ' DoEvents lets pending window messages be handled first.
                Myconn.SqlConn.Close()
                System.Windows.Forms.Application.DoEvents()
                End
            End If
        End If
        'Ustalenie wersji konfiguracji bazy danych czy nie jest nowzsa niż ten program (jeśli inny program jest nowszy niż ten to rezygnacja z uruchomienia)
        If konf.VMoney4 > Reg_Proj_Wersja_Int Then
            ' Offers an automatic update only when update information is available and the offered
            ' version is not older than the recorded one. For example, with 215 recorded, an
            ' offered 215 or 216 qualifies and an offered 214 falls back to the web page.
            Dim AutoKontynuacjaDoAKtalizacji = False
            If NowaWersja.UpdateInfoVersion() AndAlso CDec(NowaWersja.NewProgramVersion) >= konf.VMoney4 Then
                AutoKontynuacjaDoAKtalizacji = True
            End If
            If MsgBox("Uwaga !!!" & Environment.NewLine & "Uruchomiono starszą wersję programu, niż ostatnio uruchamiana na innych stanowiskach (wersja: " & konf.VMoney4.ToString("##0") & ")." & NewLine(1) & "Proszę dokonać aktualizacji programu. " & NewLine(1) & If(AutoKontynuacjaDoAKtalizacji, "Czy dokonać automatycznej aktualizacji ?", "Czy otworzyć stronę WWW do pobrania najnowsze wersji programu ?"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Pytanie aktualizacja programu") = MsgBoxResult.Yes Then
                If AutoKontynuacjaDoAKtalizacji Then
                    ' Download and updater failures are only reported. Either way, control then
                    ' reaches the shutdown below.
                    If NowaWersja.DownloadUpdateFiles("", "", pg1) Then
                        If Not NowaWersja.UpdateMainProgram("") Then
                            blad("Błąd aktualizacji programu", Nothing, Nothing, Nothing)
                        End If
                    Else
                        blad("Błąd pobrania nowej wersji programu", Nothing, Nothing, Nothing)
                    End If
                Else
                    System.Diagnostics.Process.Start("https://www.producent.example/insert-gt-kamsoft-xml/")
                End If
            End If
            ' An older build never continues, whatever the user answers or the update returns.
            Myconn.SqlConn.Close()
            System.Windows.Forms.Application.DoEvents()
            End
        End If

        If konf.VMoney1 < 1 Then
            '0-wersja z Configiem, 1-wersja z plikiem Word, 
            konf.VMoney1 = 1
            konf.WriteConfig(Nothing, Nothing)
        End If

        'inicializacja wydań (wg uprawnien stanowisk) 1-interMarche, 2-EDI Comarch, 4-EDIKamsoft, 8-Tarkus XML, 16-ING Faktoring
        If konf.VInt9 < 1 Then
            ' A missing mask is rebuilt only when Liczba_Stanowisk is exactly one bit. A combined
            ' value such as 3 gives 0, which then enables no export kind below.
            Select Case Liczba_Stanowisk
                Case 1 : konf.VInt9 = 1
                Case 2 : konf.VInt9 = 2
                Case 4 : konf.VInt9 = 4
                Case 8 : konf.VInt9 = 8
                Case 16 : konf.VInt9 = 16
                Case Else : konf.VInt9 = 0
            End Select
            konf.WriteConfig(Nothing, Nothing)
        End If
        ' VInt6 and VInt5 are reset to 0 only when they are below -10000.
        If konf.VInt6 < -10000 Then
            konf.VInt6 = 0
            konf.WriteConfig(Nothing, Nothing)
        End If
        If konf.VInt5 < -10000 Then
            konf.VInt5 = 0
            konf.WriteConfig(Nothing, Nothing)
        End If

        ' The first four boolean settings control which document columns are shown.
        DokUwagiWidoczne = konf.VBool1
        DokKategoriaWidoczne = konf.VBool2
        DokStatusWidoczne = konf.VBool3
        DokFlagiWidoczne = konf.VBool4

        'Uprawnienia
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        ' Example: with Liczba_Stanowisk 6 and VInt9 4, only the bit-4 block runs. Several blocks
        ' register the same document types, so TypDokDodaj can receive the same value more than
        ' once. The bit-8 block registers only the first three.
        If ((Liczba_Stanowisk And 1) = 1) AndAlso ((konf.VInt9 And 1) = 1) Then
            RodzajEksportow.Add(New Wspolne_RALSAZA.PolaWlasne(1, "Eksport do InterMarche", "xml", 1, "", True))
            TypDokDodaj(131072)
            TypDokDodaj(131073)
            TypDokDodaj(131074)
            TypDokDodaj(393216)
            TypDokDodaj(393217)
        End If
        If ((Liczba_Stanowisk And 2) = 2) AndAlso ((konf.VInt9 And 2) = 2) Then
            RodzajEksportow.Add(New Wspolne_RALSAZA.PolaWlasne(2, "Eksport do EDI XML (Comarch)", "xml", 2, "", True))
            TypDokDodaj(131072)
            TypDokDodaj(131073)
            TypDokDodaj(131074)
            TypDokDodaj(393216)
            TypDokDodaj(393217)
        End If
        If ((Liczba_Stanowisk And 4) = 4) AndAlso ((konf.VInt9 And 4) = 4) Then
            RodzajEksportow.Add(New Wspolne_RALSAZA.PolaWlasne(4, "Eksport do Kamsoft XML", "xml", 4, "", True))
            TypDokDodaj(131072)
            TypDokDodaj(131073)
            TypDokDodaj(131074)
            TypDokDodaj(393216)
            TypDokDodaj(393217)
        End If
        If ((Liczba_Stanowisk And 8) = 8) AndAlso ((konf.VInt9 And 8) = 8) Then
            RodzajEksportow.Add(New Wspolne_RALSAZA.PolaWlasne(8, "Eksport do Tarkus XML", "xml", 8, "", True))
            TypDokDodaj(131072)
            TypDokDodaj(131073)
            TypDokDodaj(131074)
        End If
        If ((Liczba_Stanowisk And 16) = 16) AndAlso ((konf.VInt9 And 16) = 16) Then
            RodzajEksportow.Add(New Wspolne_RALSAZA.PolaWlasne(16, "Eksport do ING Faktoring", "csv", 16, "", True))
            TypDokDodaj(131072)
            TypDokDodaj(131073)
            TypDokDodaj(131074)
            TypDokDodaj(393216)
            TypDokDodaj(393217)
        End If

        ' The export-kind list follows the order of RodzajEksportow. Its first entry later serves
        ' as the fallback selection.
        If OK Then OK = cmbM_RodzjaEksp.Init(lk_RodzajEksportu, False, "(dowolny)", False, "(brak)", False)
        If OK Then
            For Each poz In RodzajEksportow
                cmbM_RodzjaEksp.Dodaj(poz.NazwaPola, poz.IDPola, False, Nothing, "")
            Next
        End If

        'ustalnie obrazu flag i statusów dokumentu 
        If OK Then OK = LoadImagesFlagaStatus()

        'Ustalenie rodzajów typów dokumntów i grup filtrów
        If OK Then LsDokTypWybr = LoadDokHTypWybr(TypDok)

        'dadanie ich do opcji 
        If OK Then
            ' Each offered document type becomes an option keyed by DokTypCombo, labelled as
            ' mnemonic, " - ", description.
            For Each poz In LsDokTypWybr
                ListaTypDok.Add(Wybor_Opcji.PozycjaOpcji(poz.DokTypCombo, poz.Mnemonik + " - " + poz.Opis, poz.Mnemonik))
                'Ustalenie jakie id typu wchodzi naraz
                IdTutaj = False
                ' A linear scan keeps LsIdGrupFlag free of duplicates.
                For Each Id In LsIdGrupFlag
                    If Id = poz.IdFlagi Then
                        IdTutaj = True : Exit For
                    End If
                Next
                If Not IdTutaj Then LsIdGrupFlag.Add(poz.IdFlagi)
            Next
        End If

        'inicjalizacja stanu okesu z ostatniego uruchomienia 
        ZapisanyOkres = GetRegDataI(LRegNameOkres)
        ' A stored -1 later shows an undefined period. Anything below -1 is taken as nothing
        ' stored and becomes the last 30 days.
        If ZapisanyOkres < -1 Then ZapisanyOkres = enumWyborDatyOkresy.Ostatnie30Dni 'dla nowych instalacji 

        ' The control starts on the last 30 days. The saved period is applied further down, once
        ' the document-type filter is ready.
        If OK Then OK = CmbM_Okres.Init(lk_Okres, enumWyborDatyOkresy.Ostatnie30Dni)
        If OK Then CmbM_Okres.DodajUruchomienieProceduryPoZmianieDaty(AddressOf lk_Odswiez_LinkClicked)

        If OK Then OK = CmbM_Mag.Init(lk_Magazyn, Myconn.SqlConn, -1, True)
        If OK Then CmbM_Mag.DodajUruchomienieProceduryPoZmianieMagazynu(AddressOf lk_Odswiez_LinkClicked)

        'inicjalizacja typu dokumentu 
        If OK Then OK = opc_TypDok.Init(lk_Dokument, "Wybierz Dokumenty", ListaTypDok, True, "dowolny", False, Nothing, False)
        If OK Then OK = opc_TypDok.ZaznaczID(Wybor_Opcji.IdDowolny, True)
        ' This runs even when OK is False, so DokTypZaznacz always starts as the single "any"
        ' entry that ZaznaczID selects.
        ReDim DokTypZaznacz(0) : DokTypZaznacz(0) = Wybor_Opcji.IdDowolny
        If OK Then opc_TypDok.DodajUruchomienieProceduryPoKliknieciu(AddressOf lk_Odswiez_LinkClicked)
        If OK Then
            ' A negative saved period (-1 here) shows an undefined period. Otherwise the saved
            ' period value is applied, with DateTime.MinValue passed for both dates.
            If ZapisanyOkres < 0 Then
                CmbM_Okres.ZmienOkresWyswietlany(enumWyborDatyOkresy.Nieokreslony, DateTime.MinValue, DateTime.MinValue, True)
            Else
                CmbM_Okres.ZmienOkresWyswietlany(ZapisanyOkres, DateTime.MinValue, DateTime.MinValue, True)
            End If
        End If

        ' Flags are loaded for the group ids gathered from the document types above.
        If OK Then OK = ZaladujFlagi(LsIdGrupFlag, -100, False)

        'Kategorie kontrahentów 
        If OK Then OK = sql_Select(Myconn.SqlConn, True, DtKat, "SELECT kat_id, kat_Nazwa FROM dbo.sl_Kategoria WHERE kat_Typ=2 ORDER BY kat_Nazwa", "Błąd odczytu Kategorii", Nothing, 1500, Nothing)
        If OK Then OK = cmbM_Kat.Init(lk_Kategoria, True, "(dowolna)", True, "(brak)", False)
        If OK Then OK = cmbM_Kat.Dodaj(DtKat, "kat_id", "kat_Nazwa", -2, "")
        If OK Then OK = cmbM_Kat.WybierzDowolny()
        If OK Then cmbM_Kat.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf lk_Odswiez_LinkClicked)

        'Status eksportu Dokumentów 
        If OK Then OK = cmbM_Eksport.Init(lk_StatusEksportu, True, "(dowolny)", False, "(brak)", False)
        If OK Then OK = cmbM_Eksport.Dodaj("Wyeksportowany", 1, False, Nothing, "")
        If OK Then OK = cmbM_Eksport.Dodaj("Niewyeksportowany", 2, False, Nothing, "")
        ' The export-status filter starts on "not exported", id 2.
        If OK Then OK = cmbM_Eksport.WybierzOpcjeID(2)

        'grupy kontrahentów 
        If OK Then OK = cmbM_GrupaKh.Init(lk_GrupaKh, True, "(dowolna)", True, "(brak)", False)
        If OK Then OK = cmbM_GrupaKh.Dodaj(Myconn.SqlConn, "SELECT grk_id, grk_Nazwa FROM dbo.sl_GrupaKh ORDER BY grk_nazwa", "grk_id", "grk_nazwa", -1, Nothing, "")
        If OK Then OK = cmbM_GrupaKh.WybierzDowolny()

        'Cechy kontrahentów 
        If OK Then OK = sql_Select(Myconn.SqlConn, True, DTCecha, "SELECT ckh_id, ckh_Nazwa FROM dbo.sl_CechaKh ORDER BY ckh_nazwa", "Błąd odczytu cech kontrahentów", Nothing, 1500, Nothing)
        If OK Then OK = cmbM_CechaKh.Init(lk_CechaKh, True, "(dowolna)", True, "(brak)", False)
        ' The stored default feature in VMoney3 is preselected only when the bit-16 export is
        ' enabled in both masks. Otherwise -1 is passed.
        If OK Then OK = cmbM_CechaKh.Dodaj(DTCecha, "ckh_id", "ckh_nazwa", CInt(If(((Liczba_Stanowisk And 16) = 16) AndAlso ((konf.VInt9 And 16) = 16), konf.VMoney3, -1)), "")

        If OK Then cmbM_Eksport.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf lk_Odswiez_LinkClicked)
        If OK Then cmbM_CechaKh.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf lk_Odswiez_LinkClicked)
        If OK Then cmbM_GrupaKh.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf lk_Odswiez_LinkClicked)
        ' One message covers any failed filter step. The method still goes on, and returns False.
        If OK = False Then blad("Bład inicjalizacji komponentów filtrów. Uruchom opcję ponownie", Nothing, Nothing, Nothing)


        'Uzupełnienie głownego zapytania o preffix z przedrostkami tabel na typy dokumentów
        sqlDok = "SELECT CAST (0 As bit) As Zaznacz, CAST (null as image) as Status, CAST (null as image) as Typ, D.dok_id, D.dok_PlatnikId As PlatnikId, D.dok_OdbiorcaId, D.dok_DataWyst As Data, D.dok_MagId As MagId, D.dok_Typ, " & Environment.NewLine
        ' Rows with dok_Typ 9 take symbol and name from the warehouse joined through
        ' dok_OdbiorcaId. Other rows take them from the payer address history.
        sqlDok += "  D.dok_PodTyp, D.dok_Nr As Nr, D.dok_NrPelny As Dokum, D.dok_NrPelnyOryg as DokumOryg, CASE WHEN D.dok_Typ=9 Then MM.mag_Symbol Else A.adrh_Symbol END as Symbol, CASE WHEN D.dok_Typ=9 THEN MM.mag_Nazwa ELSE A.adrh_nazwa END as Nazwa, " & Environment.NewLine
        ' Amounts are converted by rate and unit count and rounded to two places. For example, a
        ' net value of 100 with rate 4 and 1 unit gives 25.00. For dok_Typ 9 the NIP is NULL.
        sqlDok += "  CASE WHEN D.dok_Typ=9 THEN NULL ELSE A.adrh_NIP END as NIP, ROUND (D.dok_WartNetto/D.dok_WalutaKurs*D.dok_WalutaLiczbaJednostek,2) as WartN, ROUND (D.dok_WartBrutto/D.dok_WalutaKurs*D.dok_WalutaLiczbaJednostek,2) as WartB, " & Environment.NewLine
        ' Documents without a flag get flg_Numer -1 and empty text and comment.
        sqlDok += "  D.dok_Waluta as Waluta, K.kat_Nazwa, D.dok_Uwagi, CAST (null as image) as flw, ISNULL (flg_Numer,-1) as flg_Numer , ISNULL (flg_Text,'') as flg_Text, ISNULL (flw_Komentarz,'') as flg_Komentarz, " & Environment.NewLine
        sqlDok += "  D.dok_Status, D.dok_StatusEx, D.dok_KatId " & Environment.NewLine
        sqlDok += "FROM dbo.dok__Dokument D LEFT JOIN dbo.adr_Historia A ON (D.dok_PlatnikAdreshId=A.adrh_id AND D.dok_Typ<>9) LEFT JOIN dbo.kh__Kontrahent KH ON KH.kh_id=D.dok_PlatnikId " & Environment.NewLine
        ' sqlIdGrupyFlag is pasted into the IN list as it stands, so it must already hold a
        ' comma-separated id list when this line runs.
        sqlDok += "LEFT JOIN fl_Wartosc FW ON (D.dok_Id=FW.flw_IdObiektu AND FW.flw_IdGrupyFlag IN (" & sqlIdGrupyFlag & ")) LEFT JOIN fl__Flagi F ON FW.flw_IdFlagi=F.flg_Id " & Environment.NewLine
        sqlDok += "LEFT JOIN dbo.sl_Magazyn MM ON (MM.mag_Id=D.dok_OdbiorcaId AND D.dok_Typ=9) " & Environment.NewLine
        sqlDok += "LEFT JOIN dbo.sl_Kategoria K ON K.kat_Id=D.dok_KatId  " & Environment.NewLine
        ' Newest documents come first, then warehouse, type, and number descending.
        sqlDokOrder = "ORDER BY D.dok_DataWyst DESC,D.dok_MagId,D.dok_Typ,D.dok_Nr DESC"

        'Ustalenie dostépnych magazynów i odczyt danych podmiotu istotnych na wydrach 
        If OK Then OK = sql_Select(Myconn.SqlConn, True, DtMagazyn, "SELECT mag_id, mag_Symbol+' - '+mag_nazwa as mag_nz, mag_Glowny FROM dbo.sl_Magazyn WHERE mag_status=1 ORDER BY mag_symbol", "Błąd odczytu danych magazynów", Nothing, 1500, Nothing)

        'ustalenie katalogu eksportu danych
        tx_katalog.Text = ""
        ' The export folder comes from the registry. The desktop folder is used instead when the
        ' stored value is empty, the folder does not exist, or the check throws.
        Dim reading_folder = GetRegDataS(LRegNameDir)
        Try
            If String.IsNullOrEmpty(reading_folder) OrElse Not System.IO.Directory.Exists(reading_folder) Then
                reading_folder = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
            End If
        Catch ex As Exception
            reading_folder = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        End Try
        tx_katalog.Text = reading_folder

        'Odczyt danych podmiotu sprzedawcy 
        If OK Then OK = sql_Select(Myconn.SqlConn, True, DtPodmiot, "SELECT adr_Nazwa, adr_NazwaPelna, adr_NIP, adr_Adres, adr_Kod, adr_Miejscowosc, adr_telefon, pa_Nazwa as Panstwo, pd_Email as Email, pd_Regon as Regon, pd_NIPUE FROM dbo.adr__Ewid LEFT JOIN dbo.sl_Panstwo ON adr_IdPanstwo=pa_id LEFT JOIN dbo.pd__podmiot ON pd_id=1 WHERE adr_typAdresu=8", "Błąd odczytu danych podmiotu", Nothing, 1500, Nothing)
        ' Exactly one seller address row is required. Zero or several rows set OK to False,
        ' which skips the remaining steps.
        If OK AndAlso DtPodmiot.Rows.Count = 1 Then
            ' The full seller name is flattened to one line. CR and LF become spaces, and a single
            ' pass halves runs of spaces, so four spaces become two.
            dane_firmy = DtPodmiot.Rows(0).Item("adr_NazwaPelna").ToString.Trim.Replace(vbLf, " ").Replace(vbCr, " ").Replace("  ", " ")
            Me.Text = "Eksport Dokumentów Sprzedaży dla Subiekta GT - " & Myconn.GTNazwaPodmiotu
        Else
            OK = False
        End If


        'Wczytanie pól włąsnych zwiążanych z eksportem plików XML EDI
        If OK Then
            ' These are the field lists offered in export settings. Contractor lists and goods
            ' lists differ by the PolaWlasneTypEnum kind passed in.
            LsPolaKEdiXML = ListaPolPolWlasnych(Myconn.SqlConn, PolaWlasneTypEnum.StandardoweKontrahenci, PolaWlasneTypEnum.Tekst, -12, "Nie używaj GLN/ILN. Użyj NIPu", Nothing)
            LSPolaKInterMarche = ListaPolPolWlasnych(Myconn.SqlConn, PolaWlasneTypEnum.StandardoweKontrahenci, PolaWlasneTypEnum.Tekst, -12, "", Nothing)
            LsPolaTKamsoftBLOZ = ListaPolPolWlasnych(Myconn.SqlConn, PolaWlasneTypEnum.StandardoweTowary, PolaWlasneTypEnum.Tekst, -14, "Brak obsługi kodu BLOZ-7", Nothing)
            LsPolaTKamsoftKSZSA = ListaPolPolWlasnych(Myconn.SqlConn, PolaWlasneTypEnum.StandardoweTowary, PolaWlasneTypEnum.Tekst, -14, "Brak obsługi kodu KS-ZSA", Nothing)
            ' Only for GTWersja 4700 or higher is a built-in column option added to the goods
            ' list.
            If Myconn.GTWersja >= 4700 Then
                LsPolaTKamsoftBLOZ.Add(New Wspolne_RALSAZA.PolaWlasne(100000, "Pole BLOZ-7 z Subiekt/Vendero", "tw_bloz_7", 100, "", True))
            End If
            LSPolaKEmail = ListaPolPolWlasnych(Myconn.SqlConn, PolaWlasneTypEnum.StandardoweKontrahenci, PolaWlasneTypEnum.Tekst, -12, "Nie używaj pola włansego, użyj E-mail głowny firmy", Nothing)
            LSPolaKhKamsoft = ListaPolPolWlasnych(Myconn.SqlConn, PolaWlasneTypEnum.StandardoweKontrahenci, PolaWlasneTypEnum.Tekst, -12, "Brak obsługi kodu Identyfikatora Kamsoft", Nothing)
            ' The added entries name a table column or SQL expression in place of a custom field.
            ' The NIP expression removes "PL", dashes and spaces, so "PL 123-456" becomes
            ' "123456".
            LSPolaKhKamsoft.Add(New Wspolne_RALSAZA.PolaWlasne(100000, "Pole Symbol Kontrahenta", "kh_Symbol", 101, "", True))
            LSPolaKhINGFaktoring = ListaPolPolWlasnych(Myconn.SqlConn, PolaWlasneTypEnum.StandardoweKontrahenci, PolaWlasneTypEnum.Tekst, -12, "Brak obsługi kodu Identyfikatora Kamsoft", Nothing)
            LSPolaKhINGFaktoring.Add(New Wspolne_RALSAZA.PolaWlasne(100000, "Pole Symbol Kontrahenta", "kh_Symbol", 101, "", True))
            LSPolaKhINGFaktoring.Add(New Wspolne_RALSAZA.PolaWlasne(100001, "Pole NIP Kontrahenta", "REPLACE (REPLACE (REPLACE (adrh_NIP,'PL',''),'-',''),' ','')", 101, "", True))
        End If

        'ustalenie rozdzju eksportu na podstawie poprzedniego uruchomienia
        If OK Then
            ' The export kind from the last run is restored. If it is unset or no longer offered,
            ' the first available kind is chosen. With no kinds at all, VInt4 keeps its value and
            ' nothing is selected. The chosen value is not saved here.
            If konf.VInt4 < 1 AndAlso RodzajEksportow.Count > 0 Then
                konf.VInt4 = RodzajEksportow.Item(0).IDPola
            End If
            If Not cmbM_RodzjaEksp.WybierzOpcjeID(konf.VInt4) Then
                If RodzajEksportow.Count > 0 Then
                    konf.VInt4 = RodzajEksportow.Item(0).IDPola
                    cmbM_RodzjaEksp.WybierzOpcjeID(konf.VInt4)
                End If
            End If
        End If

        If OK Then
            ' A failing read is taken to mean the log table is missing, so it is created with an
            ' identity key and an index. If creation fails, the connection is closed, the pools
            ' are cleared and the process ends.
            If sql_Select(Myconn.SqlConn, True, DtLogWysylki, "SELECT * FROM dbo.ralsaza_LogWysylki", Nothing, Nothing, 1500, Nothing) = False Then
                Dim sSQL As String = "if exists (select * from sysobjects where id = object_id('[dbo].[ralsaza_LogWysylki]') and xtype = 'U') " & vbCrLf
                sSQL &= "  drop table [dbo].[ralsaza_LogWysylki]"
                sSQL = "CREATE TABLE [dbo].[ralsaza_LogWysylki] (" & NewLine(1)
                sSQL &= " [dml_Id] [int] IDENTITY (1, 1) NOT NULL," & NewLine(1)
                sSQL &= " [dml_PrgId] [int] NOT NULL," & NewLine(1)
                sSQL &= " [dml_Rodzaj] [int] NOT NULL," & NewLine(1)
                sSQL &= " [dml_DokId] [int] NOT NULL," & NewLine(1)
                sSQL &= " [dml_DateTime] [datetime] NULL," & NewLine(1)
                sSQL &= " [dml_Status] [int] NOT NULL" & NewLine(1)
                sSQL &= " ) ON [PRIMARY]" & NewLine(1)
                sSQL &= " CREATE  INDEX [IX_ralsaza_LogWysylki] ON [dbo].[ralsaza_LogWysylki] ([dml_PrgId], [dml_Rodzaj], [dml_DokId], [dml_Status])  ON [PRIMARY]"
                If sql_Exec(Myconn.SqlConn, True, sSQL, "Błąd tworzenia tabeli logu eksportu danych", Nothing, Nothing, 1500) = False Then
                    Myconn.SqlConn.Close() : System.Data.SqlClient.SqlConnection.ClearAllPools() : End
                End If
            End If
        End If

        'Ustalenie że zmianny w opcjach nie są inicjalizacyjne aby zapamiętywac nowe ustawienia
        PrgInit = OK

        ' The cursor is restored whether or not initialisation succeeded.
        Me.Cursor = System.Windows.Forms.Cursors.Default
        System.Windows.Forms.Application.DoEvents()
        Return OK
    End Function

End Class
