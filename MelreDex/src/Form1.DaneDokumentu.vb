Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Dane dokumentu"

    ''' <summary>
    ''' Reads one document for the export writers: the header (DtDok, one row), the VAT table
    ''' (DtVat), the positions (DtPoz) and the source table (DtZrodlo). Returns False when a query
    ''' fails or the document is not found.
    ''' </summary>
    ''' <remarks>
    ''' DtDok: the dok__Dokument columns, FPrzelew/FKarta/FKredyt (payment form names), the
    ''' warehouse, the payer's text custom fields pwd_Tekst01..05 and SQLSelectDodatkowy (joined with
    ''' SQLJoinDodatkowy), plus dok_NazwaTypuDokumentu and dok_MnemonikDokumentu from
    ''' LoadDokHTypAll; a missing recipient, completion date or payment date falls back to the
    ''' payer and the issue date. DtVat: one row per VAT rate; for a correction the amounts are the
    ''' change, repeated in WartNettoKorekta, WartVatKorekta and WartBruttoKorekta (0 for other
    ''' documents).
    ''' DtPoz: prices and values (PLN and document currency), "Przed"/"Po" pairs (before/after the
    ''' correction; a position that corrects nothing has zero before-quantity and before-values),
    ''' the goods' data and custom fields named in PolaPozycjiDodatkowe. RozbicieDostawy: 3 gives one
    ''' row per delivery with the values split so that the rows add up to the position; 1 and 3 fill
    ''' ob_Termin and ob_NumerSeryjny when the position (for a correction: the corrected position)
    ''' used exactly one delivery; other modes leave them NULL. Correction positions are never split.
    ''' DtZrodlo: the corrected document's header for a correction, otherwise the document's
    ''' warehouse. CzyZaplacono is True when nothing is left to pay (dok_KwDoZaplaty = 0).
    ''' </remarks>
    Private Function DaneDokumentu(ByVal DokId As Integer, ByRef DtDok As DataTable, ByRef DtVat As DataTable, ByRef DtPoz As DataTable, ByRef DtZrodlo As DataTable, ByVal RozbicieDostawy As Decimal, ByRef CzyZaplacono As Boolean, Optional ByVal SQLSelectDodatkowy As String = "", Optional ByVal SQLJoinDodatkowy As String = "", Optional ByVal PolaPozycjiDodatkowe As String = "") As Boolean
        Dim SQLStr As String
        Dim PolaSQL As String = ""
        Dim PolaPuste As New List(Of String)
        CzyZaplacono = False

        'Nagłówek dokumentu
        SQLStr = "SELECT D.dok_Id, D.dok_Typ, D.dok_PodTyp, D.dok_Nr, D.dok_NrPelny, D.dok_NrPelnyOryg, D.dok_DataWyst, " &
            "ISNULL (D.dok_DataZakonczenia, D.dok_DataWyst) AS dok_DataZakonczenia, ISNULL (D.dok_PlatTermin, D.dok_DataWyst) AS dok_PlatTermin, " & NewLine(1) &
            "D.dok_MagId, D.dok_PlatnikId, ISNULL (D.dok_OdbiorcaId, D.dok_PlatnikId) AS dok_OdbiorcaId, D.dok_PlatnikAdreshId, D.dok_OdbiorcaAdreshId, " &
            "D.dok_Waluta, D.dok_WalutaKurs, D.dok_WalutaLiczbaJednostek, D.dok_WalutaDataKursu, D.dok_CenyTyp, D.dok_Uwagi, D.dok_Status, D.dok_StatusEx, D.dok_KatId, " & NewLine(1) &
            "D.dok_DoDokId, D.dok_DoDokNrPelny, D.dok_ParamKorygowany, D.dok_WartNetto, D.dok_WartVat, D.dok_WartBrutto, " &
            "D.dok_KwGotowka, D.dok_KwKarta, D.dok_KwKredyt, D.dok_KwPrzelew, D.dok_KwDoZaplaty, D.dok_KwGotowkaPrzedplata, D.dok_KwKartaPrzedplata, D.dok_KwPrzelewPrzedplata, " & NewLine(1) &
            "ISNULL (FP.fp_Nazwa,'') AS FPrzelew, ISNULL (FK.fp_Nazwa,'') AS FKarta, ISNULL (FR.fp_Nazwa,'') AS FKredyt, M.mag_Symbol, M.mag_Nazwa, " &
            "PW.pwd_Tekst01, PW.pwd_Tekst02, PW.pwd_Tekst03, PW.pwd_Tekst04, PW.pwd_Tekst05"
        If Not String.IsNullOrEmpty(SQLSelectDodatkowy) Then SQLStr += ", " & SQLSelectDodatkowy
        SQLStr += NewLine(1) & "FROM dbo.dok__Dokument D LEFT JOIN dbo.sl_FormaPlatnosci FP ON FP.fp_Id=D.dok_PlatnoscPrzelewId " &
            "LEFT JOIN dbo.sl_FormaPlatnosci FK ON FK.fp_Id=D.dok_PlatnoscKartaId LEFT JOIN dbo.sl_FormaPlatnosci FR ON FR.fp_Id=D.dok_PlatnoscKredytId " & NewLine(1) &
            "LEFT JOIN dbo.sl_Magazyn M ON M.mag_Id=D.dok_MagId LEFT JOIN dbo.pw_dane PW ON (PW.pwd_IdObiektu=D.dok_PlatnikId AND PW.pwd_TypObiektu=-12) " & NewLine(1)
        If Not String.IsNullOrEmpty(SQLJoinDodatkowy) Then SQLStr += SQLJoinDodatkowy & NewLine(1)
        SQLStr += "WHERE D.dok_Id=@DokId"
        If Not sql_Select(Myconn.SqlConn, True, DtDok, SQLStr, "Błąd odczytu nagłówka dokumentu", Nothing, 1500, New SqlParameter() {New SqlParameter("@DokId", DokId)}) Then Return False
        If DtDok.Rows.Count <> 1 Then Return False

        Dim RowDok As DataRow = DtDok.Rows(0)
        DtDok.Columns.Add("dok_NazwaTypuDokumentu", GetType(String))
        DtDok.Columns.Add("dok_MnemonikDokumentu", GetType(String))
        Dim TypyDok As List(Of StrDokTyp) = LoadDokHTypAll()
        Dim IdxTypu As Integer = TypyDok.FindIndex(Function(t) t.DokTyp = CInt(RowDok("dok_Typ")) AndAlso t.DokPodTyp = CInt(RowDok("dok_PodTyp")))
        If IdxTypu >= 0 Then
            RowDok("dok_NazwaTypuDokumentu") = TypyDok(IdxTypu).Opis
            RowDok("dok_MnemonikDokumentu") = TypyDok(IdxTypu).Mnemonik
        End If
        CzyZaplacono = Not IsDBNull(RowDok("dok_KwDoZaplaty")) AndAlso CDec(RowDok("dok_KwDoZaplaty")) = 0D

        'Tabela VAT (dla korekty: zmiana wartości)
        SQLStr = "SELECT V.vt_VatId, S.vat_Symbol AS vat_symbol, S.vat_Stawka, V.vt_WartNetto, V.vt_WartVat, V.vt_WartBrutto, " & NewLine(1) &
            "CASE WHEN D.dok_Typ IN (5,6,14,67) THEN V.vt_WartNetto ELSE 0 END AS WartNettoKorekta, " &
            "CASE WHEN D.dok_Typ IN (5,6,14,67) THEN V.vt_WartVat ELSE 0 END AS WartVatKorekta, " &
            "CASE WHEN D.dok_Typ IN (5,6,14,67) THEN V.vt_WartBrutto ELSE 0 END AS WartBruttoKorekta " & NewLine(1) &
            "FROM dbo.dok_Vat V INNER JOIN dbo.dok__Dokument D ON D.dok_Id=V.vt_DokumentId LEFT JOIN dbo.sl_StawkaVAT S ON S.vat_Id=V.vt_VatId " & NewLine(1) &
            "WHERE V.vt_DokumentId=@DokId ORDER BY S.vat_Pozycja, V.vt_VatId"
        If Not sql_Select(Myconn.SqlConn, True, DtVat, SQLStr, "Błąd odczytu tabeli VAT dokumentu", Nothing, 1500, New SqlParameter() {New SqlParameter("@DokId", DokId)}) Then Return False

        'Dodatkowe pola pozycji: nazwy kolumn idą do zapytania, pozostałe wpisy jako puste kolumny
        If Not String.IsNullOrEmpty(PolaPozycjiDodatkowe) Then
            For Each Pole As String In PolaPozycjiDodatkowe.Split(","c)
                Pole = Pole.Trim
                If Regex.IsMatch(Pole, "^[A-Za-z_][A-Za-z0-9_]*$") Then
                    PolaSQL &= ", " & Pole
                ElseIf Pole.Length > 0 Then
                    PolaPuste.Add(Pole)
                End If
            Next
        End If

        'Pozycje dokumentu
        SQLStr = "SELECT P.ob_Id, P.ob_DokHanId, P.ob_DokHanLp, P.ob_DoId, P.ob_TowId, T.tw_Id, T.tw_Symbol, ISNULL (T.tw_Nazwa, P.ob_Opis) AS tw_Nazwa, ISNULL (T.tw_Rodzaj, 1) AS tw_Rodzaj, " & NewLine(1) &
            "T.tw_PKWiU, T.tw_KodTowaru, T.tw_PodstKodKresk, T.tw_PodstKodKresk AS tw_KodKresk, P.ob_Opis, ISNULL (P.ob_Jm,'') AS ob_Jm, ISNULL (P.ob_Jm,'') AS JMPozycji, P.ob_Przelicznik, " & NewLine(1) &
            "S.vat_Symbol AS vat_symbol, P.ob_VatId, P.ob_VatProc, P.ob_Rabat, K.pkr_Nazwa, " & NewLine(1) &
            "ISNULL (R.mr_Ilosc, P.ob_IloscMag) AS ob_IloscMag, ISNULL (ROUND (R.mr_Ilosc/NULLIF (P.ob_Przelicznik,0),4), P.ob_Ilosc) AS IloscJMPozycji, ISNULL (ROUND (R.mr_Ilosc/NULLIF (P.ob_Przelicznik,0),4), P.ob_Ilosc) AS ob_IloscJm, " & NewLine(1) &
            "P.ob_CenaNetto, P.ob_CenaBrutto, P.ob_CenaWaluta, P.ob_CenaNetto AS cenaPierwotna, P.ob_CenaBrutto AS cenaPierwotnaBrutto, " & NewLine(1) &
            CenaPoRabacie("P.ob_CenaNetto", "P.ob_Rabat") & " AS ob_CenaNettoPoR, " & CenaPoRabacie("P.ob_CenaBrutto", "P.ob_Rabat") & " AS ob_CenaBruttoPoR, " & NewLine(1) &
            KwotaWaluta("P.ob_CenaNetto") & " AS ob_CenaWalNetto, " & KwotaWaluta("P.ob_CenaBrutto") & " AS ob_CenaWalBrutto, " & NewLine(1) &
            KwotaWaluta(CenaPoRabacie("P.ob_CenaNetto", "P.ob_Rabat")) & " AS ob_CenaWalNettoPoR, " & KwotaWaluta(CenaPoRabacie("P.ob_CenaBrutto", "P.ob_Rabat")) & " AS ob_CenaWalBruttoPoR, " & NewLine(1) &
            KwotaDostawy("P.ob_WartNetto") & " AS ob_WartNettoPoR, " & KwotaDostawy("P.ob_WartBrutto") & " AS ob_WartBruttoPoR, " & NewLine(1) &
            KwotaDostawy("P.ob_WartBrutto") & "-" & KwotaDostawy("P.ob_WartNetto") & " AS WartVatFSPozycji, " & NewLine(1) &
            KwotaDostawy(KwotaWaluta("P.ob_WartNetto")) & " AS ob_WartWalNettoPoR, " & KwotaDostawy(KwotaWaluta("P.ob_WartBrutto")) & " AS ob_WartWalBruttoPoR, " & NewLine(1) &
            "ISNULL (Q.ob_Ilosc, 0) AS IloscPrzed, ISNULL (ROUND (R.mr_Ilosc/NULLIF (P.ob_Przelicznik,0),4), P.ob_Ilosc) AS IloscPo, ISNULL (Q.ob_Rabat, P.ob_Rabat) AS RabatPrzed, P.ob_Rabat AS RabatPo, " & NewLine(1) &
            "ISNULL (SQ.vat_Symbol, S.vat_Symbol) AS vatSymbolPrzed, S.vat_Symbol AS vatSymbolPo, " & NewLine(1) &
            "ISNULL (Q.ob_CenaNetto, P.ob_CenaNetto) AS CenaNettoPrzed, P.ob_CenaNetto AS CenaNettoPo, ISNULL (Q.ob_CenaBrutto, P.ob_CenaBrutto) AS CenaBruttoPrzed, P.ob_CenaBrutto AS CenaBruttoPo, " & NewLine(1) &
            CenaPoRabacie("ISNULL (Q.ob_CenaNetto, P.ob_CenaNetto)", "ISNULL (Q.ob_Rabat, P.ob_Rabat)") & " AS CenaNettoPoRPrzed, " & CenaPoRabacie("P.ob_CenaNetto", "P.ob_Rabat") & " AS CenaNettoPoRPo, " & NewLine(1) &
            CenaPoRabacie("ISNULL (Q.ob_CenaBrutto, P.ob_CenaBrutto)", "ISNULL (Q.ob_Rabat, P.ob_Rabat)") & " AS CenaBruttoPoRPrzed, " & CenaPoRabacie("P.ob_CenaBrutto", "P.ob_Rabat") & " AS CenaBruttoPoRPo, " & NewLine(1) &
            KwotaWaluta("ISNULL (Q.ob_CenaNetto, P.ob_CenaNetto)") & " AS CenaWalNettoPrzed, " & KwotaWaluta("P.ob_CenaNetto") & " AS CenaWalNettoPo, " & NewLine(1) &
            KwotaWaluta("ISNULL (Q.ob_CenaBrutto, P.ob_CenaBrutto)") & " AS CenaWalBruttoPrzed, " & KwotaWaluta("P.ob_CenaBrutto") & " AS CenaWalBruttoPo, " & NewLine(1) &
            KwotaWaluta(CenaPoRabacie("ISNULL (Q.ob_CenaNetto, P.ob_CenaNetto)", "ISNULL (Q.ob_Rabat, P.ob_Rabat)")) & " AS CenaWalNettoPoRPrzed, " & KwotaWaluta(CenaPoRabacie("P.ob_CenaNetto", "P.ob_Rabat")) & " AS CenaWalNettoPoRPo, " & NewLine(1) &
            KwotaWaluta(CenaPoRabacie("ISNULL (Q.ob_CenaBrutto, P.ob_CenaBrutto)", "ISNULL (Q.ob_Rabat, P.ob_Rabat)")) & " AS CenaWalBruttoPoRPrzed, " & KwotaWaluta(CenaPoRabacie("P.ob_CenaBrutto", "P.ob_Rabat")) & " AS CenaWalBruttoPoRPo, " & NewLine(1) &
            KwotaDostawy("ISNULL (Q.ob_WartNetto, 0)") & " AS WartNettoPrzed, " & KwotaDostawy("P.ob_WartNetto") & " AS WartNettoPo, " & NewLine(1) &
            KwotaDostawy("ISNULL (Q.ob_WartVat, 0)") & " AS WartVatPrzed, " & KwotaDostawy("P.ob_WartBrutto") & "-" & KwotaDostawy("P.ob_WartNetto") & " AS WartVatPo, " & NewLine(1) &
            KwotaDostawy("ISNULL (Q.ob_WartBrutto, 0)") & " AS WartBruttoPrzed, " & KwotaDostawy("P.ob_WartBrutto") & " AS WartBruttoPo, " & NewLine(1) &
            KwotaDostawy(KwotaWaluta("ISNULL (Q.ob_WartNetto, 0)")) & " AS WartWalNettoPoRPrzed, " & KwotaDostawy(KwotaWaluta("P.ob_WartNetto")) & " AS WartWalNettoPoRPo, " & NewLine(1) &
            KwotaDostawy(KwotaWaluta("ISNULL (Q.ob_WartBrutto, 0)")) & " AS WartWalBruttoPoRPrzed, " & KwotaDostawy(KwotaWaluta("P.ob_WartBrutto")) & " AS WartWalBruttoPoRPo, " & NewLine(1) &
            "R.mr_DostawaId AS ob_DostawaId, CASE WHEN R.mr_Id IS NOT NULL THEN R.dst_DataWaznosci WHEN @Rozbicie IN (1,3) AND J.IleDostaw=1 THEN J.Termin END AS ob_Termin, " & NewLine(1) &
            "CASE WHEN R.mr_Id IS NOT NULL THEN R.dst_NumerSeryjny WHEN @Rozbicie IN (1,3) AND J.IleDostaw=1 THEN J.NumerSeryjny END AS ob_NumerSeryjny" & PolaSQL & NewLine(1) &
            "FROM dbo.dok_Pozycja P INNER JOIN dbo.dok__Dokument D ON D.dok_Id=P.ob_DokHanId LEFT JOIN dbo.tw__Towar T ON T.tw_Id=P.ob_TowId " &
            "LEFT JOIN dbo.sl_StawkaVAT S ON S.vat_Id=P.ob_VatId " & NewLine(1) &
            "LEFT JOIN dbo.dok_Pozycja Q ON Q.ob_Id=P.ob_DoId LEFT JOIN dbo.sl_StawkaVAT SQ ON SQ.vat_Id=Q.ob_VatId LEFT JOIN dbo.sl_PrzyczynaKorekty K ON K.pkr_Id=P.ob_PrzyczynaKorektyId " & NewLine(1) &
            "LEFT JOIN dbo.pw_dane W ON (W.pwd_IdObiektu=P.ob_TowId AND W.pwd_TypObiektu=-14) " & NewLine(1) &
            "LEFT JOIN (SELECT M.mr_PozId, COUNT(*) AS IleDostaw, MIN(X.dst_DataWaznosci) AS Termin, MIN(X.dst_NumerSeryjny) AS NumerSeryjny " &
            "FROM dbo.dok_MagRuch M INNER JOIN dbo.tw_Dostawa X ON X.dst_Id=M.mr_DostawaId GROUP BY M.mr_PozId) J ON J.mr_PozId=ISNULL (P.ob_DoId, P.ob_Id) " & NewLine(1) &
            "LEFT JOIN (SELECT M.mr_Id, M.mr_PozId, M.mr_DostawaId, M.mr_Ilosc, X.dst_DataWaznosci, X.dst_NumerSeryjny, " &
            "SUM(M.mr_Ilosc) OVER (PARTITION BY M.mr_PozId ORDER BY M.mr_Id ROWS UNBOUNDED PRECEDING) AS IlNarast, SUM(M.mr_Ilosc) OVER (PARTITION BY M.mr_PozId) AS IlRazem " &
            "FROM dbo.dok_MagRuch M INNER JOIN dbo.tw_Dostawa X ON X.dst_Id=M.mr_DostawaId) R ON (R.mr_PozId=P.ob_Id AND P.ob_DoId IS NULL AND @Rozbicie=3) " & NewLine(1) &
            "WHERE P.ob_DokHanId=@DokId ORDER BY P.ob_DokHanLp, P.ob_Id, R.mr_Id"
        If Not sql_Select(Myconn.SqlConn, True, DtPoz, SQLStr, "Błąd odczytu pozycji dokumentu", Nothing, 1500,
                          New SqlParameter() {New SqlParameter("@DokId", DokId), New SqlParameter("@Rozbicie", CInt(RozbicieDostawy))}) Then Return False
        For Each Pole As String In PolaPuste
            If Not DtPoz.Columns.Contains(Pole) Then DtPoz.Columns.Add(Pole, GetType(String))
        Next

        'Tabela źródłowa: dokument korygowany albo magazyn dokumentu
        If Not IsDBNull(RowDok("dok_DoDokId")) Then
            SQLStr = "SELECT Z.dok_Id, Z.dok_Typ, Z.dok_PodTyp, Z.dok_NrPelny, Z.dok_DataWyst, Z.dok_DataZakonczenia, Z.dok_PlatTermin, Z.dok_MagId, Z.dok_PlatnikId, Z.dok_OdbiorcaId, " &
                "Z.dok_Waluta, Z.dok_WalutaKurs, Z.dok_WalutaLiczbaJednostek, Z.dok_CenyTyp, Z.dok_WartNetto, Z.dok_WartVat, Z.dok_WartBrutto, Z.dok_KwDoZaplaty " & NewLine(1) &
                "FROM dbo.dok__Dokument Z WHERE Z.dok_Id=@ZrodloId"
            Return sql_Select(Myconn.SqlConn, True, DtZrodlo, SQLStr, "Błąd odczytu dokumentu korygowanego", Nothing, 1500, New SqlParameter() {New SqlParameter("@ZrodloId", CInt(RowDok("dok_DoDokId")))})
        End If
        SQLStr = "SELECT M.mag_Id, M.mag_Symbol, M.mag_Nazwa, M.mag_Opis FROM dbo.sl_Magazyn M WHERE M.mag_Id=@ZrodloId"
        Return sql_Select(Myconn.SqlConn, True, DtZrodlo, SQLStr, "Błąd odczytu magazynu dokumentu", Nothing, 1500,
                          New SqlParameter() {New SqlParameter("@ZrodloId", If(IsDBNull(RowDok("dok_MagId")), CObj(DBNull.Value), CObj(CInt(RowDok("dok_MagId")))))})
    End Function

    ''' <summary>SQL of a unit price after the percentage discount, rounded to 2 places.</summary>
    Private Shared Function CenaPoRabacie(ByVal Cena As String, ByVal Rabat As String) As String
        Return "ROUND ((" & Cena & ")*(100-(" & Rabat & "))/100,2)"
    End Function

    ''' <summary>SQL of a PLN amount in the document's currency (rate and unit count of the header D), rounded to 2 places.</summary>
    Private Shared Function KwotaWaluta(ByVal Kwota As String) As String
        Return "ROUND ((" & Kwota & ")*D.dok_WalutaLiczbaJednostek/D.dok_WalutaKurs,2)"
    End Function

    ''' <summary>
    ''' SQL of the part of a position amount that falls on the delivery row R (mode 3), or the whole
    ''' amount without R. Each part is the rounded running share minus the rounded previous share,
    ''' so the parts of one position always add up to its amount.
    ''' </summary>
    Private Shared Function KwotaDostawy(ByVal Kwota As String) As String
        Return "ISNULL (ROUND ((" & Kwota & ")*R.IlNarast/NULLIF (R.IlRazem,0),2)-ROUND ((" & Kwota & ")*(R.IlNarast-R.mr_Ilosc)/NULLIF (R.IlRazem,0),2), " & Kwota & ")"
    End Function

#End Region

End Class
