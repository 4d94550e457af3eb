' Builds XML export files from sales documents and collects, for each file written, the document
' id, file path, buyer e-mail and document name so the caller can send them. Zapisz_KamsoftXML and
' Zapisz_EDIXML both take the field names chosen in konf, load buyer and document data through
' DaneNabywcyOdbiorcy and DaneDokumentu, and hand the tables to a writer function. After each
' successful file they log it with InsertLogWysylka. fs_KamsoftXMLKh writes one kontrahent
' element, with its bank accounts, into an XmlDocument that a writer has already started.
Imports ClosedXML.Excel
Imports System.IO
Imports System.Data.SqlClient
Imports InsERT
Imports System.Xml
Imports Wspolne_RALSAZA
Imports System.Security.Cryptography
Imports System.Web
Imports System.Drawing


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "XML KAMSOFT"
    ''' <summary>
    ''' Writes one XML file per supported document into PthDir and returns the list of files
    ''' created. If a configured field cannot be resolved, or no document is supported, the list is
    ''' empty. Documents that are skipped or fail still advance the progress bar.
    ''' </summary>
    Private Function Zapisz_KamsoftXML(ByVal LDokId As List(Of PolaWlasne), ByVal PthDir As String) As List(Of PolaWlasne)
        Dim DtDoc As New DataTable 'tabela z danymi dokumentu
        Dim DtPoz As New DataTable 'tabela z danymi pozycji dokumentów
        Dim DtKH As New DataTable 'dane slownika 
        Dim DtKHAdr As New DataTable 'dane kontrahenta/odbiorcy
        Dim DtZrodl As New DataTable 'dane zrodłowego magazynu
        Dim DtVat As New DataTable
        Dim DtSpr As New DataTable

        Dim IdDok As Integer
        Dim czyZaplacono As Boolean
        Dim LSPlikiUtworzone As New List(Of PolaWlasne)
        Dim FilePath As String

        Dim i As Integer
        Dim ile As Integer
        ' The default "''" keeps the column expression "ISNULL ('','') as kh_SymbolKamsoft" valid
        ' when no symbol field is configured, so the alias always exists for fs_KamsoftXMLKh.
        Dim PoleSymbolKamsoft As String = "''"
        Dim jmPlyB As String = ""
        Dim jmPlyS As String = ""
        Dim PolaPozycjiDodatkowe As String = ""

        Dim czyBrakPliku As Boolean = False

        Dim pok As PolaWlasne
        Dim nzwpliku As String

        'pobieranie nazw pól własnych
        If konf.VInt5 <> 0 AndAlso konf.VInt5 > -1000 Then
            ' A config id is used only when it is non-zero and above -1000. An id that no longer
            ' matches a field in its list aborts the whole export with an empty result, before any
            ' file is written.
            pok = LSPolaKEmail.Find(Function(p) p.IDPola = konf.VInt5)
            If pok IsNot Nothing Then
                FilePath = pok.PoleSQL
            Else
                blad("Brak pola własnego zapisanego w konfiguracji eksportu Email kontrahenta do wysyłki", Nothing, Nothing, Nothing)
                Return LSPlikiUtworzone
            End If
        End If
        If konf.VInt6 <> 0 AndAlso konf.VInt6 > -1000 Then
            pok = LSPolaKhKamsoft.Find(Function(p) p.IDPola = konf.VInt6)
            If pok IsNot Nothing Then
                PoleSymbolKamsoft = pok.PoleSQL
            Else
                blad("Brak pola własnego zapisanego w konfiguracji eksportu Symbol Kamsoft Kontrahenta", Nothing, Nothing, Nothing)
                Return LSPlikiUtworzone
            End If
        End If
        If konf.VInt10 <> 0 AndAlso konf.VInt10 > -1000 Then
            pok = LsPolaTKamsoftKSZSA.Find(Function(p) p.IDPola = konf.VInt10)
            If pok IsNot Nothing Then
                jmPlyS = pok.PoleSQL
            Else
                blad("Brak pola własnego zapisanego w konfiguracji eksportu Symbol Towaru w.g. KS-ZSA", Nothing, Nothing, Nothing)
                Return LSPlikiUtworzone
            End If
        End If
        If konf.VInt3 <> 0 AndAlso konf.VInt3 > -1000 Then
            'pobieranie nazwa pola własnego z pola BLOZ w tabeli z jednostkami miary
            pok = LsPolaTKamsoftBLOZ.Find(Function(p) p.IDPola = konf.VInt3)
            If pok IsNot Nothing Then
                jmPlyB = pok.PoleSQL
            Else
                blad("Brak pola własnego towarów zapisanego w konfiguracji eksportu kod BLOZ-7", Nothing, Nothing, Nothing)
                Return LSPlikiUtworzone
            End If
        End If
        ' The transform file is read only to prove it exists and is readable. A missing file and a
        ' read exception are treated the same way.
        If konf.VBool7 Then 'sprawdzanie czy mozna dolaczyc transformatę
            Try
                If File.Exists(Path.Combine(StartowyDir, XSLKamsoftFile)) Then
                    File.ReadAllText(Path.Combine(StartowyDir, XSLKamsoftFile))

                Else
                    czyBrakPliku = True
                End If
            Catch ex As Exception
                czyBrakPliku = True
            End Try
            If czyBrakPliku Then
                blad("Włączono generowanie XMLa z dołączoną transformatą." & NewLine(1) &
                     "Brak pliku z transformatą w katalogu z programem: " & NewLine(1) &
                     Path.Combine(StartowyDir, XSLKamsoftFile) & NewLine(1) & NewLine(1) &
                     "Wyłączono opcję dołączania transformaty", Nothing, Nothing, Nothing)
                ' The option is switched off in konf itself, so later exports in this session also
                ' skip the transform without asking again.
                konf.VBool7 = False
            End If
        End If

        i = 1
        ile = LDokId.Count

        ' Joins the two optional unit-of-measure fields with ", " only when both are set. For
        ' example, jmPlyB "A" and jmPlyS "B" give "A, B", and only jmPlyS "B" gives "B". An empty
        ' result means no extra position columns.
        PolaPozycjiDodatkowe = IIf(String.IsNullOrEmpty(jmPlyB), "", jmPlyB)
        PolaPozycjiDodatkowe += If(String.IsNullOrEmpty(PolaPozycjiDodatkowe) OrElse String.IsNullOrEmpty(jmPlyS), "", ", ") & IIf(String.IsNullOrEmpty(jmPlyS), "", jmPlyS)

        ' An empty document list, or seller data that cannot be read, returns the empty list
        ' without any message from this method.
        If (ile > 0) Then
            'sprawdznie danych sprzedawcy
            If DaneSprzedawcy(DtSpr, "", "") Then
                For Each pok In LDokId
                    ' Only types 131072–131074 and 393216 are exported. Every other type is
                    ' reported and skipped but still counted in the progress.
                    If (pok.TypPola >= 131072 AndAlso pok.TypPola <= 131074) OrElse pok.TypPola = 393216 Then
                        'pobieranie danych nagłówka dokumentu do kursora
                        czyZaplacono = False

                        IdDok = pok.IDPola
                        ' The file name comes from the document name: " \ ", spaces and "/" become
                        ' "_" before ReplaceCharFileName cleans it further.
                        nzwpliku = pok.NazwaPola.Replace(" \ ", "_").Replace(" ", "_").Replace("/", "_")
                        FilePath = Path.Combine(PthDir, ReplaceCharFileName(nzwpliku))


                        Select Case pok.TypPola
                            Case 131072, 131073, 131074
                                ' The prefix is swapped only when it directly follows a directory
                                ' separator. This changes the file-name prefix and never a folder
                                ' name.
                                FilePath = FilePath.Replace(Path.DirectorySeparatorChar & "FS_", Path.DirectorySeparatorChar & "FV_")
                            Case 393216
                                FilePath = FilePath.Replace(Path.DirectorySeparatorChar & "KFS_", Path.DirectorySeparatorChar & "KV_")
                            Case 1048576, 1048577
                                FilePath = FilePath.Replace(Path.DirectorySeparatorChar & "ZK_", Path.DirectorySeparatorChar & "ZM_")

                        End Select


                        Try
                            ' Existing files are never overwritten. "_kopia" is appended until the
                            ' name is free, so a second export of "FV_1" becomes "FV_1_kopia.xml".
                            ' A file-system error keeps the last tried name.
                            While (File.Exists(FilePath & ".xml"))
                                FilePath = FilePath & "_kopia"
                            End While
                        Catch ex As Exception
                        End Try
                        FilePath += ".xml"

                        lb_status.Text = "Eksport " & pok.NazwaPola
                        StatusStrip1.Refresh()
                        ' Refreshing the status strip and pumping messages keeps the form
                        ' responsive during long exports. It also means UI events can run between
                        ' documents.
                        Application.DoEvents()
                        ' The configured symbol field is aliased as kh_SymbolKamsoft, the column
                        ' name that fs_KamsoftXMLKh reads from the buyer row.
                        If DaneNabywcyOdbiorcy(IdDok, DtKH, DtKHAdr, "ISNULL (" & PoleSymbolKamsoft & ",'') as kh_SymbolKamsoft", "") Then
                            If DaneDokumentu(IdDok, DtDoc, DtVat, DtPoz, DtZrodl, konf.VMoney1, czyZaplacono, "", "", PolaPozycjiDodatkowe) Then
                                If DtDoc.Rows.Count > 0 Then
                                    ' A correction whose corrected document has parameter 131074
                                    ' is reported and no file is produced for it.
                                    If Not IsDBNull(DtDoc.Rows(0)("dok_ParamKorygowany")) AndAlso DtDoc.Rows(0)("dok_ParamKorygowany") = 131074 Then 'korekta do zbiorczej - nie dozwolona
                                        blad("Eksport do firmy KAMSOFT XML:" & NewLine(1) &
                                             "Dokument " & pok.NazwaPola & " nie jest obsługiwany w zakresie eksportu i zostanie pominięty." &
                                               " Nie jest obsługiwana korekta do faktury zbiorczej.", Nothing, Nothing, Nothing)
                                    Else
                                        ' The Boolean argument marks type 393216 documents.
                                        ' konf.VMoney1 is passed here as it was to DaneDokumentu.
                                        If fs_KamsoftXML(DtDoc, DtPoz, DtVat, DtKH, DtKHAdr, DtSpr,
                                                         FilePath, jmPlyB, jmPlyS, pok.TypPola = 393216, konf.VMoney1) Then
                                            Dim Temail As String = ""

                                            ' The e-mail is taken only when exactly one buyer row
                                            ' exists. EmailEF wins over kh_email, and a value
                                            ' without "@" is ignored, leaving an empty address.
                                            If DtKH.Rows.Count = 1 Then
                                                If Not IsDBNull(DtKH.Rows(0)("EmailEF")) AndAlso Not String.IsNullOrEmpty((IsDBNull(DtKH.Rows(0)("EmailEF")))) AndAlso DtKH.Rows(0)("EmailEF").ToString.Contains("@") Then
                                                    Temail = DtKH.Rows(0)("EmailEF").ToString.Trim
                                                ElseIf Not IsDBNull(DtKH.Rows(0)("kh_email")) AndAlso Not String.IsNullOrEmpty((IsDBNull(DtKH.Rows(0)("kh_email")))) AndAlso DtKH.Rows(0)("kh_email").ToString.Contains("@") Then
                                                    Temail = DtKH.Rows(0)("kh_email")
                                                End If
                                            End If
                                            LSPlikiUtworzone.Add(New PolaWlasne(IdDok, FilePath, Temail, 0, pok.NazwaPola, True))
                                            ' Type 4 with status 1 records a successful export of
                                            ' this document in the send log.
                                            InsertLogWysylka(Myconn.SqlConn, IdDok, 4, 1, Date.Now, Nothing)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        blad("Eksport do firmy KAMSOFT XML:" & NewLine(1) &
                             "Dokument " & pok.NazwaPola & " nie jest obsługiwany w zakresie eksportu i zostanie pominięty", Nothing, Nothing, Nothing)
                    End If
                    ' Progress is the integer percent of documents handled so far, capped at 100.
                    ' For example, i = 3 of ile = 8 gives Int(37.5) = 37.
                    pg1.Value = If((Int(i / ile * 100)) > 100, 100, (Int(i / ile * 100)))
                    i += 1
                Next
            End If
        End If
        Return LSPlikiUtworzone

    End Function
    ''' <summary>
    ''' Writes one EDI file per document in LDokId and returns the files created. Rodzaj selects the
    ''' buyer-code field and is also the log type. There is no document-type filter and no progress
    ''' update.
    ''' </summary>
    Private Function Zapisz_EDIXML(ByVal LDokId As List(Of PolaWlasne), ByVal PthDir As String, ByVal Rodzaj As Integer) As List(Of PolaWlasne)

        Dim DtDoc As New DataTable 'tabela z danymi dokumentu
        Dim DtPoz As New DataTable 'tabela z danymi pozycji dokumentów
        Dim DtKH As New DataTable 'dane slownika 
        Dim DtKHAdr As New DataTable 'dane kontrahenta/odbiorcy
        Dim DtZrodl As New DataTable 'dane zrodłowego magazynu
        Dim DtVat As New DataTable

        Dim IdDok As Integer
        Dim czyZaplacono As Boolean
        Dim LSPlikiUtworzone As New List(Of PolaWlasne)
        Dim PoleKodOdbiorcy As String = "''"
        Dim pok As PolaWlasne
        Dim Plik As String = ""

        'pobieranie nazw pól własnych: InterMarche (1) pole kodu odbiorcy VInt1, EDI XML (2) pole GLN VInt2
        pok = If(Rodzaj = 1, LSPolaKInterMarche, LsPolaKEdiXML).Find(Function(p) p.IDPola = If(Rodzaj = 1, konf.VInt1, konf.VInt2))
        If pok IsNot Nothing Then
            PoleKodOdbiorcy = pok.PoleSQL
        Else
            blad("Brak pola własnego zapisanego w konfiguracji eksportu", Nothing, Nothing, Nothing)
            Return LSPlikiUtworzone
        End If
        For Each pok In LDokId
            'pobieranie danych nagłówka dokumentu do kursora
            czyZaplacono = False

            IdDok = pok.IDPola

            ' Aliased GLN: fs_EDIxml reads the buyer code under this name.
            If DaneNabywcyOdbiorcy(IdDok, DtKH, DtKHAdr, "ISNULL (" & PoleKodOdbiorcy & ",'') as GLN", "") Then
                If DaneDokumentu(IdDok, DtDoc, DtVat, DtPoz, DtZrodl, 0, czyZaplacono, "", "", "") Then
                    ' Plik is passed to fs_EDIxml and then stored as the file path of the created
                    ' entry, so the path recorded is whatever Plik holds after that call.
                    If fs_EDIxml(DtDoc, DtKH, DtPoz, Plik) Then
                        Dim Temail As String = ""
                        ' There are no DBNull checks here because DBNull.ToString gives an empty
                        ' string, which has no "@". In that case the code falls through to
                        ' kh_email and then to "".
                        If DtKH.Rows.Count = 1 Then Temail = If(DtKH.Rows(0)("EmailEF").ToString.Contains("@"), DtKH.Rows(0)("EmailEF").ToString.Trim, If(DtKH.Rows(0)("kh_email").ToString.Contains("@"), DtKH.Rows(0)("kh_email").ToString.Trim, ""))
                        LSPlikiUtworzone.Add(New PolaWlasne(IdDok, Plik, Temail, 0, pok.NazwaPola, True))
                        ' The log type is Rodzaj itself, so 1 and 2 keep separate send histories
                        ' from the type-4 entries above.
                        InsertLogWysylka(Myconn.SqlConn, IdDok, Rodzaj, 1, Date.Now, Nothing)
                    End If
                End If
            End If
        Next
        Return LSPlikiUtworzone
    End Function

    ''' <summary>
    ''' Appends a kontrahent element under IVK from the first row of DtKontrahent. CzyKontrahent
    ''' True selects the adrh_ buyer columns and the buyer's own id and symbol; False selects the
    ''' adr_ recipient columns. Returns False only when an exception occurs.
    ''' </summary>
    Private Function fs_KamsoftXMLKh(ByVal DtKontrahent As DataTable, ByVal IVK As XmlElement, ByVal Xml As XmlDocument, ByVal CzyKontrahent As Boolean) As Boolean
        fs_KamsoftXMLKh = True
        Dim DtKonta As New DataTable
        Dim XmlKontrahent As XmlElement
        Dim XmlKonta As XmlElement
        Dim xmlKonto As XmlElement
        Dim DrKH As DataRow
        Dim lpKh As Integer
        Dim TSKh As String = ""

        Dim TNKh As String
        Dim TNip As String
        Dim TUlica As String
        Dim TNrDomu As String
        Dim TNrLokalu As String
        Dim TKod As String
        Dim TMiasto As String
        Dim TTel As String
        Dim TFax As String

        Try
            ' The buyer id replaces -1 once a row is read. The recipient branch below sets it to
            ' 999999999, so the recipient never carries a real id.
            lpKh = -1
            If CzyKontrahent Then
                TNKh = "adrh_NazwaPelna"
                TNip = "adrh_NIP"
                TUlica = "adrh_Ulica"
                TNrDomu = "adrh_NrDomu"
                TNrLokalu = "adrh_NrLokalu"
                TKod = "adrh_Kod"
                TMiasto = "adrh_Miejscowosc"
                TTel = "adrh_Telefon"
                TFax = "adrh_Faks"
            Else 'odbiorca
                TNKh = "adr_NazwaPelna"
                TNip = "adr_NIP"
                TUlica = "adr_Ulica"
                TNrDomu = "adr_NrDomu"
                TNrLokalu = "adr_NrLokalu"
                TKod = "adr_Kod"
                TMiasto = "adr_Miejscowosc"
                TTel = "adr_Telefon"
                TFax = "adr_Faks"
                TSKh = konf.VStr1
                ' The recipient's symbol comes from konf.VStr1 rather than from the data row.
                lpKh = 999999999
            End If
            ' An empty table appends nothing and still returns True.
            If DtKontrahent.Rows.Count > 0 Then
                XmlKontrahent = IVK.AppendChild(Xml.CreateElement("kontrahent"))
                DrKH = DtKontrahent.Rows(0)
                If CzyKontrahent Then
                    If Not IsDBNull(DrKH("kh_SymbolKamsoft")) AndAlso Not String.IsNullOrEmpty(DrKH("kh_SymbolKamsoft")) Then
                        TSKh = DrKH("kh_SymbolKamsoft").ToString.Trim
                    End If
                    lpKh = CInt(DrKH("kh_id"))
                End If
                XmlKontrahent.AppendChild(Xml.CreateElement("id-knt")).AppendChild(Xml.CreateTextNode(lpKh.ToString))
                ' The symbol is written only when it has 1 to 6 characters. A longer value is
                ' silently left out instead of being truncated.
                If Not String.IsNullOrEmpty(TSKh) AndAlso TSKh.Length < 7 Then
                    XmlKontrahent.AppendChild(Xml.CreateElement("id-knt-ks")).AppendChild(Xml.CreateTextNode(TSKh))
                End If
                If Not IsDBNull(DrKH(TNKh)) AndAlso Not String.IsNullOrEmpty(DrKH(TNKh)) Then
                    ' Each text field is written only when non-null and non-empty, and is cut to a
                    ' fixed length. Carriage returns in the name become spaces, so a multi-line
                    ' name stays on one line.
                    XmlKontrahent.AppendChild(Xml.CreateElement("nazwa")).AppendChild(Xml.CreateTextNode(Strings.Left(DrKH(TNKh).ToString.Replace(vbCr, " "), 200)))
                End If
                If Not IsDBNull(DrKH(TNip)) AndAlso Not String.IsNullOrEmpty(DrKH(TNip)) Then
                    XmlKontrahent.AppendChild(Xml.CreateElement("nip")).AppendChild(Xml.CreateTextNode(Strings.Left(DrKH(TNip).ToString, 20)))
                End If
                ' kh_REGON and Panstwo are read under the same column names in both modes, so the
                ' recipient table must also contain them.
                If Not IsDBNull(DrKH("kh_REGON")) AndAlso Not String.IsNullOrEmpty(DrKH("kh_REGON")) Then
                    XmlKontrahent.AppendChild(Xml.CreateElement("regon")).AppendChild(Xml.CreateTextNode(Strings.Left(DrKH("kh_REGON").ToString, 20)))
                End If
                If Not IsDBNull(DrKH(TUlica)) AndAlso Not String.IsNullOrEmpty(DrKH(TUlica)) Then
                    XmlKontrahent.AppendChild(Xml.CreateElement("ulica")).AppendChild(Xml.CreateTextNode(Strings.Left(DrKH(TUlica).ToString, 100)))
                End If
                If Not IsDBNull(DrKH(TNrDomu)) AndAlso Not String.IsNullOrEmpty(DrKH(TNrDomu)) Then
                    XmlKontrahent.AppendChild(Xml.CreateElement("nr-domu")).AppendChild(Xml.CreateTextNode(Strings.Left(DrKH(TNrDomu).ToString, 10)))
                End If
                If Not IsDBNull(DrKH(TNrLokalu)) AndAlso Not String.IsNullOrEmpty(DrKH(TNrLokalu)) Then
                    XmlKontrahent.AppendChild(Xml.CreateElement("nr-lokalu")).AppendChild(Xml.CreateTextNode(Strings.Left(DrKH(TNrLokalu).ToString, 10)))
                End If
                If Not IsDBNull(DrKH(TKod)) AndAlso Not String.IsNullOrEmpty(DrKH(TKod)) Then
                    XmlKontrahent.AppendChild(Xml.CreateElement("kod-pocztowy")).AppendChild(Xml.CreateTextNode(Strings.Left(DrKH(TKod).ToString, 6)))
                End If

                If Not IsDBNull(DrKH(TMiasto)) AndAlso Not String.IsNullOrEmpty(DrKH(TMiasto)) Then
                    XmlKontrahent.AppendChild(Xml.CreateElement("miejscowosc")).AppendChild(Xml.CreateTextNode(Strings.Left(DrKH(TMiasto).ToString, 40)))
                End If
                If Not IsDBNull(DrKH("Panstwo")) AndAlso Not String.IsNullOrEmpty(DrKH("Panstwo")) Then
                    XmlKontrahent.AppendChild(Xml.CreateElement("kraj")).AppendChild(Xml.CreateTextNode(Strings.Left(DrKH("Panstwo").ToString, 40)))
                End If
                If Not IsDBNull(DrKH(TTel)) AndAlso Not String.IsNullOrEmpty(DrKH(TTel)) Then
                    XmlKontrahent.AppendChild(Xml.CreateElement("telefon")).AppendChild(Xml.CreateTextNode(Strings.Left(DrKH(TTel).ToString, 30)))
                End If
                If Not IsDBNull(DrKH(TFax)) AndAlso Not String.IsNullOrEmpty(DrKH(TFax)) Then
                    XmlKontrahent.AppendChild(Xml.CreateElement("fax")).AppendChild(Xml.CreateTextNode(Strings.Left(DrKH(TFax).ToString, 30)))
                End If

                'odczyt kont/rachunkow bankowych
                If sql_Select(Myconn.SqlConn, True, DtKonta, "SELECT ISNULL (rb_numer,'') as numer, ISNULL (rb_bank,'') as bank FROM dbo.rb__RachBankowy WHERE rb_Status='N' AND rb_TypObiektu=" &
                      If(CzyKontrahent, "1 AND rb_IdObiektu=" & DrKH("kh_id").ToString, "0") & If(CzyKontrahent, "", " AND rb_id IN (" & Wybor_Opcji.Str2IdSQL(konf.VStr4) & ")"),
                      "Bład odczytu danych banków", Nothing, 1500, Nothing) AndAlso DtKonta.Rows.Count > 0 Then
                    ' Buyer accounts are those with object type 1 linked to kh_id. For the
                    ' recipient, type-0 accounts whose ids are listed in konf.VStr4 are used. Only
                    ' status 'N' rows count, and konta is added only when the query succeeds and
                    ' returns rows.
                    XmlKonta = XmlKontrahent.AppendChild(Xml.CreateElement("konta"))

                    For Each DKt As DataRow In DtKonta.Rows
                        xmlKonto = XmlKonta.AppendChild(Xml.CreateElement("konto"))
                        xmlKonto.AppendChild(Xml.CreateElement("bank-nazwa")).AppendChild(Xml.CreateTextNode(Strings.Left(DKt("bank").ToString, 100)))
                        xmlKonto.AppendChild(Xml.CreateElement("bank-nr-konta")).AppendChild(Xml.CreateTextNode(Strings.Left(DKt("numer").ToString, 50)))

                    Next
                End If
            End If
        Catch ex As Exception
            ' Elements appended before the exception stay in Xml, so a False result can leave a
            ' partly filled kontrahent node.
            fs_KamsoftXMLKh = False
        End Try
    End Function




#End Region
End Class
