Imports System.Reflection

''' <summary>
''' Zadania okna głównego od startu: wersja bazy, lista i filtry, szukanie F8, zaznaczanie, katalog
''' eksportu, okres zapamiętany przy zamknięciu. Demo: w ostatnich 30 dniach dokumenty 2-7 (FS, FSd, KFS).
''' </summary>
<Collection("Program")>
Public Class ListaTests
    ''' <summary>
    ''' P is the one fixture shared by every class in the Program collection, so all tests drive the
    ''' same open Form1 and the same database. State left by one test is seen by the next, and
    ''' several tests undo their changes in Finally blocks.
    ''' </summary>
    Private ReadOnly P As ProgramFixture
    Private ReadOnly F As Form1
    ''' <summary>
    ''' This is the expected list in the exact format that Lista and Zaznaczone produce: ascending
    ''' ids joined by commas, with no spaces. With the 30-day period and every other filter set to
    ''' any, the grid shows these six documents.
    ''' </summary>
    Private Const Wszystkie As String = "2,3,4,5,6,7"

    Public Sub New(p As ProgramFixture)
        Me.P = p
        F = p.Okno
    End Sub

    ''' <summary>
    ''' Sql opens its own connection on each call, separate from the form's connection, and fails
    ''' the test when sql_Exec returns False.
    ''' </summary>
    Private Shared Sub Sql(polecenie As String)
        Using c As New SqlClient.SqlConnection(ProgramFixture.Polaczenie)
            c.Open()
            Assert.True(sql_Exec(c, True, polecenie, Nothing, Nothing, Nothing, 30))
        End Using
    End Sub

    ''' <summary>Id dokumentów w siatce (rosnąco).</summary>
    Private Function Lista() As String
        ' Lista reads the rows the grid currently displays, so it reflects filters and search.
        ' Sorting makes the comparison independent of the grid's sort order. An empty grid gives
        ' "".
        Return String.Join(",", P.Siatka.Rows.Cast(Of DataGridViewRow).Select(Function(w) CInt(w.Cells("dok_id").Value)).OrderBy(Function(i) i))
    End Function

    Private Shared Function Zaznaczone() As String
        ' Zaznaczone reads the shared DtDok table rather than the grid, so checked rows still
        ' count while a search hides them. The search test relies on this.
        Return String.Join(",", Form1.DtDok.Rows.Cast(Of DataRow).Where(Function(r) CBool(r("Zaznacz"))).Select(Function(r) CInt(r("dok_id"))).OrderBy(Function(i) i))
    End Function

    Private Function Wiersz(dokId As Integer) As DataGridViewRow
        ' First throws when the document is not displayed, which fails the test at that point.
        Return P.Siatka.Rows.Cast(Of DataGridViewRow).First(Function(w) CInt(w.Cells("dok_id").Value) = dokId)
    End Function

    ''' <summary>Chronione procedury siatki (mysz, klawiatura) z argumentem zdarzenia, po kolei.</summary>
    Private Sub Siatka(ParamArray zdarzenia() As Tuple(Of String, EventArgs))
        ' The protected On* methods of Control are invoked on the grid by reflection, so the
        ' grid's own mouse and keyboard handling runs without real input messages. The tuples must
        ' come in the order real input would produce them.
        For Each z In zdarzenia
            GetType(Control).GetMethod(z.Item1, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(P.Siatka, {z.Item2})
        Next
    End Sub

    ''' <summary>Zdarzenie myszy w środku komórki (kliknięcia: 2 dla drugiego kliknięcia dwukliku).</summary>
    Private Function Mysz(metoda As String, kolumna As String, dokId As Integer, Optional klikniecia As Integer = 1) As Tuple(Of String, EventArgs)
        ' The event point is the cell's centre in grid client coordinates. For example, a cell
        ' with X=100 and Width=41 gives x = 100 + 41 \ 2 = 120.
        Dim r = P.Siatka.GetCellDisplayRectangle(P.Siatka.Columns(kolumna).Index, Wiersz(dokId).Index, False)
        Return Tuple.Create(Of String, EventArgs)(metoda, New MouseEventArgs(MouseButtons.Left, klikniecia, r.X + r.Width \ 2, r.Y + r.Height \ 2, 0))
    End Function

    ''' <summary>Ostatnie 30 dni, pozostałe filtry dowolne, pusty log eksportu, odświeżenie linkiem Odśwież.</summary>
    Private Sub ListaPelna()
        ' The export log is emptied so that no document counts as exported before the list
        ' reloads.
        Sql("DELETE FROM dbo.ralsaza_LogWysylki")
        ' Closing the F8 panel stops a search left by an earlier test from narrowing the list.
        P.Wywolaj("bt_F8_Zamknij_Click", Nothing, Nothing)
        F.CmbM_Okres.ZmienOkresWyswietlany(enumWyborDatyOkresy.Ostatnie30Dni, Date.MinValue, Date.MinValue, True)
        ' The warehouse ComboMenuBox sits in the private field cmbM of CmbM_Mag and is reached
        ' through reflection.
        ProgramFixture.Pole(Of ComboMenuBox)(F.CmbM_Mag, "cmbM").WybierzDowolny()
        F.opc_TypDok.ZaznaczID(-1, True)
        For Each c In {F.cmbM_Flaga, F.cmbM_Kat, F.cmbM_Eksport, F.cmbM_GrupaKh, F.cmbM_CechaKh}
            c.WybierzDowolny()
        Next
        ' The assertion guards every later step: if the demo data in the last 30 days is not
        ' exactly documents 2 to 7, tests stop here.
        P.Wywolaj("lk_Odswiez_LinkClicked", F.lk_Odswiez, Nothing)
        Assert.Equal(Wszystkie, Lista())
    End Sub

    <Fact>
    Public Sub StartNaBazieZapisanejStarszaWersjaPytaIPoTakZapisuje161()
        ' Saving 160 as the stored version makes InitForm treat the database as saved by an older
        ' version. Komunikaty answers the resulting question with Yes.
        Form1.konf.VMoney4 = 160
        Form1.konf.WriteConfig(Nothing)
        Form1.RodzajEksportow.Clear()
        Dim teksty = ProgramFixture.Komunikaty(Sub() Assert.True(F.InitForm()), "Yes")
        Assert.Contains(teksty, Function(t) t.Contains("Uruchomiono nowszą wersję programu"))
        ' A fresh Konfiguracja_RALSAZA is read through the form's connection, which shows that 161
        ' was written to the database and not only set in memory.
        Assert.Equal(161D, New Konfiguracja_RALSAZA(Form1.Myconn.SqlConn, 0, Form1.ProgramNumer, Nothing).VMoney4)
    End Sub

    <Fact>
    Public Sub FiltryZawezajaListeAOdswiezenieZostawiaWybranyWiersz()
        ' Document 3 gets status 2 so that its status icon and tooltip can be checked below. The
        ' Finally block sets it back to 1.
        Try
            Sql("UPDATE dbo.dok__Dokument SET dok_Status=2 WHERE dok_Id=3")
            ListaPelna()
            ' This log row for document 2 marks it as exported. Export filter 1 then yields "2",
            ' and filter 2 yields the other five.
            Sql("INSERT INTO dbo.ralsaza_LogWysylki (dml_PrgId,dml_Rodzaj,dml_DokId,dml_DateTime,dml_Status) VALUES (47,4,2,GETDATE(),1)")
            Dim mag = ProgramFixture.Pole(Of ComboMenuBox)(F.CmbM_Mag, "cmbM")
            ' Po każdym filtrze "dowolny" (-1) wraca pełna lista; flaga wybiera po numerze (1 w FS i w KFS).
            For Each krok In {Tuple.Create(F.cmbM_Eksport, 1, "2"), Tuple.Create(F.cmbM_Eksport, 2, "3,4,5,6,7"), Tuple.Create(mag, 2, ""),
                              Tuple.Create(F.cmbM_Flaga, 1, "2,7"), Tuple.Create(F.cmbM_Flaga, 0, "3,4,5,6"), Tuple.Create(F.cmbM_Kat, 1, "2"),
                              Tuple.Create(F.cmbM_GrupaKh, 1, "2,5,7"), Tuple.Create(F.cmbM_CechaKh, 3, "3"), Tuple.Create(F.cmbM_CechaKh, 0, "6")}
                ' WybierzOpcjeID returns False when the option id does not exist. Each step
                ' selects an option, checks the list, then resets that combo to any and expects
                ' the full list, so the steps do not depend on each other. For example, flag 0
                ' leaves 3,4,5,6: the documents without flag 1.
                Assert.True(krok.Item1.WybierzOpcjeID(krok.Item2))
                Assert.Equal(krok.Item3, Lista())
                krok.Item1.WybierzDowolny()
                Assert.Equal(Wszystkie, Lista())
            Next
            ' Changing the period alone reloads the list: the last 7 days contain only 5 and 7.
            F.CmbM_Okres.ZmienOkresWyswietlany(enumWyborDatyOkresy.Ostatnie7Dni, Date.MinValue, Date.MinValue, False)
            Assert.Equal("5,7", Lista())
            F.opc_TypDok.ZaznaczID(393216, True)
            ' F5 reloads with the type option selected above, leaving only document 7.
            P.Wywolaj("Form1_KeyDown", F, New KeyEventArgs(Keys.F5))
            Assert.Equal("7", Lista())
            ListaPelna()
            ' After the full reload the counter label ends in " 6", one for each of documents 2 to
            ' 7.
            Assert.EndsWith(" 6", F.lb_IloscDok.Text)
            Dim obrazki = {Tuple.Create(3, "Status", "A - dokument unieważniony"), Tuple.Create(6, "Typ", "faktura detaliczna (FSd)"),
                           Tuple.Create(2, "flw", "Do wysyłki"), Tuple.Create(7, "flw", "Wysłać oryginał")}
            For Each o In obrazki
                ' For image columns the formatted value is an Image, and the description is
                ' carried only in the cell's ToolTipText.
                Assert.IsAssignableFrom(Of Drawing.Image)(Wiersz(o.Item1).Cells(o.Item2).FormattedValue)
                Assert.Equal(o.Item3, Wiersz(o.Item1).Cells(o.Item2).ToolTipText)
            Next
            ' Document 6 is made current before F5. The asserts show that the reload keeps that
            ' document as the current, selected row.
            P.Siatka.CurrentCell = Wiersz(6).Cells("Data")
            P.Wywolaj("Form1_KeyDown", F, New KeyEventArgs(Keys.F5))
            Assert.Equal(6, CInt(P.Siatka.CurrentRow.Cells("dok_id").Value))
            Assert.True(P.Siatka.CurrentRow.Selected)
        Finally
            Sql("UPDATE dbo.dok__Dokument SET dok_Status=1 WHERE dok_Id=3")
        End Try
    End Sub

    <Fact>
    Public Sub OdswiezeniePoBledzieZapytaniaZnowuWczytujeListe()
        ' The list is loaded first so that the failed refresh starts from a filled grid.
        ListaPelna()
        Try
            ' With sl_Kategoria renamed, the list query fails and exactly one message is shown.
            ' The Finally block restores the name even if the assertion fails.
            Sql("ALTER TABLE dbo.sl_Kategoria RENAME TO sl_Kategoria_x")
            Dim k = ProgramFixture.Komunikaty(Sub() P.Wywolaj("lk_Odswiez_LinkClicked", F.lk_Odswiez, Nothing))
            Assert.Contains("Błąd przygotowania tabeli dokumentów", Assert.Single(k))
        Finally
            Sql("ALTER TABLE dbo.sl_Kategoria_x RENAME TO sl_Kategoria")
        End Try
        ' A normal refresh after the error must bring back the full list, so a failed load does
        ' not leave the form unable to reload.
        P.Wywolaj("lk_Odswiez_LinkClicked", F.lk_Odswiez, Nothing)
        Assert.Equal(Wszystkie, Lista())
    End Sub

    <Fact>
    Public Sub SzukanieF8ZawezaListeAZaznaczanieDotyczyWidocznych()
        ListaPelna()
        P.Wywolaj("Form1_KeyDown", F, New KeyEventArgs(Keys.F8))
        Assert.True(F.PanelF8.Visible)
        F.tx_F8.Text = "lipy"
        ' Enter in the search box applies the text. "lipy" matches documents 2, 5 and 7.
        P.Wywolaj("tx_F8_KeyDown", F.tx_F8, New KeyEventArgs(Keys.Enter))
        Assert.Equal("2,5,7", Lista())
        ' Select all checks only the visible rows, so clearing the search brings back all six rows
        ' while only 2, 5 and 7 stay checked.
        F.ZaznaczWszystkieToolStripMenuItem.PerformClick()
        F.bt_F8_Czysc.PerformClick()
        Assert.Equal("", F.tx_F8.Text)
        Assert.Equal(Wszystkie, Lista())
        Assert.Equal("2,5,7", Zaznaczone())
        ' After Escape hides the panel, the form's CancelButton must be bt_zamknij again.
        P.Wywolaj("tx_F8_KeyDown", F.tx_F8, New KeyEventArgs(Keys.Escape))
        Assert.False(F.PanelF8.Visible)
        Assert.Same(F.bt_zamknij, F.CancelButton)
    End Sub

    <Fact>
    Public Sub ZaznaczanieKliknieciemDwuklikiemSpacjaIMenu()
        ListaPelna()
        ' A full click in the Zaznacz checkbox column checks document 3.
        Siatka(Mysz("OnMouseDown", "Zaznacz", 3), Mysz("OnMouseUp", "Zaznacz", 3), Mysz("OnMouseClick", "Zaznacz", 3))
        ' After this click and double-click sequence on the Nazwa column, document 4 ends up
        ' checked.
        Siatka(Mysz("OnMouseDown", "Nazwa", 4), Mysz("OnMouseUp", "Nazwa", 4), Mysz("OnMouseClick", "Nazwa", 4),
               Mysz("OnMouseDown", "Nazwa", 4, 2), Mysz("OnMouseDoubleClick", "Nazwa", 4, 2), Mysz("OnMouseUp", "Nazwa", 4, 2))
        P.Siatka.CurrentCell = Wiersz(5).Cells("Zaznacz")
        ' Space on the current checkbox cell toggles document 5. EndEdit commits the cell edit to
        ' DtDok, which Zaznaczone reads.
        Siatka(Tuple.Create(Of String, EventArgs)("OnKeyDown", New KeyEventArgs(Keys.Space)), Tuple.Create(Of String, EventArgs)("OnKeyUp", New KeyEventArgs(Keys.Space)))
        P.Siatka.EndEdit()
        Assert.Equal("3,4,5", Zaznaczone())
        ' Invert flips every row: with 3,4,5 checked, the result is 2,6,7.
        F.OdwrocZaznacznieToolStripMenuItem.PerformClick()
        Assert.Equal("2,6,7", Zaznaczone())
        ' Row 5 is still the current, selected row. This item adds it to the checked rows without
        ' clearing them: 2,6,7 becomes 2,5,6,7.
        F.WybierzZaznaczoneToolStripMenuItem.PerformClick()
        Assert.Equal("2,5,6,7", Zaznaczone())
        F.ZaznaczWszystkieToolStripMenuItem.PerformClick()
        Assert.Equal(Wszystkie, Zaznaczone())
        F.OdznaczWszystkieToolStripMenuItem.PerformClick()
        Assert.Equal("", Zaznaczone())
    End Sub

    ''' <summary>Generuj bez spełnionego warunku: brak plików, status jak przed, tekst pokazanej podpowiedzi.</summary>
    Private Function Odmowa() As String
        ' Odmowa expects GenerujPliki to return an empty list and leave the status label
        ' unchanged. It returns the text of the ToolTip's private tooltip_window, which holds the
        ' hint shown last.
        Dim status = F.lb_status.Text
        Assert.Empty(CType(P.Wywolaj("GenerujPliki", F.bt_generuj), List(Of PolaWlasne)))
        Assert.Equal(status, F.lb_status.Text)
        Return ProgramFixture.Pole(Of Control)(F.ToolTip1, "tooltip_window").Text
    End Function

    <Fact>
    Public Sub KatalogEksportuWpisanyIPodpowiedziGdyBrakWarunku()
        ' The subdirectory is removed first so that the first refusal sees a path that does not
        ' exist.
        Dim katalog = IO.Path.Combine(ProgramFixture.Katalog, "wpisany")
        If IO.Directory.Exists(katalog) Then IO.Directory.Delete(katalog, True)
        Try
            ListaPelna()
            P.Siatka.CurrentCell = Wiersz(5).Cells("Data")
            ' Space on document 5 checks it. The refusals below then come one by one, each step
            ' fixing the previous cause: missing folder, blank path, no export kind, nothing
            ' checked, empty list.
            P.Wywolaj("dgv_dok_KeyDown", P.Siatka, New KeyEventArgs(Keys.Space))
            F.tx_katalog.Text = katalog
            Assert.Equal("Katalog do eksportu plików nie istnieje", Odmowa())
            IO.Directory.CreateDirectory(katalog)
            ' A path of only a space counts as no folder chosen.
            F.tx_katalog.Text = " "
            Assert.Equal("Nie wybrano katalogu do eksportu plików", Odmowa())
            ' The trailing space is kept here, yet the files end up in the folder itself.
            F.tx_katalog.Text = katalog & " "
            ' Re-initialising the export-kind combo without entries triggers the export-kind hint.
            ' The loop then refills it with kind 4 selected.
            F.cmbM_RodzjaEksp.Init(F.lk_RodzajEksportu, False, "(dowolny)", False, "(brak)", False)
            Assert.Equal("Wybierz rodzaj eksportu", Odmowa())
            For Each r In Form1.RodzajEksportow
                F.cmbM_RodzjaEksp.Dodaj(r.NazwaPola, r.IDPola, r.IDPola = 4, Nothing, "")
            Next
            F.OdznaczWszystkieToolStripMenuItem.PerformClick()
            Assert.Equal("Nie zaznaczono dokumentów do eksportu", Odmowa())
            P.Wywolaj("Form1_KeyDown", F, New KeyEventArgs(Keys.F8))
            F.tx_F8.Text = "nie ma takiego"
            F.bt_F8_OK.PerformClick()
            ' A search that matches nothing empties the grid, giving "Brak danych", and no file is
            ' written.
            Assert.Equal("Brak danych", Odmowa())
            Assert.Empty(IO.Directory.GetFiles(katalog))
            F.bt_F8_Zamknij.PerformClick()
            P.Siatka.CurrentCell = Wiersz(5).Cells("Data")
            P.Wywolaj("dgv_dok_KeyDown", P.Siatka, New KeyEventArgs(Keys.Space))
            F.StartowyDir = AppDomain.CurrentDomain.BaseDirectory ' katalog programu (a nie testhosta)
            Dim pliki As List(Of PolaWlasne) = Nothing
            ' A successful run shows no message box. The returned NazwaPola values must equal the
            ' full paths of the created files, in the same order.
            Assert.Empty(ProgramFixture.Komunikaty(Sub() pliki = CType(P.Wywolaj("GenerujPliki", F.bt_generuj), List(Of PolaWlasne))))
            Assert.Equal(IO.Directory.GetFiles(katalog), pliki.Select(Function(p) p.NazwaPola))
        Finally
            ' The export folder and the empty export log are restored for later tests.
            F.tx_katalog.Text = ProgramFixture.Katalog
            Sql("DELETE FROM dbo.ralsaza_LogWysylki")
        End Try
    End Sub

    <Fact>
    Public Sub ZamkniecieZapamietujeOkresAStartGoPrzywracaZKatalogiem()
        Dim katalog = IO.Path.Combine(ProgramFixture.Katalog, "z_konfiguracji")
        IO.Directory.CreateDirectory(katalog)
        Try
            ' A custom three-day range is set before closing the form.
            F.CmbM_Okres.ZmienOkresWyswietlany(enumWyborDatyOkresy.Zakres, Date.Today.AddDays(-3), Date.Today, True)
            P.Wywolaj("Form1_Closed", F, EventArgs.Empty)
            ' The closing handler stores the current-month period in the registry, not the custom
            ' range.
            Assert.Equal(CInt(enumWyborDatyOkresy.BiezacyMiesiac), Form1.GetRegDataI(Form1.LRegNameOkres))
            Form1.SetRegData(Form1.LRegNameDir, katalog)
            Form1.RodzajEksportow.Clear()
            ' InitForm reads the period and folder back from the registry.
            Assert.Empty(ProgramFixture.Komunikaty(Sub() Assert.True(F.InitForm())))
            Assert.Equal(enumWyborDatyOkresy.BiezacyMiesiac, F.CmbM_Okres.WybranyRodzajOkresu)
            Assert.Equal(katalog, F.tx_katalog.Text)
        Finally
            ' The registry and form are set back to the fixture's 30-day period and test folder.
            Form1.SetRegData(Form1.LRegNameOkres, CInt(enumWyborDatyOkresy.Ostatnie30Dni))
            Form1.SetRegData(Form1.LRegNameDir, ProgramFixture.Katalog)
            F.CmbM_Okres.ZmienOkresWyswietlany(enumWyborDatyOkresy.Ostatnie30Dni, Date.MinValue, Date.MinValue, True)
            F.tx_katalog.Text = ProgramFixture.Katalog
        End Try
    End Sub
End Class
