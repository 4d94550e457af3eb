Imports System.Reflection

''' <summary>Zadania z menu: Plik > Konfiguracja (z flagą i kategorią), Pomoc > O programie i Licencja, nowa wersja.</summary>
<Collection("Program")>
Public Class KonfiguracjaTests
    Private ReadOnly P As ProgramFixture
    ''' <summary>
    ''' All database calls in these tests go through the program's own connection.
    ''' </summary>
    Private ReadOnly C As SqlClient.SqlConnection = Form1.Myconn.SqlConn

    ''' <summary>
    ''' Runs before each test. It sets konf fields and saves them with WriteConfig, so a
    ''' Konfiguracja_RALSAZA read fresh from the database starts from the same values. It also
    ''' points the stored folder at the fixture folder.
    ''' </summary>
    Public Sub New(p As ProgramFixture)
        Me.P = p
        ' Formaty 29 (bez EDI, które nie ma pola wyboru): zapis okna nie wymaga restartu.
        Dim k = Form1.konf
        k.VInt9 = 29 : k.VInt4 = 4 : k.VInt7 = -1 : k.VInt8 = -1 : k.VBool1 = True : k.VStr1 = "" : k.VStr2 = "DOSTAWCA1" : k.VInt5 = 0
        k.WriteConfig(Nothing)
        Form1.DokUwagiWidoczne = True
        Form1.SetRegData(Form1.LRegNameDir, ProgramFixture.Katalog)
    End Sub

    ''' <summary>Wybiera pozycję menu; otwarte (gotowe) okno T obsługuje akcją i zamyka (jak Anuluj).</summary>
    Private Shared Sub Okno(Of T As Form)(menu As ToolStripItem, gotowe As Func(Of T, Boolean), akcja As Action(Of T))
        ' The menu opens a modal form, so PerformClick blocks until that form closes. The timer
        ' started first keeps ticking inside the modal message loop. On a tick it finds the first
        ' open form of type T that passes gotowe, runs the action on it and closes it if it is
        ' still visible.
        Dim obsluzone As T = Nothing, blad As Exception = Nothing
        Using tm As New Timer With {.Interval = 100}
            AddHandler tm.Tick,
                Sub()
                    Dim f = Application.OpenForms.OfType(Of T)().FirstOrDefault(gotowe)
                    ' The timer keeps ticking until Using disposes it. This guard makes the action
                    ' run only once, for the first matching form.
                    If f Is Nothing OrElse obsluzone IsNot Nothing Then Exit Sub
                    obsluzone = f
                    Try
                        akcja(f)
                    Catch ex As Exception
                        blad = ex
                    End Try
                    ' If the action already closed the form, for example by clicking save or
                    ' cancel, it is not closed again.
                    If f.Visible Then f.Close()
                End Sub
            tm.Start()
            menu.PerformClick()
        End Using
        ' An exception thrown inside Tick would end up in the message loop. It is kept and
        ' rethrown here with its original stack trace, so the test fails at its own call.
        If blad IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(blad).Throw()
    End Sub

    Private Sub Konfiguracja(akcja As Action(Of fm_konfiguracja))
        ' A form counts as ready only once FormInited is set.
        Okno(P.Okno.KonfiguracjaToolStripMenuItem, Function(f) f.FormInited, akcja)
    End Sub

    Private Shared Function Link(f As fm_konfiguracja, nazwa As String) As List(Of String)
        ' Calls a private handler by name through reflection, with Nothing for sender and event
        ' args, and collects the messages it shows. A wrong name makes GetMethod return Nothing
        ' and the call throw.
        Return ProgramFixture.Komunikaty(Sub() GetType(fm_konfiguracja).GetMethod(nazwa, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {Nothing, Nothing}))
    End Function

    ''' <summary>Stwórz flagę: w oknie wyboru zapisuje numery (ujemne: bez obrazka) i wybiera podany numer.</summary>
    Private Shared Function StworzFlage(f As fm_konfiguracja, numer As Integer, numery As List(Of Integer)) As List(Of String)
        ' The timer waits for the picker to be visible with rows loaded. Because of the
        ' numery.Count guard it acts only once, so callers must pass an empty list. Each row is
        ' recorded as its number, signed by whether the image cell formatted to an Image: 6 with
        ' an image gives 6, without gives -6. If numer is found, that row is made current and OK
        ' is clicked; otherwise Cancel is clicked.
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick,
                Sub()
                    Dim w = Application.OpenForms.OfType(Of fm_WybierzFlage)().FirstOrDefault(Function(x) x.Visible AndAlso x.dgv.Rows.Count > 0)
                    If w Is Nothing OrElse numery.Count > 0 Then Exit Sub
                    ' Columns are looked up by the header texts that fm_WybierzFlage.UstawKolumny
                    ' sets, so changing those headers breaks this lookup.
                    Dim kol = w.dgv.Columns.Cast(Of DataGridViewColumn).ToDictionary(Function(k) k.HeaderText, Function(k) k.Index)
                    For Each r As DataGridViewRow In w.dgv.Rows
                        numery.Add(If(TypeOf r.Cells(kol("Flaga")).FormattedValue Is Drawing.Image, 1, -1) * CInt(r.Cells(kol("Numer flagi")).Value))
                    Next
                    Dim i = numery.IndexOf(numer)
                    If i >= 0 Then w.dgv.CurrentCell = w.dgv.Rows(i).Cells(kol("Numer flagi")) : w.bt_OK.PerformClick() Else w.bt_Anuluj.PerformClick()
                End Sub
            t.Start()
            ' The Link call stays inside Using, so the timer is alive while the modal picker is
            ' open.
            Return Link(f, "lk_StworzFlage_LinkClicked")
        End Using
    End Function

    Private Function Flagi() As String()
        Dim dt As New DataTable
        ' Returns "id:group:number" for each test flag, ordered by group.
        sql_Select(C, True, dt, "SELECT flg_Id, flg_IdGrupy, flg_Numer FROM dbo.fl__Flagi WHERE flg_Text='Wyeksportowany dokument' ORDER BY 2")
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", r.ItemArray)).ToArray()
    End Function

    ''' <summary>Usuwa flagi testów (także w liście flag FS programu); zwraca stan licznika id flag.</summary>
    Private Function BezFlagi() As Integer
        ' Deletes the test flags, reloads the program's cached list of group 4 flags and returns
        ' the identity counter for fl__Flagi. Tests use this as the baseline: counter+1 is the id
        ' of the next new flag.
        sql_Exec(C, True, "DELETE FROM dbo.fl__Flagi WHERE flg_Text IN ('Wyeksportowany dokument','Blokada')")
        sql_Select(C, True, Form1.DTFlagiFS, "SELECT flg_Id, flg_Numer, flg_Text FROM dbo.fl__Flagi WHERE flg_IdGrupy=4 ORDER BY flg_Text")
        Dim w As Object = Nothing
        sql_Select_Value(C, True, w, "SELECT ido_wartosc FROM dbo.ins_ident WHERE ido_nazwa='fl__Flagi'", "ido_wartosc")
        Return CInt(w)
    End Function

    ''' <summary>Tekst podpowiedzi pokazanej teraz przez ToolTip1 (okno podpowiedzi ToolTip w Mono).</summary>
    Private Shared Function Podpowiedz(f As fm_konfiguracja) As String
        ' Returns "" while the tooltip window is hidden.
        Dim w = ProgramFixture.Pole(Of Control)(f.ToolTip1, "tooltip_window")
        Return If(w.Visible, w.Text, "")
    End Function

    <Fact>
    Public Sub KonfiguracjaWczytujeIZapisujeUstawienia()
        ' After saving, a new Konfiguracja_RALSAZA is read from the database, so the checks prove
        ' the values were stored and not only kept in memory. VInt5 3 comes from SetSelectedID(3),
        ' and the hidden dok_Uwagi column follows from unchecking ch_KUwagi.
        Dim nowy = IO.Directory.CreateDirectory(IO.Path.Combine(ProgramFixture.Katalog, "konfiguracja")).FullName
        Konfiguracja(
            Sub(f)
                Assert.Equal({"tb_ogolne", "tb_intermarche", "tb_edixml", "tb_kamsoft", "tb_INGFaktoring"}, f.tbc.TabPages.Cast(Of TabPage).Select(Function(x) x.Name))
                Assert.Equal({ProgramFixture.Katalog, "Eksport do Kamsoft XML", "Kod GLN/ILN", "DOSTAWCA1"}, {f.tx_katalogExp.Text, f.cmb_DomyslEksp.Text, f.cmb_EDI_polekh.Text, f.tx_IM_kod_dostawcy.Text})
                ' And on Booleans evaluates every operand, so all five boxes must be checked.
                Assert.True(f.ch_KUwagi.Checked And f.ch_FormatIntermarche.Checked And f.ch_FormatKamsoft.Checked And f.ch_formatTarkus.Checked And f.ch_FormatINGFaktoring.Checked)
                Assert.False(f.ch_oznaczFlaga.Checked Or f.ch_oznaczKategoria.Checked)
                f.ch_KUwagi.Checked = False
                f.tx_IM_kod_dostawcy.Text = "DOST2"
                f.cmbD_Email.SetSelectedID(3)
                f.tx_katalogExp.Text = nowy
                f.bt_zapisz.PerformClick()
            End Sub)
        Dim k As New Konfiguracja_RALSAZA(C, 0, Form1.ProgramNumer, Nothing)
        Assert.False(k.VBool1)
        Assert.Equal({3, 29}, {k.VInt5, k.VInt9})
        Assert.Equal("DOST2", k.VStr2)
        Assert.Equal(nowy, Form1.GetRegDataS(Form1.LRegNameDir))
        Assert.False(P.Siatka.Columns("dok_Uwagi").Visible)
    End Sub

    <Fact>
    Public Sub KontroleZapisuPokazujaZakladkeIPodpowiedzAAnulujNicNieZmienia()
        Konfiguracja(
            Sub(f)
                f.tbc.SelectTab(f.tb_kamsoft)
                ' Three failed saves in a row. Each one must move to the tab holding the bad input
                ' and show its hint: a missing folder, then a seven-character symbol, then all
                ' formats switched off. Cancel at the end must change nothing in memory, in the
                ' database or in the registry.
                f.tx_katalogExp.Text = IO.Path.Combine(ProgramFixture.Katalog, "brak")
                f.bt_zapisz.PerformClick()
                Assert.Equal({"tb_ogolne", "Uzupełnij dane"}, {f.tbc.SelectedTab.Name, Podpowiedz(f)})
                f.tx_katalogExp.Text = IO.Path.GetTempPath()
                f.tx_kam_poleFi.Text = "ABCDEFG"
                f.bt_zapisz.PerformClick()
                Assert.Equal({"tb_kamsoft", "Zbyt długi symbol"}, {f.tbc.SelectedTab.Name, Podpowiedz(f)})
                f.tx_kam_poleFi.Text = ""
                f.ch_KUwagi.Checked = False
                For Each ch In {f.ch_FormatIntermarche, f.ch_FormatKamsoft, f.ch_formatTarkus, f.ch_FormatINGFaktoring}
                    ch.Checked = False
                Next
                f.bt_zapisz.PerformClick()
                Assert.Equal({"tb_ogolne", "Jeden z formatów musi zostać włączony"}, {f.tbc.SelectedTab.Name, Podpowiedz(f)})
                f.bt_anuluj.PerformClick()
            End Sub)
        ' VInt9 is checked both in memory and from a fresh read of the database.
        Assert.Equal({29, 29}, {Form1.konf.VInt9, New Konfiguracja_RALSAZA(C, 0, Form1.ProgramNumer, Nothing).VInt9})
        Assert.True(Form1.konf.VBool1 And Form1.DokUwagiWidoczne)
        Assert.Equal(ProgramFixture.Katalog, Form1.GetRegDataS(Form1.LRegNameDir))
    End Sub

    <Fact>
    Public Sub StworzFlageZakladaFlageWGrupach458IJaWybiera()
        ' The first new flag is expected to take the id right after the counter.
        Dim id = BezFlagi() + 1
        Dim numery As New List(Of Integer), drugi As List(Of String) = Nothing
        Konfiguracja(
            Sub(f)
                StworzFlage(f, 6, numery)
                Assert.Equal({"True", "Wyeksportowany dokument"}, {f.ch_oznaczFlaga.Checked.ToString, f.cmb_oznaczFlaga.Text})
                drugi = Link(f, "lk_StworzFlage_LinkClicked")
            End Sub)
        Assert.Equal({4, 5, 6, 7, 8, 9, 10}, numery)
        Assert.Equal({$"{id}:4:6", $"{id + 1}:5:6", $"{id + 2}:8:6"}, Flagi())
        Assert.Equal(id, Form1.konf.VInt7)
        Assert.Contains(drugi, Function(s) s.Contains("Flagi oznaczające Wyeksportowany dokument są założone"))
    End Sub

    <Fact>
    Public Sub StworzFlageWycofujeCalaTransakcjePrzyBledzie()
        Dim licznik = BezFlagi()
        ' Zajęte id trzeciej flagi (grupa 8): jej INSERT się nie uda.
        sql_Exec(C, True, "INSERT INTO dbo.fl__Flagi (flg_Id,flg_Numer,flg_Text,flg_IdGrupy,flg_Domyslna,flg_DomyslnyKomentarz) VALUES (" & licznik + 3 & ",99,'Blokada',6,0,'')")
        Dim teksty As List(Of String) = Nothing
        Konfiguracja(
            Sub(f)
                teksty = StworzFlage(f, 6, New List(Of Integer))
                Assert.False(f.ch_oznaczFlaga.Checked)
            End Sub)
        Assert.Contains(teksty, Function(s) s.Contains("Bład dodania flag własnych"))
        Assert.Empty(Flagi())
        Assert.Equal(licznik, BezFlagi())
        Assert.Equal(-1, Form1.konf.VInt7)
    End Sub

    <Fact>
    Public Sub StworzKategorieZakladaWyeksportowanyIJaWybiera()
        ' The row is deleted and the program's cached category list reloaded, so the first click
        ' has to create the category and the second finds it.
        sql_Exec(C, True, "DELETE FROM dbo.sl_Kategoria WHERE kat_Nazwa='Wyeksportowany'")
        sql_Select(C, True, Form1.DtKat, "SELECT kat_id, kat_Nazwa FROM dbo.sl_Kategoria WHERE kat_Typ=2 ORDER BY kat_Nazwa")
        Dim drugi As List(Of String) = Nothing
        Konfiguracja(
            Sub(f)
                Link(f, "lk_StworzKategorie_LinkClicked")
                Assert.Equal({"True", "Wyeksportowany"}, {f.ch_oznaczKategoria.Checked.ToString, f.cmb_oznaczKategoria.Text})
                drugi = Link(f, "lk_StworzKategorie_LinkClicked")
            End Sub)
        Dim id As Object = Nothing
        sql_Select_Value(C, True, id, "SELECT kat_Id FROM dbo.sl_Kategoria WHERE kat_Nazwa='Wyeksportowany' AND kat_Typ=2", "kat_Id")
        ' VInt8 must hold the id of the category the first click created.
        Assert.Equal(id, Form1.konf.VInt8)
        Assert.Contains(drugi, Function(s) s.Contains("Kategoria Wyeksportowany jest już założona"))
    End Sub

    <Fact>
    Public Sub OProgramieILicencjaPokazujaLicencjonowanaFirme()
        Dim opis As String = Nothing
        ' The About form's description is read from its private label lb_Opis. The licence item is
        ' then found by name under the Help menu.
        Okno(Of fm_about)(P.Okno.OProgramieToolStripMenuItem, Function(f) f.Visible, Sub(f) opis = ProgramFixture.Pole(Of Label)(f, "lb_Opis").Text)
        Assert.Contains("Wersja: 1.61", opis)
        Assert.Contains("Licencja dla: Firma Demo Sp. z o.o.", opis)
        Dim teksty = ProgramFixture.Komunikaty(Sub() P.Okno.PomocToolStripMenuItem.DropDownItems("LicencjaToolStripMenuItem").PerformClick())
        Assert.Contains(teksty, Function(s) s.Contains("Licencja dla: Firma Demo Sp. z o.o.") And s.Contains("NIP: 111-11-11-111"))
    End Sub

    <Fact>
    Public Sub NowaWersjaPokazujeObrazekIDajeSiePobracABezSerweraNic()
        ' Plik wersji tylko na 127.0.0.1, pod adresem UpdateUrl z App.config testów.
        Dim adres As New Uri(Configuration.ConfigurationManager.AppSettings("UpdateUrl"))
        ' Checks that the update URL points to the loopback host before any request is made, so
        ' the test never contacts an outside server.
        Assert.Equal("127.0.0.1", adres.Host)
        Dim serwer = IO.Directory.CreateDirectory(IO.Path.Combine(ProgramFixture.Katalog, "serwer")).FullName
        ' The version file is named after the last segment of the URL path. It names the program
        ' file, which is written next to it with known content.
        IO.File.WriteAllText(IO.Path.Combine(serwer, IO.Path.GetFileName(adres.AbsolutePath)), "<MelreDex><Wersja>162</Wersja><Plik>MelreDex.exe</Plik></MelreDex>")
        IO.File.WriteAllText(IO.Path.Combine(serwer, "MelreDex.exe"), "nowy program")
        Dim kat = IO.Directory.CreateDirectory(IO.Path.Combine(ProgramFixture.Katalog, "wersja")).FullName
        Dim pic = P.Okno.pic_NowaWersja
        ' Serwer plików jak stubs/update w README (osobny proces: HttpListener w procesie testów wywraca Mono).
        Dim python = Process.Start(New ProcessStartInfo("python3", "-m http.server " & adres.Port & " --bind 127.0.0.1 --directory """ & serwer & """") With {.UseShellExecute = False, .RedirectStandardError = True})
        Try
            ' Waits until a TCP connection to the port succeeds, so the update check does not race
            ' the server start.
            Assert.True(ProgramFixture.Czekaj(Function() Dziala(adres), 10))
            P.Okno.NowaWersja.SetUpPictureNewVersion(Nothing)
            Assert.True(ProgramFixture.Czekaj(Function() pic.Visible, 15))
            Assert.NotNull(pic.Image)
            ' The download must be saved with ".new" appended to the file name, inside the given
            ' folder.
            Assert.True(P.Okno.NowaWersja.DownloadUpdateFiles("", kat, Nothing))
            Assert.Equal("nowy program", IO.File.ReadAllText(IO.Path.Combine(kat, "MelreDex.exe.new")))
        Finally
            ' The server process is killed even when an assertion fails.
            python.Kill()
        End Try
        P.Okno.NowaWersja.SetUpPictureNewVersion(Nothing)
        ' With the server gone, a new check must leave the picture hidden, so Czekaj has to run
        ' out its wait.
        Assert.False(ProgramFixture.Czekaj(Function() pic.Visible, 3))
    End Sub

    ''' <summary>
    ''' A successful TCP connection counts as the server being up. Only SocketException gives False;
    ''' any other exception propagates to the caller.
    ''' </summary>
    Private Shared Function Dziala(adres As Uri) As Boolean
        Try
            Using New Net.Sockets.TcpClient(adres.Host, adres.Port)
                Return True
            End Using
        Catch ex As Net.Sockets.SocketException
            Return False
        End Try
    End Function
End Class
