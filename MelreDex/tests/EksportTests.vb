Imports System.IO
Imports System.Xml

''' <summary>
''' Zadania: eksport zaznaczonych dokumentów (Generuj) w każdym rodzaju i wysyłka E-mail. Każdy test
''' pisze do własnego katalogu; po teście konfiguracja, log i zmienione dane demo wracają do stanu startu.
''' </summary>
<Collection("Program")>
Public Class EksportTests
    Implements IDisposable

    Private ReadOnly P As ProgramFixture
    ''' <summary>
    ''' Each test instance gets its own folder, named with a fresh GUID under the fixture folder, so
    ''' files left by one test never appear in another test's Pliki() result. Dispose deletes the
    ''' folder recursively.
    ''' </summary>
    Private ReadOnly Katalog As String = Path.Combine(ProgramFixture.Katalog, "eksport_" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Holds the SQL statements that Dispose runs in the order they were added. The list starts
    ''' with the log cleanup, so every test leaves the log table empty. Tests add their undo
    ''' statement before they run the change, so the data is restored even when a later assertion
    ''' fails.
    ''' </summary>
    Private ReadOnly Przywroc As New List(Of String) From {"DELETE FROM dbo.ralsaza_LogWysylki"}

    ''' <summary>
    ''' xUnit builds a new instance for every test, so this runs before each test. Clearing the log
    ''' here makes Log() show only the rows written by the current test.
    ''' </summary>
    Public Sub New(p As ProgramFixture)
        Me.P = p
        Directory.CreateDirectory(Katalog)
        Exec("DELETE FROM dbo.ralsaza_LogWysylki")
        ' CodeBase is a URI, so LocalPath turns it into a file system path before the folder name
        ' is taken.
        P.Okno.StartowyDir = Path.GetDirectoryName(New Uri(GetType(Form1).Assembly.CodeBase).LocalPath) ' katalog MelreDex.exe z kamsoft_xsl.xsl
    End Sub

    ''' <summary>
    ''' Runs through the program's own select helper and fails the test at this point if the helper
    ''' reports an error. A database problem therefore shows up here rather than as an empty table
    ''' further on.
    ''' </summary>
    Private Shared Function Sql(zapytanie As String) As DataTable
        Dim t As New DataTable
        Assert.True(sql_Select(Form1.Myconn.SqlConn, True, t, zapytanie))
        Return t
    End Function

    Private Shared Sub Exec(zapytanie As String)
        Assert.True(sql_Exec(Form1.Myconn.SqlConn, True, zapytanie))
    End Sub

    ''' <summary>Rodzaje eksportu z logu (dml_Rodzaj) dla dokumentów, po dok_id.</summary>
    Private Shared Function Log() As String
        ' Produces "dokId:rodzaj" pairs joined by commas in a fixed order. For example, rows (2,4)
        ' and (3,4) give "2:4,3:4". An empty log gives "".
        Return String.Join(",", Sql("SELECT dml_DokId, dml_Rodzaj FROM dbo.ralsaza_LogWysylki ORDER BY dml_DokId, dml_Rodzaj").Rows.Cast(Of DataRow)().Select(Function(r) r(0) & ":" & r(1)))
    End Function

    ''' <summary>Lista okna (ostatnie 30 dni, każdy status eksportu), wybrany rodzaj, zaznaczone dokumenty, akcja; zwraca komunikaty.</summary>
    Private Function Eksport(rodzaj As Integer, akcja As Action, ParamArray dokumenty() As String) As List(Of String)
        ' The order of steps matters. Period and export filter are set first, then the private
        ' refresh handler rebuilds the grid, and only after that are rows checked. Checking rows
        ' before the refresh would be lost when the rows are rebuilt. WybierzOpcjeID must find the
        ' requested export kind, or the test stops here.
        P.Okno.CmbM_Okres.ZmienOkresWyswietlany(enumWyborDatyOkresy.Ostatnie30Dni, Date.MinValue, Date.MinValue, True)
        P.Okno.cmbM_Eksport.WybierzDowolny()
        P.Wywolaj("lk_Odswiez_LinkClicked", Nothing, Nothing)
        Assert.True(P.Okno.cmbM_RodzjaEksp.WybierzOpcjeID(rodzaj))
        P.Okno.tx_katalog.Text = Katalog
        For Each r As DataGridViewRow In P.Siatka.Rows
            ' Each row is set explicitly to True or False, so checks left over from an earlier
            ' test are cleared. The match is an exact string comparison on the "Dokum" cell.
            r.Cells("Zaznacz").Value = dokumenty.Contains(CStr(r.Cells("Dokum").Value))
        Next
        ' The action runs inside Komunikaty, which gives back the texts of the messages shown
        ' while the action ran. Callers compare that list.
        Return ProgramFixture.Komunikaty(akcja)
    End Function

    Private Function Generuj(rodzaj As Integer, ParamArray dokumenty() As String) As List(Of String)
        ' Generuj is Eksport with a click on the generate button as the action.
        Return Eksport(rodzaj, Sub() P.Okno.bt_generuj.PerformClick(), dokumenty)
    End Function

    Private Function Pliki() As String()
        ' File names are returned without the folder and in sorted order, so tests can compare
        ' them with fixed arrays.
        Return Directory.GetFiles(Katalog).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray()
    End Function

    <Fact>
    Public Sub KamsoftXml_PlikNaFaktureIKorekte_WTrybieDostawIZTransformata()
        Form1.konf.VMoney1 = 3 : Form1.konf.VBool7 = True
        File.WriteAllText(Path.Combine(Katalog, "FV_2_2026.xml"), "stary")

        ' Joining the messages and comparing with "" checks that none of the four documents
        ' produced any message.
        Assert.Equal("", String.Join("|", Generuj(4, "FS 2/2026", "FS 3/2026", "FS 4/2026", "KFS 1/2026")))

        Assert.Equal({"FV_2_2026.xml", "FV_2_2026_kopia.xml", "FV_3_2026.xml", "FV_4_2026.xml", "KV_1_2026.xml"}, Pliki())
        Assert.Equal("stary", File.ReadAllText(Path.Combine(Katalog, "FV_2_2026.xml")))
        ' XmlDocument.Load throws on malformed content, so loading these files also checks that
        ' each export is well-formed XML.
        Dim fs2 As XmlDocument = Wczytaj("FV_2_2026_kopia.xml"), fs3 As XmlDocument = Wczytaj("FV_3_2026.xml"), kfs As XmlDocument = Wczytaj("KV_1_2026.xml")
        Assert.Equal("xsl:stylesheet", fs2.DocumentElement.Name)
        Assert.Equal("xsl:template", fs2.DocumentElement.LastChild.Name)
        ' FS 2: nabywca = odbiorca i sprzedawca; pozycja 3 z dwóch dostaw daje 5 wierszy w trybie 3; dwie stawki VAT
        Assert.Equal(2, fs2.GetElementsByTagName("kontrahent").Count)
        Assert.Equal(5, fs2.GetElementsByTagName("pozycja").Count)
        Assert.Equal("5", fs2.GetElementsByTagName("liczba-poz")(0).InnerText)
        Assert.Equal(2, fs2.GetElementsByTagName("stawka").Count)
        ' The three id-knt values are compared in document order, so both the values and their
        ' order are fixed.
        Assert.Equal({"2", "3", "999999999"}, fs3.GetElementsByTagName("id-knt").Cast(Of XmlNode).Select(Function(n) n.InnerText).ToArray())
        ' FS 2 w PLN po kursie 1 i w cenach netto: -pln tylko w nagłówku, nie w stawkach; rodzaj ceny N
        Assert.Equal(1, fs2.GetElementsByTagName("wartosc-vat-pln").Count)
        Assert.Equal({"N"}, fs2.GetElementsByTagName("rodzaj-ceny").Cast(Of XmlNode).Select(Function(n) n.InnerText).Distinct())
        ' FS 4 w EUR (kurs 4,30) w trybie 3: wartości pozycji (po nagłówku) to ilość razy cena w walucie
        Dim fs4 As XmlDocument = Wczytaj("FV_4_2026.xml")
        ' Skip(1) drops the header's wartosc-netto, and Take(2) keeps the first two item values.
        Assert.Equal({"25.00", "120.00"}, fs4.GetElementsByTagName("wartosc-netto").Cast(Of XmlNode).Skip(1).Take(2).Select(Function(n) n.InnerText))
        Assert.Equal(1, fs4.GetElementsByTagName("waluta-kurs-data").Count)
        Assert.Equal("T", kfs.GetElementsByTagName("czy-korekta")(0).InnerText)
        Assert.Equal("FS 2/2026", kfs.GetElementsByTagName("nr-faktury-oryginalu")(0).InnerText)
        Assert.Equal("2:4,3:4,4:4,7:4", Log())
    End Sub

    Private Function Wczytaj(plik As String) As XmlDocument
        Dim d As New XmlDocument
        d.Load(Path.Combine(Katalog, plik))
        Return d
    End Function

    <Fact>
    Public Sub KamsoftXml_OdrzucaInnyRodzajIKorekteDoFakturyZbiorczej()
        ' Both undo statements are queued before the updates run, so Dispose restores documents 6
        ' and 7 even if an update or an assertion fails.
        Przywroc.Add("UPDATE dbo.dok__Dokument SET dok_Typ=2, dok_PodTyp=1 WHERE dok_Id=6")
        Przywroc.Add("UPDATE dbo.dok__Dokument SET dok_ParamKorygowany=131072 WHERE dok_Id=7")
        Exec("UPDATE dbo.dok__Dokument SET dok_Typ=6, dok_PodTyp=1 WHERE dok_Id=6") ' FSd 1 jako KFSn (393217)
        Exec("UPDATE dbo.dok__Dokument SET dok_ParamKorygowany=131074 WHERE dok_Id=7") ' KFS 1 do FSz

        Dim k = Generuj(4, "FSd 1/2026", "KFS 1/2026")

        ' The messages arrive in the program's own order, which is not the argument order: the
        ' correction comes first.
        Assert.Equal(2, k.Count)
        Assert.Contains("Dokument KFS 1/2026 nie jest obsługiwany w zakresie eksportu i zostanie pominięty. Nie jest obsługiwana korekta do faktury zbiorczej", k(0))
        Assert.Contains("Dokument FSd 1/2026 nie jest obsługiwany w zakresie eksportu i zostanie pominięty", k(1))
        ' Rejected documents leave neither a file nor a log row.
        Assert.Empty(Pliki())
        Assert.Equal("", Log())
    End Sub

    <Fact>
    Public Sub TarkusXml_PlikNaFakture_KorektaPominieta()
        Przywroc.Add("UPDATE dbo.dok_Pozycja SET ob_Jm='op.' WHERE ob_Id=7")
        Exec("UPDATE dbo.dok_Pozycja SET ob_Jm='m2' WHERE ob_Id=7")
        Dim kultura = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("pl-PL") ' przecinek dziesiętny
        Dim k As List(Of String)
        Try
            k = Generuj(8, "FS 3/2026", "KFS 1/2026")
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = kultura
        End Try

        ' A single message carries both the format name and the notice that the correction was
        ' skipped.
        Assert.Equal(1, k.Count)
        Assert.Contains("TARKUS", k(0))
        Assert.Contains("Dokument KFS 1/2026 nie jest obsługiwany", k(0))
        Assert.Equal({"FS_3_2026.xml"}, Pliki())
        Dim d As XmlDocument = Wczytaj("FS_3_2026.xml")
        Assert.Equal("3/2026", d.GetElementsByTagName("NUMER_PELNY")(0).InnerText)
        Assert.Equal(2, d.GetElementsByTagName("POZYCJA").Count)
        Assert.Equal(2, d.GetElementsByTagName("LINIA_VAT").Count)
        Assert.Equal({"12.50", "3.000", "Mx2"}, {"PO_RABACIE_PLN", "ILOSC", "JM"}.Select(Function(n) d.GetElementsByTagName(n)(0).InnerText))
        Assert.DoesNotContain(",", d.SelectSingleNode("//TABELKA_VAT").InnerText)
        Assert.Equal("3:8", Log())
    End Sub

    <Fact>
    Public Sub INGFaktoring_JedenPlikCsv_OdbiorcaZPolaWlasnego_NiepelnePominiete()
        Form1.konf.VMoney2 = 4 : Form1.konf.VBool6 = True ' pw_Pole 4: pwd_Tekst04 "Kod odbiorcy ING"; bez mnemonika

        Dim k = Generuj(16, "FS 2/2026", "KFS 1/2026", "FSd 1/2026")

        Assert.Equal(1, k.Count)
        Assert.Contains("Dokument FSd 1/2026 ma niepełne dane i zostanie pominięty", k(0))
        ' Assert.Single fails unless exactly one file exists, and returns its name.
        Dim plik = Assert.Single(Pliki())
        Assert.StartsWith("INGFaktoring ", plik)
        Dim wiersze = File.ReadAllLines(Path.Combine(Katalog, plik))
        Assert.Equal(2, wiersze.Length)
        ' Lines follow the invoice number. The correction 1/2026 comes first, and its last field
        ' holds the number of the corrected invoice. The plain invoice 2/2026 ends with an empty
        ' last field.
        Assert.StartsWith("ING-0001;1/2026;", wiersze(0))
        Assert.EndsWith(";PLN;2/2026", wiersze(0))
        Assert.StartsWith("ING-0001;2/2026;", wiersze(1))
        Assert.EndsWith(";PLN;", wiersze(1))
        ' The incomplete document gets no log row, only the message.
        Assert.Equal("2:16,7:16", Log())
    End Sub

    <Fact>
    Public Sub InterMarcheIEdiXml_PlikNaFakture_KodOdbiorcyZPolaRodzaju()
        Form1.konf.VInt1 = 1 : Form1.konf.VInt2 = 2 ' InterMarche: pwd_Tekst01 (GLN), EDI XML: pwd_Tekst02
        Dim wynik As List(Of PolaWlasne) = Nothing

        Dim k = Eksport(1, Sub() wynik = CType(P.Wywolaj("GenerujPliki", P.Okno.bt_generuj), List(Of PolaWlasne)), "FS 2/2026", "FS 3/2026", "FSd 1/2026")

        Assert.Contains("Dla dokumentu: FSd 1/2026 brak kodu odbiorcy. Eksport nie jest możliwy", Assert.Single(k))
        Dim lista = Pliki()
        Assert.Equal(2, lista.Length)
        ' Names start with the receiver code and then the supplier code. Sorting puts the lower
        ' receiver code first.
        Assert.StartsWith("5901234123457-DOSTAWCA1-", lista(0))
        Assert.StartsWith("5909876543210-DOSTAWCA1-", lista(1))
        Assert.Equal("5909876543210", Wczytaj(lista(1)).SelectSingleNode("/DOKUMENT/NAGLOWEK/KOD_ODBIORCY").InnerText)
        ' The result list is in the program's order, with document 3 before document 2. It is not
        ' the sorted file order.
        Assert.Equal({"3 " & Path.Combine(Katalog, lista(1)) & " biuro@hurtmed.example FS 3/2026", "2 " & Path.Combine(Katalog, lista(0)) & " apteka@lipy.example FS 2/2026"},
                     wynik.Select(Function(w) w.IDPola & " " & w.NazwaPola & " " & w.PoleSQL & " " & w.SlownikSelect))
        Assert.Equal("2:1,3:1", Log())

        Przywroc.Add("UPDATE dbo.pw_dane SET pwd_Tekst02='AP001' WHERE pwd_Id=1")
        Exec("UPDATE dbo.pw_dane SET pwd_Tekst02='AP/001' WHERE pwd_Id=1") ' znak niedozwolony w nazwie pliku
        ' No messages are expected. The log then gains "2:2" next to "2:1", so the same document
        ' exported in two kinds keeps one row per kind.
        Assert.Empty(Generuj(2, "FS 2/2026"))

        Assert.Single(Pliki(), Function(f) f.StartsWith("AP_001-DOSTAWCA1-"))
        Assert.Equal("2:1,2:2,3:1", Log())

        Przywroc.Add("UPDATE dbo.dok_Pozycja SET ob_VatId=4, ob_VatProc=0 WHERE ob_Id=9")
        Exec("UPDATE dbo.dok_Pozycja SET ob_VatId=1, ob_VatProc=23 WHERE ob_Id=9") ' FS 4: EUR, ceny netto, pozycja z VAT 23%
        Assert.Empty(Generuj(1, "FS 4/2026"))
        Assert.Equal("2.50", Wczytaj(Pliki().Single(Function(f) f.StartsWith("4012345000009-"))).SelectSingleNode("//POZYCJA/CENA_NET").InnerText)

        Form1.konf.VInt1 = 0 ' bez pola InterMarche kupujący bez kodu EDI dostaje swój komunikat
        ' Assert.Single checks that this run yields exactly one message.
        Assert.Contains("FSd 1/2026 brak kodu odbiorcy", Assert.Single(Generuj(2, "FSd 1/2026")))
    End Sub

    <Fact>
    Public Sub PoEksporcie_DokumentWyeksportowany_ZFlagaIKategoria()
        Przywroc.Add("UPDATE dbo.fl_Wartosc SET flw_IdFlagi=1, flw_Komentarz='' WHERE flw_IdObiektu=2")
        Przywroc.Add("DELETE FROM dbo.fl_Wartosc WHERE flw_IdObiektu=3")
        ' The CASE has no ELSE, so document 2 gets category 1 back and document 3 gets NULL.
        Przywroc.Add("UPDATE dbo.dok__Dokument SET dok_KatId=CASE dok_Id WHEN 2 THEN 1 END WHERE dok_Id IN (2,3)")
        Form1.konf.VInt7 = 2 : Form1.konf.VInt8 = 4 ' flaga "Zapłacone" (grupa 4), kategoria "Eksport"

        ' The returned messages are ignored. This test checks only the state after the export.
        Generuj(8, "FS 2/2026", "FS 3/2026") ' FS 2 ma już flagę, FS 3 nie ma

        ' The tooltip text is read from ToolTip's private window field through the fixture.
        Assert.Equal("Wygenerowane....", ProgramFixture.Pole(Of Control)(P.Okno.ToolTip1, "tooltip_window").Text)
        ' Each row reads "dok_Id group flag category". Exactly two rows mean each document ends up
        ' with one flag row. FS 2's existing flag is overwritten with group 4, flag 2 and category
        ' 4, not added a second time.
        Assert.Equal("2 4 2 4,3 4 2 4", String.Join(",", Sql("SELECT dok_Id, flw_IdGrupyFlag, flw_IdFlagi, dok_KatId FROM dbo.dok__Dokument JOIN dbo.fl_Wartosc ON flw_IdObiektu=dok_Id WHERE dok_Id IN (2,3) ORDER BY 1").Rows.Cast(Of DataRow)().Select(Function(r) String.Join(" ", r.ItemArray))))
        ' Filter option 1 must list both exported documents, FS 3 before FS 2. Option 2 must show
        ' no document with an id up to 3.
        Assert.True(P.Okno.cmbM_Eksport.WybierzOpcjeID(1))
        Assert.Equal({"FS 3/2026", "FS 2/2026"}, Form1.DtDok.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Dokum"))))
        Assert.True(P.Okno.cmbM_Eksport.WybierzOpcjeID(2))
        Assert.DoesNotContain(Form1.DtDok.Rows.Cast(Of DataRow)(), Function(r) CInt(r("dok_id")) <= 3)
    End Sub

    <Fact>
    Public Sub Email_JednaWiadomoscNaOdbiorce_ZJegoPlikami()
        Dim skrzynka = Path.Combine(Katalog, "poczta")
        ' The test reads every file that appears in this folder as one message.
        Environment.SetEnvironmentVariable("MAPI_OUTBOX", skrzynka)

        ' No messages are expected for the three documents.
        Assert.Empty(Eksport(4, Sub() P.Okno.bt_Email.PerformClick(), "FS 2/2026", "FS 3/2026", "FS 5/2026"))

        Dim wiadomosci = Directory.GetFiles(skrzynka).Select(Function(f) File.ReadAllLines(f)).ToList()
        ' Three documents produce two messages, one per recipient. Each recipient is then found by
        ' its To: line.
        Assert.Equal(2, wiadomosci.Count)
        Dim doApteki = Assert.Single(wiadomosci, Function(w) w.Contains("To: apteka@lipy.example <SMTP:apteka@lipy.example>"))
        Dim doHurtowni = Assert.Single(wiadomosci, Function(w) w.Contains("To: biuro@hurtmed.example <SMTP:biuro@hurtmed.example>"))
        ' Attachment lines are sorted before comparing, because their order within a message is
        ' not fixed.
        Assert.Equal({"Attachment: " & Path.Combine(Katalog, "FV_2_2026.xml") & " (FV_2_2026.xml)", "Attachment: " & Path.Combine(Katalog, "FV_5_2026.xml") & " (FV_5_2026.xml)"},
                     doApteki.Where(Function(l) l.StartsWith("Attachment:")).OrderBy(Function(l) l))
        Assert.Equal({"Attachment: " & Path.Combine(Katalog, "FV_3_2026.xml") & " (FV_3_2026.xml)"}, doHurtowni.Where(Function(l) l.StartsWith("Attachment:")))
    End Sub

    ''' <summary>
    ''' Runs the queued SQL in insertion order. It then sets the konf fields to fixed values rather
    ''' than to saved originals, resets the export filter to option 2 and removes the test folder
    ''' with everything in it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each s In Przywroc
            Exec(s)
        Next
        Dim k = Form1.konf
        k.VInt1 = 1 : k.VInt2 = 1 : k.VInt7 = -1 : k.VInt8 = -1 : k.VMoney1 = 1 : k.VMoney2 = 100001 : k.VBool6 = True : k.VBool7 = True
        P.Okno.cmbM_Eksport.WybierzOpcjeID(2)
        Directory.Delete(Katalog, True)
    End Sub
End Class
