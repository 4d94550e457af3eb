' Builds an invoice XML file from three DataTables and handles several form events. fs_TarkusXML
' takes one header row, the item rows and the VAT summary rows, and saves them as a single
' XmlDocument. bt_Email_Click sends the files from GenerujPliki by MAPI, one message per
' recipient. Form1_Shown runs the startup chain in a fixed order: database login, SQL setup,
' licence, version check, user login, demo check, then InitForm. Any failed step closes the
' connection and ends the application. Several handlers finish by calling lk_Odswiez_LinkClicked
' to reload the view.
Imports System.Data.SqlClient
Imports System.Xml

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the document in three Try blocks: header, then items plus VAT table, then save. Each
    ''' block reports its error through blad and returns False, so True means the file was written.
    ''' Only the first row of DtDoc is read.
    ''' </summary>
    Private Function fs_TarkusXML(ByVal DtDoc As DataTable, ByVal DtPoz As DataTable, ByVal DtVat As DataTable, ByVal PlikXML As String) As Boolean
        ' These characters are replaced by a space in the item symbol, name, PKWiU and unit. The
        ' CN code is not cleaned.
        Dim ZnakiZabronione() As String = {"<", ">", ";", "&", "/", "%", "*"}
        ' An empty header table returns False before any file is written.
        If DtDoc.Rows.Count < 1 Then Return False

        Dim row_dok As DataRow = DtDoc.Rows(0)

        Dim XMLDok As New XmlDocument()
        ' The declaration must come before the root, so it is inserted ahead of node_Tarkus once
        ' the root has been appended.
        Dim XMLDek As XmlDeclaration = XMLDok.CreateXmlDeclaration("1.0", "UTF-8", Nothing)

        ' With the two-argument overload, the root element is named ROOT and has the namespace URI
        ' "Tarkus". All other elements are created without a namespace.
        Dim node_Tarkus As XmlElement = XMLDok.AppendChild(XMLDok.CreateElement("ROOT", "Tarkus"))
        XMLDok.InsertBefore(XMLDek, node_Tarkus)
        Dim node_Dokument As XmlElement = node_Tarkus.AppendChild(XMLDok.CreateElement("DOKUMENT"))
        Dim node_Naglowek As XmlElement = node_Dokument.AppendChild(XMLDok.CreateElement("NAGLOWEK"))
        Dim node_Pozycje As XmlElement = node_Dokument.AppendChild(XMLDok.CreateElement("POZYCJE"))
        Dim node_3 As XmlElement
        Dim node_4 As XmlElement
        Dim node_5 As XmlElement
        Dim node_StawkaVat As XmlElement
        Dim node_Ceny As XmlElement

        Dim tw_Symbol As String
        Dim tw_Nazwa As String
        Dim tw_Pkwiu As String
        Dim tw_CN As String
        Dim vat_Symbol As String
        Dim il_ilosc As Decimal
        Dim il_jm As String

        Try
            'Nagłówek faktury//////////////////////////////////////////////////////////
            node_Naglowek.AppendChild(XMLDok.CreateElement("GENERATOR")).AppendChild(XMLDok.CreateTextNode("Tarkus"))
            ' Replace removes every "FS " in the number, not only a leading one. For example, "FS
            ' 15/A" becomes "15/A".
            node_Naglowek.AppendChild(XMLDok.CreateElement("NUMER_PELNY")).AppendChild(XMLDok.CreateTextNode(row_dok.Item("dok_NrPelny").ToString.Replace("FS ", "")))
            ' The dates go through dateconv with "-" as separator. A DBNull date fails in CType,
            ' which the Catch turns into False.
            node_Naglowek.AppendChild(XMLDok.CreateElement("DATA_WYSTAWIENIA")).AppendChild(XMLDok.CreateTextNode(dateconv(CType(row_dok.Item("dok_DataWyst"), Date), "-")))
            node_Naglowek.AppendChild(XMLDok.CreateElement("DATA_OPERACJI")).AppendChild(XMLDok.CreateTextNode(dateconv(CType(row_dok.Item("dok_DataZakonczenia"), Date), "-")))
            node_3 = node_Naglowek.AppendChild(XMLDok.CreateElement("PLATNOSC"))
            node_3.AppendChild(XMLDok.CreateElement("TERMIN")).AppendChild(XMLDok.CreateTextNode(dateconv(CType(row_dok.Item("dok_PlatTermin"), Date), "-")))

        Catch ex As Exception
            blad("Błąd tworzenia nagłówka XML", ex, Nothing, Nothing)
            Return False
        End Try

        Try
            'Zawartość pozycji dokumentu///////////////////////////////////////////////
            Dim nr_pozycji As Integer = 1
            For Each row_poz As DataRow In DtPoz.Rows
                ' Rows with tw_rodzaj 4 are skipped without using up a number, so LP stays
                ' consecutive. For example, rows of kinds 1, 4, 1 get LP 1 and 2.
                If row_poz!tw_rodzaj <> 4 Then
                    node_4 = node_Pozycje.AppendChild(XMLDok.CreateElement("POZYCJA"))
                    node_4.AppendChild(XMLDok.CreateElement("LP")).AppendChild(XMLDok.CreateTextNode(nr_pozycji.ToString.Trim))

                    node_5 = node_4.AppendChild(XMLDok.CreateElement("TOWAR"))

                    ' DBNull becomes an empty string. Values are cut to 20, 50, 20 and 20
                    ' characters before cleaning, and since each forbidden character becomes a
                    ' single space, the lengths stay within these limits.
                    tw_Symbol = If(IsDBNull(row_poz!tw_Symbol), "", Strings.Left(row_poz!tw_Symbol.ToString, 20))
                    tw_Nazwa = If(IsDBNull(row_poz!tw_Nazwa), "", Strings.Left(row_poz!tw_Nazwa.ToString, 50))
                    tw_Pkwiu = If(IsDBNull(row_poz!tw_pkwiu), "", Strings.Left(row_poz!tw_pkwiu.ToString, 20))
                    tw_CN = If(IsDBNull(row_poz!tw_KodTowaru), "", Strings.Left(row_poz!tw_KodTowaru.ToString, 20))

                    For Each ZZ As String In ZnakiZabronione
                        tw_Symbol = tw_Symbol.Replace(ZZ, " ")
                        tw_Nazwa = tw_Nazwa.Replace(ZZ, " ")
                        tw_Pkwiu = tw_Pkwiu.Replace(ZZ, " ")
                    Next

                    node_5.AppendChild(XMLDok.CreateElement("KOD")).AppendChild(XMLDok.CreateTextNode(tw_Symbol))
                    node_5.AppendChild(XMLDok.CreateElement("NAZWA")).AppendChild(XMLDok.CreateTextNode(tw_Nazwa))
                    node_5.AppendChild(XMLDok.CreateElement("SWW")).AppendChild(XMLDok.CreateTextNode(tw_Pkwiu))
                    node_5.AppendChild(XMLDok.CreateElement("CN")).AppendChild(XMLDok.CreateTextNode(tw_CN))

                    node_StawkaVat = node_4.AppendChild(XMLDok.CreateElement("STAWKA_VAT"))

                    ' A DBNull VAT symbol becomes an empty string through ToString, which is then
                    ' written as "NP".
                    vat_Symbol = row_poz!vat_symbol.ToString
                    If String.IsNullOrEmpty(vat_Symbol) Then vat_Symbol = "NP"


                    node_StawkaVat.AppendChild(XMLDok.CreateElement("STAWKA")).AppendChild(XMLDok.CreateTextNode(vat_Symbol))

                    node_Ceny = node_4.AppendChild(XMLDok.CreateElement("CENY")) 'ceny_Pozycje//////////////////////////////////////////////////////////////////////////////
                    Dim ceny_CenaPoRabacie As Decimal
                    ' The implicit conversion from the row value throws on DBNull. The error lands
                    ' in the second Catch and no file is saved.
                    ceny_CenaPoRabacie = row_poz!ob_CenaNettoPoR
                    ' The "#0.00" format always gives at least one integer digit and exactly two
                    ' decimals, so 0.5 becomes 0.50. A comma decimal separator becomes a dot.
                    node_Ceny.AppendChild(XMLDok.CreateElement("PO_RABACIE_PLN")).AppendChild(XMLDok.CreateTextNode(ceny_CenaPoRabacie.ToString("#0.00").Replace(",", ".")))

                    il_ilosc = row_poz!IloscJMPozycji
                    ' The quantity gets three decimals and a dot separator. For example, 2.5
                    ' becomes "2.500".
                    node_4.AppendChild(XMLDok.CreateElement("ILOSC")).AppendChild(XMLDok.CreateTextNode(il_ilosc.ToString("#0.000").Replace(",", ".")))

                    ' The unit is cut to 10 characters and cleaned, then passed through
                    ' sgt2tarkus_jm before it is written.
                    il_jm = If(IsDBNull(row_poz!JMPozycji), "", Strings.Left(row_poz!JMPozycji.ToString, 10))
                    For Each ZZ As String In ZnakiZabronione
                        il_jm = il_jm.Replace(ZZ, " ")
                    Next
                    node_4.AppendChild(XMLDok.CreateElement("JM")).AppendChild(XMLDok.CreateTextNode(sgt2tarkus_jm(il_jm)))

                    nr_pozycji += 1
                End If
            Next
            ' The VAT table adds one LINIA_VAT per DtVat row. Unlike the items, it has no "NP"
            ' fallback for an empty symbol.
            node_3 = node_Dokument.AppendChild(XMLDok.CreateElement("TABELKA_VAT"))

            Dim VtNetto As Decimal
            Dim VatWalutowy As Decimal
            For Each row As DataRow In DtVat.Rows
                node_4 = node_3.AppendChild(XMLDok.CreateElement("LINIA_VAT"))
                node_5 = node_4.AppendChild(XMLDok.CreateElement("STAWKA_VAT"))
                vat_Symbol = row!vat_symbol.ToString
                node_5.AppendChild(XMLDok.CreateElement("STAWKA")).AppendChild(XMLDok.CreateTextNode(vat_Symbol))
                ' The value is converted through its string form, so parsing follows the current
                ' culture. An empty value throws and ends the method with False.
                VatWalutowy = CType(row!vt_WartVat.ToString, Decimal)
                VtNetto = CType(row!vt_WartNetto.ToString, Decimal)
                node_4.AppendChild(XMLDok.CreateElement("NETTO")).AppendChild(XMLDok.CreateTextNode(VtNetto.ToString("#0.00").Replace(",", ".")))
                node_4.AppendChild(XMLDok.CreateElement("VAT_WAL")).AppendChild(XMLDok.CreateTextNode(VatWalutowy.ToString("#0.00").Replace(",", ".")))
            Next
            ' ATRYBUTY is always written, with no content.
            node_Dokument.AppendChild(XMLDok.CreateElement("ATRYBUTY"))

        Catch ex As Exception
            blad("Błąd tworzenia zawartości pozycji XML", ex, Nothing, Nothing)
            Return False
        End Try

        Try
            XMLDok.Save(PlikXML)
            ' After a successful save the method waits 100 ms before returning True.
            Threading.Thread.Sleep(100)
        Catch ex As Exception
            blad("Błąd zapisu pliku XML", ex, Nothing, Nothing)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' The file list is sorted by PoleSQL, which is used as the recipient address, so entries for
    ''' the same recipient sit next to each other. Each run of equal addresses becomes one MAPI
    ''' message with all its files attached (NazwaPola). The SlownikSelect texts are listed in the
    ''' message body. When the view is reloaded afterwards, it reflects any changes.
    ''' </summary>
    Private Sub bt_Email_Click(sender As Object, e As EventArgs) Handles bt_Email.Click
        Dim Wiadomosc As MelreDex.SendFileTo.MAPI = Nothing
        Dim ListaDokumentow As String = ""
        Dim NowyMail As Boolean = True
        Dim AdresatGrupy As String = ""
        Dim DtListaPlikow As List(Of PolaWlasne) = GenerujPliki(bt_generuj)

        DtListaPlikow.Sort(Function(x, y) x.PoleSQL.CompareTo(y.PoleSQL))

        For k As Integer = 0 To DtListaPlikow.Count - 1
            With DtListaPlikow(k)
                If NowyMail Then
                    Wiadomosc = New MelreDex.SendFileTo.MAPI
                    ' An empty address still opens a message, just without a To recipient.
                    If Not String.IsNullOrEmpty(.PoleSQL) Then Wiadomosc.AddRecipientTo(.PoleSQL)
                    AdresatGrupy = .PoleSQL
                    NowyMail = False
                End If
                Wiadomosc.AddAttachment(.NazwaPola)
                ListaDokumentow &= .SlownikSelect & NewLine(1)
                ' A message is sent when the current entry is the last one or the next entry has a
                ' different address. For example, with sorted addresses a, a, b: k=1 sends one
                ' message with two files to a, and k=2 sends one to b. A nonzero result from
                ' SendMailPopup stops the loop, and the remaining groups are not sent.
                If k = DtListaPlikow.Count - 1 OrElse String.Compare(AdresatGrupy, DtListaPlikow(k + 1).PoleSQL) <> 0 Then
                    If Wiadomosc.SendMailPopup("Eksport elektroniczny faktur z firmy: " & DtPodmiot.Rows(0).Item("adr_nazwa").ToString, "Witam!" & NewLine(1) & "W załączeniu eksport faktur:" & NewLine(1) & ListaDokumentow) <> 0 Then Exit For
                    ListaDokumentow = ""
                    NowyMail = True
                End If
            End With
        Next

        lk_Odswiez_LinkClicked(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Formats with two decimals and a dot, then cuts the result to 11 characters. For example,
    ''' 1234.5 gives "1234.50", while 123456789 gives "123456789.0" because the twelfth character is
    ''' dropped.
    ''' </summary>
    Private Function nFormat(ByVal n As Decimal) As String
        Return Strings.Left(n.ToString("0.00").Replace(",", "."), 11)
    End Function

    Private Sub ZakończToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ZakończToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub OProgramieToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OProgramieToolStripMenuItem.Click
        Dim fm As New fm_about
        fm.init(False, True)
        fm.Dispose()
    End Sub

    ''' <summary>
    ''' Startup order matters: each step needs the connection or login from the step before it.
    ''' Every failure branch uses End after DoEvents, so the whole process stops.
    ''' </summary>
    Private Sub Form1_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim fm As New fm_konfiguracja_bazy

        Me.Activate()
        Me.Refresh()

        lb_status.Text = "Zaloguj się"
        lb_status.Visible = True
        pg1.Visible = False

        Application.DoEvents()

        If Not fm.Init(Me, fm_konfiguracja_bazy.RodzajUzyciaEnum.LoginGT, reg_proj, Reg_Proj_XML, fm_konfiguracja_bazy.RodzajBazLoginEnum.Wszystkie, "", "", "", False, fm_konfiguracja_bazy.ZapiszWybranaBazeEnum.NieZapisujWybranejBazy) Then
            Application.DoEvents() : End
        End If               'Baza SQL

        ' If com_dll is set, the user's credentials come from the configuration form. Otherwise
        ' the dialog is shown, and GTUserId -1 marks that the GT login at the next block is still
        ' needed.
        If fm.com_dll Then
            Myconn.GTUserId = fm.com_GTUserID
            Myconn.GTUserNazwiskoImie = fm.com_GTUserNazwiskoImie
            Myconn.GTUserHaslo = fm.com_GTUserPasswd
        Else
            fm.ShowDialog(Me)
            Myconn.GTUserId = -1
        End If

        If Not fm.fmResult Then Application.DoEvents() : End

        fm.UstawSQLDaneBaza(Myconn)
        fm.Dispose()

        If Not UstawSQL(Myconn, reg_proj, Me) Then Application.DoEvents() : End

        If Not LicInfo.ReadLicenseDB(Myconn.SqlConn, False, "", False) Then Application.DoEvents() : End

        ' The message shows the required version as "1." followed by GTWersjaMin.
        If Myconn.GTWersja < GTWersjaMin Then blad("Wersja GT starsza niż wymagana 1." & GTWersjaMin.ToString & ". Dalsza praca nie możliwa.", Nothing, Nothing, Nothing) : Myconn.SqlConn.Close() : Application.DoEvents() : End

        If Myconn.GTUserId = -1 Then 'Wczytywanie z dll (false jesli jest)
            Dim fm_logowanie As New GT_Login

            If fm_logowanie.Init(Myconn.SqlConn, Reg_Proj_XML, False, -1, "") Then
                fm_logowanie.ShowDialog(Me)

                ' A negative fmResult means the login was not completed, and the program ends.
                If fm_logowanie.fmResult >= 0 Then
                    fm_logowanie.UstawUzytkownikGT(Myconn)
                Else
                    Myconn.SqlConn.Close() : Application.DoEvents() : End
                End If
            Else
                Myconn.SqlConn.Close() : Application.DoEvents() : End
            End If
        End If

        ' A failed NIP check does not stop the program. It only sets demo, which the next call
        ' takes into account.
        If Not SprawdzNip(Myconn.SqlConn, okNip, False, Nothing) Then demo = True

        If Not SprawdzWersjaDemoCzasowa(ProgramNumer, demo, WersjaDoPisania, WersjaUprawenien, Myconn.SqlConn, reg_proj, DemoData, Licencja_Numer, lb_demo, okNip, False, "<c><b>Aktywowano czasową wersję próbną programu <RegProj></b><cr>Wersja DEMO aktywna do dnia: <DemoData><cr>Po minięciu okresu testowego funkcjonalność programu zostanie ograniczona do pracy z podmiotem DEMO o NIP 111-11-11-111", "<c><b>Uruchomiono wersję testową programu.</b><cr>Program będzie działał bez ograniczeń do dnia: <DemoData>", "<c><b>Uruchomiono wersję DEMO programu. Minął czas testowy.</b><cr>Program bez ograniczeń działa tylko z podmiotem DEMO o numerze NIP 111-11-11-111") Then Myconn.SqlConn.Close() : Application.DoEvents() : End

        ' A WersjaUprawenien of 999 or more sets the workstation count to 255.
        If WersjaUprawenien >= 999 Then Liczba_Stanowisk = 255

        If Not InitForm() Then Myconn.SqlConn.Close() : Application.DoEvents() : End

        lb_status.Text = "Zalogowano"
        lk_Odswiez_LinkClicked(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Shows the configuration dialog modally and disposes it. Unlike the _1 handler, it does not
    ''' reload the view.
    ''' </summary>
    Private Sub KonfiguracjaToolStripMenuItem_Click(sender As Object, e As EventArgs)
        Dim fm As New fm_konfiguracja
        fm.ShowDialog(Me)
        fm.Close()
        fm.Dispose()
    End Sub

    Private Sub KonfiguracjaToolStripMenuItem_Click_1(sender As Object, e As EventArgs) Handles KonfiguracjaToolStripMenuItem.Click
        Dim fm As New fm_konfiguracja
        fm.ShowDialog(Me)
        fm.Close()
        fm.Dispose()

        lk_Odswiez_LinkClicked(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Flips the Zaznacz checkbox of each selected row that has a dok_id. A DBNull mark counts as
    ''' False, so it becomes True. Rows without dok_id are left unchanged.
    ''' </summary>
    Private Sub WybierzZaznaczone()
        Dim zaznacz As Boolean = False

        For Each row As DataGridViewRow In dgv_dok.SelectedRows
            If row.Selected Then
                If Not IsDBNull(row.Cells("dok_id").Value) Then
                    If IsDBNull(row.Cells("Zaznacz").Value) Then
                        zaznacz = False
                    Else
                        zaznacz = CType(row.Cells("Zaznacz").Value, Boolean)
                    End If
                    zaznacz = Not zaznacz
                    row.Cells("Zaznacz").Value = zaznacz
                End If
            End If
        Next

        ' Cell 0 of every row is refreshed, not just the changed rows, so the grid shows the new
        ' marks.
        For i As Integer = 0 To dgv_dok.Rows.Count - 1
            dgv_dok.UpdateCellValue(0, i)
        Next

    End Sub

End Class
