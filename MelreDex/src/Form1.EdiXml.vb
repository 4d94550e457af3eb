' Writes one sales document as an EDI XML file (a DOKUMENT root holding NAGLOWEK and POZYCJE) from
' three tables: the document row, the buyer row and the position rows. fs_EDIxml finds the
' receiver code, fills the header and then one POZYCJA per position. It saves the file to the
' folder typed in tx_katalog and passes the path back through Plik. Each failure is reported
' through Wspolne_RALSAZA.blad and returns False. dateconv and ReplaceCharFileName serve that
' export, while the unit-mapping helpers and obetnij turn unit names into partner codes and cut
' text to a length. Shared form state is read, not set, here: konf, LSPolaKInterMarche, DtPodmiot,
' tx_katalog and ecodver.
Imports System.IO
Imports System.Xml


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only after the file is saved, with Plik holding its full path. Every False
    ''' return happens before xmldoc.Save, so no partial file is written.
    ''' </summary>
    Private Function fs_EDIxml(ByVal DtDoc As DataTable, ByVal DtNabywca As DataTable, ByVal DtPoz As DataTable, ByRef Plik As String) As Boolean
        Dim xmldoc As XmlDocument = Nothing
        Dim xmlDeclaracja As XmlDeclaration
        ' Characters that are replaced by spaces in item names before they go into NAZWA.
        Dim ZnakiZastrzezone As String() = {"<", ">", ";", "&", "/", "%", "*"}

        Dim xmlRoot As XmlElement
        Dim xmlNaglowek As XmlElement
        Dim xmlPozycje As XmlElement
        Dim xmlPoz As XmlElement
        Dim lp As Integer = 1
        Dim OdbiorcaKod As String
        Dim nazwaPoz As String
        Dim RowDoc As DataRow
        Dim RowNabywca As DataRow = Nothing
        Dim KursWaluty As Decimal = 1
        Dim CennaNetto As Decimal
        Dim CennaBrutto As Decimal
        Dim Rabat As Decimal
        Dim VatProc As Decimal
        Dim CNettoZRabatem As Decimal
        Dim CBruttoZRabatem As Decimal
        Dim RabatWartoscBrutto As Decimal
        Dim Ilosc As Decimal
        Dim KO_Vat As Decimal
        Dim KO_Netto As Decimal
        Dim KodKNabywcy As String = "''"

        ' The configured field's PoleSQL is the column name in the document row; DtNabywca carries
        ' the buyer code as GLN. konf and LSPolaKInterMarche must be set before this runs.
        Dim pole As Wspolne_RALSAZA.PolaWlasne = LSPolaKInterMarche.Find(Function(p) p.IDPola = konf.VInt1)
        If pole IsNot Nothing Then KodKNabywcy = pole.PoleSQL

        ' An empty document table ends the export at once, with no error message.
        If DtDoc.Rows.Count < 1 Then Return False

        OdbiorcaKod = ""
        RowDoc = DtDoc.Rows(0)
        ' The buyer code comes from DtNabywca (GLN) first and falls back to the InterMarche field of the document row. It is
        ' trimmed, and if it is still empty the export stops with an error.
        If DtNabywca.Rows.Count > 0 Then
            RowNabywca = DtNabywca.Rows(0)
            If Not IsDBNull(RowNabywca("GLN")) Then OdbiorcaKod = RowNabywca("GLN").ToString.Trim
        End If

        If String.IsNullOrEmpty(OdbiorcaKod) Then
            If pole IsNot Nothing AndAlso Not IsDBNull(RowDoc(KodKNabywcy)) Then OdbiorcaKod = RowDoc(KodKNabywcy).ToString.Trim
        End If
        If String.IsNullOrEmpty(OdbiorcaKod) Then
            Wspolne_RALSAZA.blad("Dla dokumentu: " & RowDoc("dok_NrPelny").ToString & " brak kodu odbiorcy. Eksport nie jest możliwy", Nothing, Nothing, Nothing)
            Return False
        End If


        ' The rate stays at 1 when the column is DBNull, which makes every position read its price
        ' from the local-currency columns.
        If Not IsDBNull(RowDoc("dok_WalutaKurs")) Then KursWaluty = RowDoc("dok_WalutaKurs")

        xmldoc = New XmlDocument

        ' XmlDocument.Save writes the file in the encoding named by this declaration.
        xmlDeclaracja = xmldoc.CreateXmlDeclaration("1.0", "windows-1250", Nothing)

        xmlRoot = xmldoc.AppendChild(xmldoc.CreateElement("DOKUMENT"))
        ' The declaration is inserted before the root so that it becomes the document's first
        ' node.
        xmldoc.InsertBefore(xmlDeclaracja, xmlRoot)

        xmlNaglowek = xmlRoot.AppendChild(xmldoc.CreateElement("NAGLOWEK"))
        xmlPozycje = xmlRoot.AppendChild(xmldoc.CreateElement("POZYCJE"))

        ' The whole header is built inside one Try. A missing column, a DBNull that fails
        ' conversion, or an empty DtPodmiot aborts the export here.
        Try
            xmlNaglowek.AppendChild(xmldoc.CreateElement("NR_DOKUMENTU")).AppendChild(xmldoc.CreateTextNode(RowDoc("dok_NrPelny").ToString))
            xmlNaglowek.AppendChild(xmldoc.CreateElement("DATA_DOKUMENTU")).AppendChild(xmldoc.CreateTextNode(dateconv(RowDoc("dok_DataWyst"), ".")))
            xmlNaglowek.AppendChild(xmldoc.CreateElement("KOD_DOSTAWCY")).AppendChild(xmldoc.CreateTextNode(konf.VStr2))
            xmlNaglowek.AppendChild(xmldoc.CreateElement("KOD_ODBIORCY")).AppendChild(xmldoc.CreateTextNode(OdbiorcaKod))
            ' Uses the row count of DtPoz, which equals the number of POZYCJA elements once the
            ' loop completes.
            xmlNaglowek.AppendChild(xmldoc.CreateElement("ILOSC_POZYCJI")).AppendChild(xmldoc.CreateTextNode(DtPoz.Rows.Count.ToString))
            KO_Netto = CDec(RowDoc("dok_WartNetto"))
            ' The "0.00" format has no group separator, and replacing the comma forces a dot. For
            ' example, 1234.5 under a comma-decimal culture becomes "1234,50" and then "1234.50".
            xmlNaglowek.AppendChild(xmldoc.CreateElement("WART_NET")).AppendChild(xmldoc.CreateTextNode(KO_Netto.ToString("0.00").Replace(",", ".")))
            ' The supplier tax number comes from the first row of DtPodmiot, with dashes and
            ' spaces removed.
            xmlNaglowek.AppendChild(xmldoc.CreateElement("NIP_DOSTAWCY")).AppendChild(xmldoc.CreateTextNode(DtPodmiot.Rows(0).Item("adr_Nip").ToString.Replace("-", "").Replace(" ", "")))
        Catch ex As Exception
            Wspolne_RALSAZA.blad("Błąd tworzenia nagłówka XML", ex, Nothing, Nothing)
            Return False
        End Try

        Try
            For Each row As DataRow In DtPoz.Rows
                xmlPoz = xmlPozycje.AppendChild(xmldoc.CreateElement("POZYCJA"))
                xmlPoz.AppendChild(xmldoc.CreateElement("OPERACJA")).AppendChild(xmldoc.CreateTextNode("D"))
                ' LP numbers positions 1, 2, 3 in table order. It is incremented at the end of
                ' each pass.
                xmlPoz.AppendChild(xmldoc.CreateElement("LP")).AppendChild(xmldoc.CreateTextNode(lp.ToString.Trim))
                ' The name is cut to 30 characters before the reserved characters are replaced
                ' one-for-one with spaces, so it never grows past 30. For example, "A&B/C" becomes
                ' "A B C".
                nazwaPoz = If(IsDBNull(row("tw_Nazwa")), "", Strings.Left(row("tw_Nazwa").ToString, 30))
                For Each s As String In ZnakiZastrzezone
                    nazwaPoz = nazwaPoz.Replace(s, " ")
                Next
                xmlPoz.AppendChild(xmldoc.CreateElement("NAZWA")).AppendChild(xmldoc.CreateTextNode(nazwaPoz))

                xmlPoz.AppendChild(xmldoc.CreateElement("KOD_KRESKOWY")).AppendChild(xmldoc.CreateTextNode(If(IsDBNull(row("tw_kodKresk")), "", row("tw_kodKresk").ToString)))

                ' A DBNull in the quantity, discount or VAT columns cannot convert to Decimal.
                ' That throws, and the whole export is stopped by the Catch below.
                Ilosc = row("ob_iloscJm")
                Rabat = row("ob_Rabat")
                VatProc = row("ob_VatProc")

                ' Any dok_CenyTyp other than 0 (gross-priced) reads gross source prices and 0 reads
                ' net ones. When the exchange rate is anything but 1, the price in document
                ' currency is read instead.
                If RowDoc("dok_CenyTyp") <> 0 Then
                    If KursWaluty = 1 Then
                        CennaBrutto = row("cenaPierwotnaBrutto")
                    Else
                        CennaBrutto = row("ob_CenaWaluta")
                    End If
                    CennaNetto = Math.Round(CennaBrutto * 100 / (100 + VatProc), 2)
                    ' Gross-priced path: the discounted gross price is rounded first, then
                    ' converted back to net. For example, gross 12.30 with 10% discount gives
                    ' 11.07, and at 23% VAT that becomes 11.07 / 1.23 = 9.00.
                    CBruttoZRabatem = Math.Round(CennaBrutto * (100 - Rabat) / 100, 2)
                    CNettoZRabatem = Math.Round(CBruttoZRabatem / (1 + VatProc / 100), 2)
                    RabatWartoscBrutto = Math.Round(Ilosc * CBruttoZRabatem, 2)


                    KO_Vat = Math.Round((((RabatWartoscBrutto * (10000000 - ((10000000 / (100 + VatProc)) * 100))) / 10000000)), 2)
                    KO_Netto = RabatWartoscBrutto - KO_Vat
                Else
                    If KursWaluty = 1 Then
                        CennaNetto = row("cenaPierwotna")
                    Else
                        CennaNetto = row("ob_CenaWaluta")
                    End If
                    CennaBrutto = Math.Round(CennaNetto * (1 + VatProc / 100), 2)
                    ' Net-priced path: the discount applies straight to the net price. For
                    ' example, net 10.00 with 10% discount gives 9.00 in CENA_NET.
                    CNettoZRabatem = Math.Round(CennaNetto * (100 - Rabat) / 100, 2)
                    CBruttoZRabatem = Math.Round(CNettoZRabatem * (1 + VatProc / 100), 2)

                    KO_Vat = Math.Round(((((Math.Round((Ilosc * CNettoZRabatem), 2)) * VatProc) / 100)), 2)


                    KO_Netto = Math.Round(Ilosc * CNettoZRabatem, 2)

                End If

                ' CENA_NET is always the discounted net unit price, whichever price type the
                ' document uses.
                xmlPoz.AppendChild(xmldoc.CreateElement("CENA_NET")).AppendChild(xmldoc.CreateTextNode(CNettoZRabatem.ToString("0.00").Replace(",", ".")))
                ' The discount and quantity are written with three decimals, while prices and VAT
                ' are written with two. All of them use a dot as the decimal sign.
                xmlPoz.AppendChild(xmldoc.CreateElement("PROC_RABAT")).AppendChild(xmldoc.CreateTextNode(Rabat.ToString("0.000").Replace(",", ".")))
                xmlPoz.AppendChild(xmldoc.CreateElement("PROC_VAT")).AppendChild(xmldoc.CreateTextNode(VatProc.ToString("0.00").Replace(",", ".")))

                ' The PKWiU code is stripped of spaces, dots and dashes, and is empty when the
                ' column is DBNull.
                xmlPoz.AppendChild(xmldoc.CreateElement("PKWiU")).AppendChild(xmldoc.CreateTextNode(If(IsDBNull(row("tw_pkwiu")), "", row("tw_pkwiu").ToString.Replace(" ", "").Replace(".", "").Replace("-", ""))))
                xmlPoz.AppendChild(xmldoc.CreateElement("ILOSC")).AppendChild(xmldoc.CreateTextNode(Ilosc.ToString("0.000").Replace(",", ".")))


                lp += 1
            Next
        Catch ex As Exception
            Wspolne_RALSAZA.blad("Błąd tworzenia zawartości pozycji XML", ex, Nothing, Nothing)
            Return False
        End Try


        Try
            ' The name is built as receiver-supplier-timestamp with milliseconds. Only the
            ' receiver code passes through ReplaceCharFileName.
            Plik = Path.Combine(tx_katalog.Text.Trim, ReplaceCharFileName(OdbiorcaKod) & "-" & konf.VStr2 & "-" & Date.Now.ToString("yyyyMMdd-HHmmssfff") & ".xml")
            xmldoc.Save(Plik)
            ' Pausing 100 ms after saving means an export started right afterwards gets a later
            ' timestamp in its file name.
            Threading.Thread.Sleep(100)
        Catch ex As Exception
            Wspolne_RALSAZA.blad("Błąd zapisu pliku XML", ex, Nothing, Nothing)
            Return False
        End Try


        Return True
    End Function

    ''' <summary>
    ''' Maps a unit name to a unit code and falls back to "PCE" when nothing matches. The input is
    ''' upper-cased and trimmed first, so " kg. " gives "KGM". Kilometres ("KMT") and packages
    ''' ("PA") are mapped only when ecodver is 0; otherwise they stay "PCE".
    ''' </summary>
    Private Function sgt2ecod_jm(ByVal jme As String) As String
        Dim resu As String = "PCE"
        jme = jme.ToUpper.Trim
        If jme = "SZT." Or jme = "SZT" Then resu = "PCE"
        If jme = "M" Or jme = "M." Or jme = "MB" Or jme = "MB." Or jme = "MTR" Or jme = "METR" Then resu = "MTR"
        If jme = "M2" Or jme = "MTK" Then resu = "MTK"
        If (jme = "KM" Or jme = "KMT" Or jme = "KM.") And ecodver = 0 Then resu = "KMT"
        If jme = "KG" Or jme = "KGM" Or jme = "KG." Then resu = "KGM"
        If jme = "T" Or jme = "TNE" Or jme = "T." Then resu = "TNE"
        If jme = "L" Or jme = "LITR" Or jme = "LTR" Or jme = "L." Then resu = "LTR"
        If (jme = "OP" Or jme = "OPK" Or jme = "OP." Or jme = "OPK." Or jme = "PA") And ecodver = 0 Then resu = "PA"

        Return resu.ToUpper.Trim
    End Function

    ''' <summary>
    ''' Maps a unit name to the Tarkus unit and falls back to "SZT" for anything unknown. The input
    ''' is upper-cased and trimmed, so " mb " gives "MB", "TONA" gives "T" and "M2" gives "Mx2".
    ''' </summary>
    Private Function sgt2tarkus_jm(ByVal jme As String) As String
        Dim resu As String = "SZT"

        jme = jme.ToUpper.Trim

        If jme = "KG" Or jme = "KGM" Or jme = "KG." Then resu = "KG"
        If jme = "M" Or jme = "M." Then resu = "M"
        If jme = "MB" Or jme = "MB." Or jme = "MTR" Or jme = "METR" Then resu = "MB"
        If jme = "SZT." Or jme = "SZT" Then resu = "SZT"
        If jme = "DKG" Or jme = "DKG." Then resu = "DKG"
        If jme = "G" Or jme = "G." Then resu = "G"
        If jme = "T" Or jme = "TNE" Or jme = "T." Or jme = "TONA" Then resu = "T"

        If jme = "M2" Or jme = "Mx2" Then resu = "Mx2"
        If jme = "M3" Or jme = "Mx3" Then resu = "Mx3"
        If jme = "L" Or jme = "LITR" Or jme = "LTR" Or jme = "L." Then resu = "L"
        If jme = "OP" Or jme = "OPK" Or jme = "OP." Or jme = "OPK." Then resu = "OP"
        If jme = "KPL" Or jme = "KPL." Then resu = "KPL"
        If jme = "KRT" Or jme = "KRT." Then resu = "OP" 'w tarkusie jest krata ale klient nie moze stworzyc
        If jme = "KM" Or jme = "KMT" Or jme = "KM." Then resu = "KM"

        Return resu.Trim
    End Function

    ''' <summary>
    ''' Returns "" for DBNull or empty input. The length test uses the trimmed text, but the cut
    ''' keeps leading spaces: ("abcdef", 3) gives "abc", while ("  ab", 2) is returned unchanged
    ''' because its trimmed length is 2.
    ''' </summary>
    Private Function obetnij(ByVal txt As Object, ByVal ile As Int16) As String
        Dim rr As String = ""
        If IsDBNull(txt) OrElse String.IsNullOrEmpty(txt) Then Return rr
        If txt.Trim.Length > ile Then rr = Strings.Left(txt, ile) Else rr = txt
        Return rr
    End Function
    ''' <summary>
    ''' Builds year, month and day with padding to four, two and two digits. Month 3 and day 5
    ''' appear as "03" and "05", joined by Separator.
    ''' </summary>
    Private Function dateconv(ByVal p_in As Date, Optional ByVal Separator As String = ".") As String
        Return p_in.Year.ToString("0000").Trim & Separator & p_in.Month.ToString("00").Trim & Separator & p_in.Day.ToString("00").Trim
    End Function
    ''' <summary>
    ''' Makes the receiver code usable in a file name by turning double quotes and each character
    ''' that Path.GetInvalidFileNameChars reports into "_".
    ''' </summary>
    Private Function ReplaceCharFileName(ByVal Tekst As String) As String
        Tekst = Tekst.Replace("""", "_")

        For Each c As Char In Path.GetInvalidFileNameChars()
            Tekst = Tekst.Replace(c, "_")
        Next
        Return Tekst
    End Function

    Public Structure StrDokResult
        Public DokId As Integer
        Public DokTyp As Integer
        Public DokPodTyp As Integer
        Public DataWyst As Date
        Public NrPelny As String
        Public Nr As Integer
        Public PlatnikId As Integer
        Public OdbiorcaId As Integer
        Public MagId As Integer
    End Structure

    Public Structure StrDokTyp
        Public DokTyp As Integer
        Public DokPodTyp As Integer
        Public DokTypCombo As Integer
        Public Opis As String
        Public Mnemonik As String
        Public IdFlagi As Integer
    End Structure


End Class
