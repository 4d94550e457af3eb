' Builds one electronic invoice or correction-invoice XML file from a set of DataTables and writes
' it to PlikXML, returning True only when every stage succeeds. Header data comes from the first
' DtDoc row, and contractor blocks are delegated to fs_KamsoftXMLKh. DtPoz is walked twice, first
' for the product list and then for the invoice lines, and DtVat supplies the per-rate summary.
' Each Try stage reports its failure through blad and returns False before anything is written.
' When konf.VBool7 is set, an XSL stylesheet read from StartowyDir is spliced into the serialized
' text, and the xml-stylesheet instruction points at the document itself.
Imports System.IO
Imports System.Xml
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Korekta switches every position and summary value to the after/before correction columns.
    ''' RozbicieDostawy picks per-line quantity and VAT sources and decides whether expiry date and
    ''' series are written. twPoleBLOZ and twPoleKSZSA name optional DtPoz columns, and an empty
    ''' name skips the matching element. DtPoz rows with a null tw_id are modified in place.
    ''' </summary>
    Private Function fs_KamsoftXML(DtDoc As DataTable, DtPoz As DataTable, DtVat As DataTable _
                           , DtPlatnik As DataTable, DtOdbiorca As DataTable, DtSprzedawca As DataTable, PlikXML As String, twPoleBLOZ As String, twPoleKSZSA As String, Korekta As Boolean, RozbicieDostawy As Decimal) As Boolean

        'rozbicieDostawy 0 - nierozbijalna 1 - cała 2 - rozbita
        If DtDoc.Rows.Count < 1 Then
            Return False
        End If
        Dim transformataXsl As String = ""
        Try
            ' The stylesheet is read up front so an unreadable file is caught before the XML is
            ' built; an empty transformataXsl later skips the splice but not the instruction and
            ' placeholder.
            If konf.VBool7 Then transformataXsl = IO.File.ReadAllText(Path.Combine(StartowyDir, XSLKamsoftFile))
        Catch ex As Exception
            blad("Błąd odczytu pliku z transformatą Kamsoft. Wyłączono opcję generowania transformaty", ex, Nothing, Nothing)
            ' Clearing the flag on konf rather than on a local keeps the stylesheet instruction
            ' and placeholder out of this document and leaves the option off for later calls that
            ' read the same konf.
            konf.VBool7 = False
        End Try

        Dim drD As DataRow = DtDoc.Rows(0)
        ' dok_CenyTyp 0 means net prices, and any other value marks the document as gross; this is
        ' emitted on every line as rodzaj-ceny N or B.
        Dim Brutto As Boolean = IIf(drD("dok_CenyTyp") = 0, False, True)
        Dim platnikId As Integer = drD("dok_PlatnikId")
        Dim odbiorcaId As Integer = drD("dok_OdbiorcaId")
        Dim waluta As String = "PLN"
        ' The currency code is trimmed, upper-cased and cut to three characters, so " eur" becomes
        ' "EUR". A null or empty field keeps PLN, which later decides between domestic and
        ' currency price columns.
        If Not IsDBNull(drD("dok_Waluta")) AndAlso Not String.IsNullOrEmpty(drD("dok_Waluta").ToString) Then
            waluta = Microsoft.VisualBasic.Left(drD("dok_Waluta").ToString.Trim.ToUpper, 3)
        End If
        Dim doc_Id As Integer = drD("dok_id")
        Dim przyczynaKorekty As String = "Nie podano przyczyny"
        ' The correction reason is taken from the first position whose pkr_Nazwa is non-blank, and
        ' later positions are ignored. With none, the fixed fallback text is kept.
        If Korekta Then
            For Each dr As DataRow In DtPoz.Rows
                If Not IsDBNull(dr("pkr_Nazwa")) AndAlso Not String.IsNullOrEmpty(dr("pkr_Nazwa").ToString.Trim) Then
                    przyczynaKorekty = dr("pkr_Nazwa").ToString.Trim
                    Exit For
                End If
            Next
        End If


        'tworzymy plik
        Dim xmlDoc As XmlDocument = New XmlDocument()
        ' These element and amount variables are shared across the header, line and summary
        ' stages; tVal and the fWart values only ever hold the most recent amount.
        Dim ksxXML As XmlElement
        Dim fakturyXML As XmlElement
        Dim fakturaXML As XmlElement
        Dim towaryXML As XmlElement
        Dim towarXML As XmlElement
        Dim naglowekXML As XmlElement
        Dim pozycjeXML As XmlElement
        Dim pozycjaXML As XmlElement
        Dim podsumowanieXML As XmlElement
        Dim lista_stawekXML As XmlElement
        Dim stawkaXML As XmlElement
        Dim vatVal As String
        Dim tVal As Decimal
        Dim fIloscVal As Decimal
        Dim fWartNettoPo, fWartNettoPrz, fWartBruttoPo, fWartBruttoPrz, fWartVatPo, fWartVatPrz As Decimal
        Dim seria As String
        Try
            'utworzenie nagłówka pliku
            Dim docNode As XmlDeclaration
            docNode = xmlDoc.CreateXmlDeclaration("1.0", "utf-8", Nothing)
            ' With the stylesheet option the node order becomes: declaration, xml-stylesheet
            ' instruction, placeholder comment, root element. PrependChild puts the instruction
            ' first, and InsertBefore then moves the declaration ahead of it, because a
            ' declaration must be the very first node.
            If konf.VBool7 Then
                Dim pi As XmlProcessingInstruction
                pi = xmlDoc.PrependChild(xmlDoc.CreateProcessingInstruction("xml-stylesheet", "type=""text/xsl"" href=""#"""))
                xmlDoc.InsertBefore(docNode, pi)
                ' Placeholder only. After serialization the text "<!--RALSAZA Schema Insert-->"
                ' is replaced by the opening xsl:stylesheet tag, so this comment text must match
                ' that search string exactly.
                xmlDoc.AppendChild(xmlDoc.CreateComment("RALSAZA Schema Insert"))
                ksxXML = xmlDoc.AppendChild(xmlDoc.CreateElement("dokumenty"))
            Else
                ksxXML = xmlDoc.AppendChild(xmlDoc.CreateElement("dokumenty"))
                ' Without the stylesheet, the root is appended first and the declaration is
                ' inserted in front of it for the same reason.
                xmlDoc.InsertBefore(docNode, ksxXML)
            End If
            ' The namespace declarations are added as plain attributes. The elements themselves
            ' are created without a namespace URI, so the namespace exists only in the serialized
            ' text.
            Dim xmlns As XmlAttribute = xmlDoc.CreateAttribute("xmlns")
            xmlns.Value = "http://www.ks-ewd.pl/osoz-edi"
            ksxXML.Attributes.Append(xmlns)
            Dim xmlnsxsi As XmlAttribute = xmlDoc.CreateAttribute("xmlns:xsi")
            xmlnsxsi.Value = "http://www.w3.org/2001/XMLSchema-instance"
            ksxXML.Attributes.Append(xmlnsxsi)
            ' This attribute is created with an xsi prefix but no namespace URI, which is why the
            ' serialized text is patched after writing.
            Dim schemaLocation As XmlAttribute = xmlDoc.CreateAttribute("xsi:schemaLocation")
            schemaLocation.Value = "http://www.ks-ewd.pl/osoz-edi/osoz-edi.xsd"
            ksxXML.Attributes.Append(schemaLocation)
            'nagłówek

            Dim infoXML As XmlElement = ksxXML.AppendChild(xmlDoc.CreateElement("info"))
            infoXML.AppendChild(xmlDoc.CreateElement("wersja")).AppendChild(xmlDoc.CreateTextNode("2020.01.0.0"))
            infoXML.AppendChild(xmlDoc.CreateElement("copyright")).AppendChild(xmlDoc.CreateTextNode("Wszelkie prawa dotyczące formatu OSOZ-EDI są zastrzeżone przez KAMSOFT S.A. Korzystanie z formatu OSOZ-EDI wymaga rejestracji na Portalu KS-EWD oraz spełnienia warunków określonych na stronie www.ks-ewd.pl/osoz-edi."))
            infoXML.AppendChild(xmlDoc.CreateElement("data-utworzenia")).AppendChild(xmlDoc.CreateTextNode(Now.ToString("yyyy-MM-ddTHH:mm:ss")))
            infoXML.AppendChild(xmlDoc.CreateElement("komentarz")).AppendChild(xmlDoc.CreateTextNode("Elektroniczny obraz faktury VAT"))
            Dim systemXML As XmlElement = infoXML.AppendChild(xmlDoc.CreateElement("system"))
            systemXML.AppendChild(xmlDoc.CreateElement("nazwa")).AppendChild(xmlDoc.CreateTextNode(reg_proj))
            systemXML.AppendChild(xmlDoc.CreateElement("producent")).AppendChild(xmlDoc.CreateTextNode("Producent Oprogramowania"))
            systemXML.AppendChild(xmlDoc.CreateElement("email")).AppendChild(xmlDoc.CreateTextNode("biuro@producent.example"))
        Catch ex As Exception
            ' A failure here leaves ksxXML unusable, so the method stops instead of building
            ' contractors on a missing root.
            blad("Błąd tworzenia nagłówka XML", ex, Nothing, Nothing)
            Return False
        End Try

        'dane kontrahenta
        Dim kontrahenciXML As XmlElement = ksxXML.AppendChild(xmlDoc.CreateElement("kontrahenci"))
        ' A payer is mandatory, so an empty DtPlatnik fails the whole document. Its id is used
        ' both as buyer and as payer in the header.
        If DtPlatnik.Rows.Count = 0 OrElse Not fs_KamsoftXMLKh(DtPlatnik, kontrahenciXML, xmlDoc, True) Then
            blad("Błąd tworzenia danych XML kontrhaneta płatnika", Nothing, Nothing, Nothing)
            Return False
        End If
        ' The recipient gets its own contractor block only when its id differs from the payer's.
        ' Otherwise the header just repeats the payer id in the recipient field.
        If DtOdbiorca.Rows.Count > 0 AndAlso DtPlatnik.Rows.Count > 0 AndAlso platnikId <> odbiorcaId Then
            If DtOdbiorca.Rows.Count = 0 OrElse Not fs_KamsoftXMLKh(DtOdbiorca, kontrahenciXML, xmlDoc, True) Then
                blad("Błąd tworzenia danych XML kontrhaneta odbiorcy", Nothing, Nothing, Nothing)
                Return False
            End If
        End If

        ' The seller block is optional and is the only contractor call passed False as its last
        ' argument.
        If DtSprzedawca.Rows.Count > 0 Then
            If DtSprzedawca.Rows.Count = 0 OrElse Not fs_KamsoftXMLKh(DtSprzedawca, kontrahenciXML, xmlDoc, False) Then
                blad("Błąd tworzenia danych XML kontrhaneta sprzedawcy", Nothing, Nothing, Nothing)
                Return False
            End If
        End If

        'towary
        'pozycje

        Try
            ' Positions without a product id get synthetic ids counting up from this base. For
            ' example, the first two such rows get 999990000 and 999990001.
            Dim nId As Integer = 999990000
            towaryXML = ksxXML.AppendChild(xmlDoc.CreateElement("towary"))
            For Each drP As DataRow In DtPoz.Rows
                towarXML = towaryXML.AppendChild(xmlDoc.CreateElement("towar"))
                ' The row itself is updated, with tw_Rodzaj set to -2 and tw_id filled, so the
                ' second pass over DtPoz reads the same synthetic id for id-towaru. That pass must
                ' therefore run after this loop, and the caller's table is changed.
                If IsDBNull(drP("tw_id")) Then
                    drP("tw_Rodzaj") = -2
                    drP("tw_id") = nId
                    vatVal = nId.ToString()
                    nId += 1
                Else
                    vatVal = drP("tw_id").ToString()
                End If
                towarXML.AppendChild(xmlDoc.CreateElement("id-towaru")).AppendChild(xmlDoc.CreateTextNode(vatVal))
                ' Product names are cut to 100 characters without trimming.
                towarXML.AppendChild(xmlDoc.CreateElement("nazwa")).AppendChild(xmlDoc.CreateTextNode(Microsoft.VisualBasic.Left(drP("tw_nazwa").ToString(), 100)))
                ' The twPoleBLOZ value is emitted only when its trimmed text has exactly seven
                ' characters. AndAlso stops at the first false test, which guarantees the IsDBNull
                ' check runs before CStr.
                If Not String.IsNullOrEmpty(twPoleBLOZ) AndAlso Not IsDBNull(drP(twPoleBLOZ)) AndAlso Not String.IsNullOrEmpty(CStr(drP(twPoleBLOZ))) AndAlso drP(twPoleBLOZ).ToString.Trim.Length = 7 Then
                    towarXML.AppendChild(xmlDoc.CreateElement("id-towaru-ks")).AppendChild(xmlDoc.CreateTextNode(drP(twPoleBLOZ).ToString.Trim))
                End If
                If Korekta Then
                    ' In a correction, the product's rate is the after-correction symbol, cut to
                    ' five characters like the summary rates.
                    vatVal = Microsoft.VisualBasic.Left(drP("vatSymbolPo").ToString.Trim, 5)
                Else
                    vatVal = Microsoft.VisualBasic.Left(drP("vat_symbol").ToString.Trim, 5)
                End If
                towarXML.AppendChild(xmlDoc.CreateElement("stawka-vat")).AppendChild(xmlDoc.CreateTextNode(vatVal))
                ' PKWiU and the product code are skipped when null or empty and cut to 15
                ' characters.
                If Not IsDBNull(drP("tw_PKWiU")) AndAlso Not String.IsNullOrEmpty(CStr(drP("tw_PKWiU"))) Then
                    towarXML.AppendChild(xmlDoc.CreateElement("pkwiu")).AppendChild(xmlDoc.CreateTextNode(Microsoft.VisualBasic.Left(drP("tw_PKWiU").ToString, 15)))
                End If
                If Not IsDBNull(drP("tw_KodTowaru")) AndAlso Not String.IsNullOrEmpty(CStr(drP("tw_KodTowaru"))) Then
                    towarXML.AppendChild(xmlDoc.CreateElement("kod-cn")).AppendChild(xmlDoc.CreateTextNode(Microsoft.VisualBasic.Left(drP("tw_KodTowaru").ToString, 15)))
                End If
                ' The twPoleKSZSA value is accepted only when it is numeric and shorter than ten
                ' trimmed characters; any other value is silently dropped.
                If Not String.IsNullOrEmpty(twPoleKSZSA) AndAlso Not IsDBNull(drP(twPoleKSZSA)) AndAlso Not String.IsNullOrEmpty(CStr(drP(twPoleKSZSA))) AndAlso drP(twPoleKSZSA).ToString.Trim.Length < 10 AndAlso IsNumeric(drP(twPoleKSZSA).ToString) Then
                    towarXML.AppendChild(xmlDoc.CreateElement("id-towaru-ckt")).AppendChild(xmlDoc.CreateTextNode(drP(twPoleKSZSA).ToString.Trim))
                End If
            Next

            'dokumenty
            fakturyXML = ksxXML.AppendChild(xmlDoc.CreateElement("faktury"))
            ' A single faktura element is produced per file, since only one DtDoc row is used.
            fakturaXML = fakturyXML.AppendChild(xmlDoc.CreateElement("faktura"))
            naglowekXML = fakturaXML.AppendChild(xmlDoc.CreateElement("naglowek"))
            Dim dataVal As Date = drD("dok_DataWyst")
            ' The issue date always carries a midnight time part, while the sale, due, delivery
            ' and rate dates are written as plain dates.
            naglowekXML.AppendChild(xmlDoc.CreateElement("data-wystawienia")).AppendChild(xmlDoc.CreateTextNode(dataVal.ToString("yyyy-MM-ddT00:00:00")))
            ' data-sprzedazy is written for any non-null completion date. data-dostawy below reads
            ' the same field but also requires it to be later than the cutoff literal.
            If Not IsDBNull(drD("dok_DataZakonczenia")) Then
                dataVal = drD("dok_DataZakonczenia")
                naglowekXML.AppendChild(xmlDoc.CreateElement("data-sprzedazy")).AppendChild(xmlDoc.CreateTextNode(dataVal.ToString("yyyy-MM-dd")))
            End If
            ' The seller contractor id is a fixed literal regardless of DtSprzedawca, while buyer
            ' and payer both use platnikId.
            naglowekXML.AppendChild(xmlDoc.CreateElement("id-knt-sprzedawcy")).AppendChild(xmlDoc.CreateTextNode("999999999"))
            naglowekXML.AppendChild(xmlDoc.CreateElement("id-knt-nabywcy")).AppendChild(xmlDoc.CreateTextNode(platnikId.ToString))
            naglowekXML.AppendChild(xmlDoc.CreateElement("id-knt-odbiorcy")).AppendChild(xmlDoc.CreateTextNode(odbiorcaId.ToString))
            naglowekXML.AppendChild(xmlDoc.CreateElement("id-knt-platnika")).AppendChild(xmlDoc.CreateTextNode(platnikId.ToString))
            ' Dates not later than the cutoff literal are treated as unset and the element is
            ' omitted. The IsDBNull test comes first so DBNull is never compared with a date.
            If Not IsDBNull(drD("dok_PlatTermin")) AndAlso drD("dok_PlatTermin") > #1/1/2000# Then
                dataVal = drD("dok_PlatTermin")
                naglowekXML.AppendChild(xmlDoc.CreateElement("termin-platnosci")).AppendChild(xmlDoc.CreateTextNode(dataVal.ToString("yyyy-MM-dd")))
            End If
            ' Text header fields are trimmed and cut to fixed lengths: number 50, type 15, title
            ' 50 and remarks 100.
            If Not IsDBNull(drD("dok_NrPelny")) AndAlso Not String.IsNullOrEmpty(CStr(drD("dok_NrPelny"))) Then
                naglowekXML.AppendChild(xmlDoc.CreateElement("nr-faktury")).AppendChild(xmlDoc.CreateTextNode(Microsoft.VisualBasic.Left(drD("dok_NrPelny").ToString.Trim, 50)))
            End If
            If Not IsDBNull(drD("dok_MnemonikDokumentu")) AndAlso Not String.IsNullOrEmpty(CStr(drD("dok_MnemonikDokumentu"))) Then
                naglowekXML.AppendChild(xmlDoc.CreateElement("typ-faktury")).AppendChild(xmlDoc.CreateTextNode(Microsoft.VisualBasic.Left(drD("dok_MnemonikDokumentu").ToString.Trim, 15)))
            End If
            ' rodzaj-faktury is always FV and czy-przecena always N; only czy-korekta follows
            ' Korekta.
            naglowekXML.AppendChild(xmlDoc.CreateElement("rodzaj-faktury")).AppendChild(xmlDoc.CreateTextNode("FV"))
            If Not IsDBNull(drD("dok_NazwaTypuDokumentu")) AndAlso Not String.IsNullOrEmpty(CStr(drD("dok_NazwaTypuDokumentu"))) Then
                naglowekXML.AppendChild(xmlDoc.CreateElement("tytul-faktury")).AppendChild(xmlDoc.CreateTextNode(Microsoft.VisualBasic.Left(drD("dok_NazwaTypuDokumentu").ToString.Trim, 50)))
            End If

            naglowekXML.AppendChild(xmlDoc.CreateElement("id-faktury")).AppendChild(xmlDoc.CreateTextNode(doc_Id.ToString))
            If Not IsDBNull(drD("dok_Uwagi")) AndAlso Not String.IsNullOrEmpty(CStr(drD("dok_Uwagi"))) Then
                naglowekXML.AppendChild(xmlDoc.CreateElement("uwagi")).AppendChild(xmlDoc.CreateTextNode(Microsoft.VisualBasic.Left(drD("dok_Uwagi").ToString.Trim, 100)))
            End If
            naglowekXML.AppendChild(xmlDoc.CreateElement("czy-korekta")).AppendChild(xmlDoc.CreateTextNode(If(Korekta, "T", "N")))
            naglowekXML.AppendChild(xmlDoc.CreateElement("czy-przecena")).AppendChild(xmlDoc.CreateTextNode("N"))
            'Korekta
            If Korekta Then
                ' Original-document references are emitted only in correction mode, each one
                ' independently. The reason element is always present there, falling back to the
                ' default text.
                If Not IsDBNull(drD("dok_DoDokNrPelny")) AndAlso Not String.IsNullOrEmpty(CStr(drD("dok_DoDokNrPelny"))) Then
                    naglowekXML.AppendChild(xmlDoc.CreateElement("nr-faktury-oryginalu")).AppendChild(xmlDoc.CreateTextNode(Microsoft.VisualBasic.Left(drD("dok_DoDokNrPelny").ToString.Trim, 25)))
                End If
                If Not IsDBNull(drD("dok_DoDokId")) AndAlso drD("dok_DoDokId") > 0 Then
                    naglowekXML.AppendChild(xmlDoc.CreateElement("id-faktury-oryginalu")).AppendChild(xmlDoc.CreateTextNode(Microsoft.VisualBasic.Left(drD("dok_DoDokId").ToString, 18)))
                End If
                naglowekXML.AppendChild(xmlDoc.CreateElement("podstawa-korekty")).AppendChild(xmlDoc.CreateTextNode(Microsoft.VisualBasic.Left(przyczynaKorekty, 60)))
            End If
            ' A null exchange rate counts as 1. Together with the PLN code, this selects the
            ' domestic price columns further down.
            Dim kursWaluty As Decimal
            If Not IsDBNull(drD("dok_WalutaKurs")) Then
                kursWaluty = CDec(drD("dok_WalutaKurs"))
            Else
                kursWaluty = 1
            End If
            ' Header totals are converted into the document currency by dividing by the rate and
            ' rounding to two places. For example, a net total of 430.00 at rate 4.30 gives
            ' 100.00.
            tVal = Math.Round(drD("dok_WartNetto") / kursWaluty, 2)
            ' Formatting with "0.00" and replacing commas gives a dot separator even under a comma
            ' culture, so 1234,5 is written as 1234.50. The pattern has no group separator, so no
            ' other comma can appear.
            naglowekXML.AppendChild(xmlDoc.CreateElement("wartosc-netto")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
            tVal = Math.Round(drD("dok_WartBrutto") / kursWaluty, 2)
            naglowekXML.AppendChild(xmlDoc.CreateElement("wartosc-brutto")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
            tVal = Math.Round(drD("dok_WartVat") / kursWaluty, 2)
            naglowekXML.AppendChild(xmlDoc.CreateElement("wartosc-vat")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
            ' The payment form follows the largest positive amount among the five payment fields.
            ' The comparison is strict, so on a tie the earlier field wins. For example, 100 due,
            ' 100 cash and 150 transfer yields variant 5.
            Dim wariant As Integer = -1
            Dim maxKwt As Decimal = 0
            If Not IsDBNull(drD("dok_KwDoZaplaty")) AndAlso drD("dok_KwDoZaplaty") > 0 AndAlso maxKwt < drD("dok_KwDoZaplaty") Then
                maxKwt = drD("dok_KwDoZaplaty")
                wariant = 1
            End If
            If Not IsDBNull(drD("dok_KwGotowka")) AndAlso drD("dok_KwGotowka") > 0 AndAlso maxKwt < drD("dok_KwGotowka") Then
                maxKwt = drD("dok_KwGotowka")
                wariant = 2
            End If
            If Not IsDBNull(drD("dok_KwKarta")) AndAlso drD("dok_KwKarta") > 0 AndAlso maxKwt < drD("dok_KwKarta") Then
                maxKwt = drD("dok_KwKarta")
                wariant = 3
            End If
            If Not IsDBNull(drD("dok_KwKredyt")) AndAlso drD("dok_KwKredyt") > 0 AndAlso maxKwt < drD("dok_KwKredyt") Then
                maxKwt = drD("dok_KwKredyt")
                wariant = 4
            End If
            If Not IsDBNull(drD("dok_KwPrzelew")) AndAlso drD("dok_KwPrzelew") > 0 AndAlso maxKwt < drD("dok_KwPrzelew") Then
                maxKwt = drD("dok_KwPrzelew")
                wariant = 5
            End If
            ' With no positive amount, wariant stays -1, no case matches and this default is kept.
            ' The result is cut to 40 characters.
            Dim FormaPlat As String = "przelew"
            Select Case wariant
                Case 1
                    'Forma płatności: 1.Przelew
                    If Not String.IsNullOrEmpty(drD("FPrzelew").ToString) Then
                        FormaPlat = drD("FPrzelew").ToString
                    End If
                Case 2
                    'Forma płatności: 2.Gotówka
                    FormaPlat = "Gotówka"
                Case 3
                    'Forma płatności: 3.Karta
                    If Not String.IsNullOrEmpty(drD("FKarta").ToString) Then
                        ' The FKarta text is appended directly after the label, without a
                        ' separator; FKredyt below works the same way.
                        FormaPlat = "Karta kredytowa/Pobranie" & drD("FKarta").ToString
                    Else
                        FormaPlat = "Karta kredytowa/Pobranie"
                    End If
                Case 4
                    'Forma płatności: 4.Kredyt
                    If Not String.IsNullOrEmpty(drD("FKredyt").ToString) Then
                        FormaPlat = "Kredyt/Pobranie" & drD("FKredyt").ToString
                    Else
                        FormaPlat = "Kredyt/Pobranie"
                    End If
                Case 5
                    'Forma płatności: 5.Inna
                    FormaPlat = "Zapłacono przelewem"
            End Select
            naglowekXML.AppendChild(xmlDoc.CreateElement("forma-platnosci")).AppendChild(xmlDoc.CreateTextNode(Microsoft.VisualBasic.Left(FormaPlat, 40)))
            ' liczba-poz is the DtPoz row count, which equals the number of pozycja elements
            ' written below.
            naglowekXML.AppendChild(xmlDoc.CreateElement("liczba-poz")).AppendChild(xmlDoc.CreateTextNode(DtPoz.Rows.Count.ToString))
            If Not IsDBNull(drD("dok_DataZakonczenia")) AndAlso drD("dok_DataZakonczenia") > #1/1/2000# Then
                dataVal = drD("dok_DataZakonczenia")
                naglowekXML.AppendChild(xmlDoc.CreateElement("data-dostawy")).AppendChild(xmlDoc.CreateTextNode(dataVal.ToString("yyyy-MM-dd")))
            End If
            naglowekXML.AppendChild(xmlDoc.CreateElement("waluta")).AppendChild(xmlDoc.CreateTextNode(waluta))
            ' The rate is written with four decimals, so 4.3 becomes 4.3000 and a missing rate
            ' becomes 1.0000.
            naglowekXML.AppendChild(xmlDoc.CreateElement("waluta-kurs")).AppendChild(xmlDoc.CreateTextNode(kursWaluty.ToString("0.0000").Replace(",", ".")))
            ' The rate date is written only for a foreign document, meaning a rate other than 1 or
            ' a currency other than PLN.
            If kursWaluty <> 1 OrElse String.Compare(waluta, "PLN") <> 0 Then
                If Not IsDBNull(drD("dok_WalutaDataKursu")) AndAlso drD("dok_WalutaDataKursu") > #1/1/2000# Then
                    dataVal = drD("dok_WalutaDataKursu")
                    naglowekXML.AppendChild(xmlDoc.CreateElement("waluta-kurs-data")).AppendChild(xmlDoc.CreateTextNode(dataVal.ToString("yyyy-MM-dd")))
                End If
            End If
            ' The -pln totals are written as stored, without dividing by the rate, so at rate 1
            ' they equal the converted totals above.
            tVal = CDec(drD("dok_WartBrutto"))
            naglowekXML.AppendChild(xmlDoc.CreateElement("wartosc-brutto-pln")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
            tVal = CDec(drD("dok_WartNetto"))
            naglowekXML.AppendChild(xmlDoc.CreateElement("wartosc-netto-pln")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
            tVal = CDec(drD("dok_WartVat"))
            naglowekXML.AppendChild(xmlDoc.CreateElement("wartosc-vat-pln")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
            pozycjeXML = fakturaXML.AppendChild(xmlDoc.CreateElement("pozycje"))
            Dim nPoz As Integer = 1
            ' This is the second pass over the same rows, and tw_id may now be a synthetic id set
            ' by the product loop.
            For Each drP As DataRow In DtPoz.Rows
                pozycjaXML = pozycjeXML.AppendChild(xmlDoc.CreateElement("pozycja"))
                vatVal = drP("tw_id").ToString()
                ' The line id is the document id followed by the running position number as text,
                ' so document 57, position 3 gives "573".
                pozycjaXML.AppendChild(xmlDoc.CreateElement("id-poz-faktury")).AppendChild(xmlDoc.CreateTextNode(doc_Id.ToString & nPoz.ToString))
                ' In a correction, positions are renumbered from 1; otherwise the stored
                ' ob_DokHanLp is used.
                If Korekta Then
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("nr-poz-faktury")).AppendChild(xmlDoc.CreateTextNode(nPoz.ToString))
                Else
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("nr-poz-faktury")).AppendChild(xmlDoc.CreateTextNode(drP("ob_DokHanLp").ToString))
                End If
                pozycjaXML.AppendChild(xmlDoc.CreateElement("id-towaru")).AppendChild(xmlDoc.CreateTextNode(drP("tw_id").ToString))
                If Korekta Then
                    ' Price columns switch to their currency variants unless the rate is 1 and the
                    ' code is PLN. Each price is written with its before-correction counterpart.
                    If kursWaluty = 1 AndAlso String.Compare(waluta, "PLN") = 0 Then
                        tVal = CDec(drP("CenaNettoPo"))
                    Else
                        tVal = CDec(drP("CenaWalNettoPo"))
                    End If
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("cena-netto-bu")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
                    If kursWaluty = 1 AndAlso String.Compare(waluta, "PLN") = 0 Then
                        tVal = CDec(drP("CenaNettoPrzed"))
                    Else
                        tVal = CDec(drP("CenaWalNettoPrzed"))
                    End If
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("cena-netto-bu-przed-kor")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
                    If kursWaluty = 1 AndAlso String.Compare(waluta, "PLN") = 0 Then
                        tVal = CDec(drP("CenaNettoPoRPo"))
                    Else
                        tVal = CDec(drP("CenaWalNettoPoRPo"))
                    End If
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("cena-netto")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
                    If kursWaluty = 1 AndAlso String.Compare(waluta, "PLN") = 0 Then
                        tVal = CDec(drP("CenaNettoPoRPrzed"))
                    Else
                        tVal = CDec(drP("CenaWalNettoPoRPrzed"))
                    End If
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("cena-netto-przed-kor")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
                    'wartosc jest obliczana w raporcie stad rozbieznosci
                    If kursWaluty = 1 Then
                        ' Value columns are chosen on the rate alone. At rate 1, all six values,
                        ' VAT included, are read directly. Otherwise VAT is gross minus net, so
                        ' 123.00 gross and 100.00 net give 23.00.
                        fWartNettoPo = CDec(drP("WartNettoPo"))
                        fWartBruttoPo = CDec(drP("WartBruttoPo"))
                        fWartVatPo = CDec(drP("WartVatPo"))
                        fWartNettoPrz = CDec(drP("WartNettoPrzed"))
                        fWartBruttoPrz = CDec(drP("WartBruttoPrzed"))
                        fWartVatPrz = CDec(drP("WartVatPrzed"))
                    Else
                        fWartNettoPo = CDec(drP("WartWalNettoPoRPo"))
                        fWartBruttoPo = CDec(drP("WartWalBruttoPoRPo"))
                        fWartVatPo = fWartBruttoPo - fWartNettoPo
                        fWartNettoPrz = CDec(drP("WartWalNettoPoRPrzed"))
                        fWartBruttoPrz = CDec(drP("WartWalBruttoPoRPrzed"))
                        fWartVatPrz = fWartBruttoPrz - fWartNettoPrz
                    End If
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("wartosc-netto")).AppendChild(xmlDoc.CreateTextNode(fWartNettoPo.ToString("0.00").Replace(",", ".")))
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("wartosc-netto-przed-kor")).AppendChild(xmlDoc.CreateTextNode(fWartNettoPrz.ToString("0.00").Replace(",", ".")))
                    If kursWaluty = 1 AndAlso String.Compare(waluta, "PLN") = 0 Then
                        tVal = CDec(drP("CenaBruttoPo"))
                    Else
                        tVal = CDec(drP("CenaWalBruttoPo"))
                    End If
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("cena-brutto-bu")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
                    If kursWaluty = 1 AndAlso String.Compare(waluta, "PLN") = 0 Then
                        tVal = CDec(drP("CenaBruttoPrzed"))
                    Else
                        tVal = CDec(drP("CenaWalBruttoPrzed"))
                    End If
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("cena-brutto-bu-przed-kor")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
                    If kursWaluty = 1 AndAlso String.Compare(waluta, "PLN") = 0 Then
                        tVal = CDec(drP("CenaBruttoPoRPo"))
                    Else
                        tVal = CDec(drP("CenaWalBruttoPoRPo"))
                    End If
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("cena-brutto")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
                    If kursWaluty = 1 AndAlso String.Compare(waluta, "PLN") = 0 Then
                        tVal = CDec(drP("CenaBruttoPoRPrzed"))
                    Else
                        tVal = CDec(drP("CenaWalBruttoPoRPrzed"))
                    End If
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("cena-brutto-przed-kor")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("wartosc-brutto")).AppendChild(xmlDoc.CreateTextNode(fWartBruttoPo.ToString("0.00").Replace(",", ".")))
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("wartosc-brutto-przed-kor")).AppendChild(xmlDoc.CreateTextNode(fWartBruttoPrz.ToString("0.00").Replace(",", ".")))
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("rodzaj-ceny")).AppendChild(xmlDoc.CreateTextNode(If(Brutto, "B", "N")))
                    ' Quantities are written with five decimals, so 2 becomes 2.00000. The unit is
                    ' passed as stored in ob_jm, without truncation.
                    fIloscVal = CDec(drP("IloscPo"))
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("ilosc")).AppendChild(xmlDoc.CreateTextNode(fIloscVal.ToString("0.00000").Replace(",", ".")))
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("jednostka-miary")).AppendChild(xmlDoc.CreateTextNode(drP("ob_jm")))
                    fIloscVal = CDec(drP("IloscPrzed"))
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("ilosc-przed-kor")).AppendChild(xmlDoc.CreateTextNode(fIloscVal.ToString("0.00000").Replace(",", ".")))
                    ' Line-level VAT symbols are trimmed but, unlike the product and summary
                    ' rates, not cut to five characters.
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("stawka-vat")).AppendChild(xmlDoc.CreateTextNode(drP("vatSymbolPo").ToString.Trim))
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("wartosc-vat")).AppendChild(xmlDoc.CreateTextNode(fWartVatPo.ToString("0.00").Replace(",", ".")))
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("stawka-vat-przed-kor")).AppendChild(xmlDoc.CreateTextNode(drP("vatSymbolPrzed").ToString.Trim))
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("wartosc-vat-przed-kor")).AppendChild(xmlDoc.CreateTextNode(fWartVatPrz.ToString("0.00").Replace(",", ".")))

                Else
                    ' Non-correction lines use the ob_ columns, with the same PLN-versus-currency
                    ' rule as in a correction.
                    If kursWaluty = 1 AndAlso String.Compare(waluta, "PLN") = 0 Then
                        tVal = CDec(drP("ob_CenaNetto"))
                    Else
                        tVal = CDec(drP("ob_CenaWalNetto"))
                    End If
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("cena-netto-bu")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
                    If kursWaluty = 1 AndAlso String.Compare(waluta, "PLN") = 0 Then
                        tVal = CDec(drP("ob_CenaNettoPoR"))
                    Else
                        tVal = CDec(drP("ob_CenaWalNettoPoR"))
                    End If
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("cena-netto")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
                    ' A RozbicieDostawy value of 3 takes the warehouse quantity ob_IloscMag. Any
                    ' other value takes the quantity in the position's unit, which pairs with
                    ' JMPozycji below.
                    If RozbicieDostawy = 3 Then
                        fIloscVal = CDec(drP("ob_IloscMag"))
                    Else
                        fIloscVal = CDec(drP("IloscJMPozycji"))
                    End If
                    ' With value 3, VAT is always gross minus net. Otherwise, at rate 1 it is read
                    ' from WartVatFSPozycji, and only in a foreign currency is it derived, for
                    ' example 246.00 - 200.00 = 46.00.
                    If RozbicieDostawy = 3 Then
                        If kursWaluty = 1 Then
                            fWartNettoPo = CDec(drP("ob_WartNettoPoR"))
                            fWartBruttoPo = CDec(drP("ob_WartBruttoPoR"))
                            fWartVatPo = fWartBruttoPo - fWartNettoPo
                        Else
                            fWartNettoPo = CDec(drP("ob_WartWalNettoPoR"))
                            fWartBruttoPo = CDec(drP("ob_WartWalBruttoPoR"))
                            fWartVatPo = fWartBruttoPo - fWartNettoPo
                        End If
                    Else
                        If kursWaluty = 1 Then
                            fWartNettoPo = CDec(drP("ob_WartNettoPoR"))
                            fWartBruttoPo = CDec(drP("ob_WartBruttoPoR"))
                            fWartVatPo = CDec(drP("WartVatFSPozycji"))
                        Else
                            fWartNettoPo = CDec(drP("ob_WartWalNettoPoR"))
                            fWartBruttoPo = CDec(drP("ob_WartWalBruttoPoR"))
                            fWartVatPo = fWartBruttoPo - fWartNettoPo
                        End If
                    End If
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("wartosc-netto")).AppendChild(xmlDoc.CreateTextNode(fWartNettoPo.ToString("0.00").Replace(",", ".")))
                    If kursWaluty = 1 AndAlso String.Compare(waluta, "PLN") = 0 Then
                        tVal = CDec(drP("ob_CenaBrutto"))
                    Else
                        tVal = CDec(drP("ob_CenaWalBrutto"))
                    End If
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("cena-brutto-bu")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
                    If kursWaluty = 1 AndAlso String.Compare(waluta, "PLN") = 0 Then
                        tVal = CDec(drP("ob_CenaBruttoPoR"))
                    Else
                        tVal = CDec(drP("ob_CenaWalBruttoPoR"))
                    End If
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("cena-brutto")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("wartosc-brutto")).AppendChild(xmlDoc.CreateTextNode(fWartBruttoPo.ToString("0.00").Replace(",", ".")))
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("rodzaj-ceny")).AppendChild(xmlDoc.CreateTextNode(If(Brutto, "B", "N")))
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("ilosc")).AppendChild(xmlDoc.CreateTextNode(fIloscVal.ToString("0.00000").Replace(",", ".")))
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("jednostka-miary")).AppendChild(xmlDoc.CreateTextNode(drP("JMPozycji")))
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("stawka-vat")).AppendChild(xmlDoc.CreateTextNode(drP("vat_symbol").ToString.Trim))
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("wartosc-vat")).AppendChild(xmlDoc.CreateTextNode(fWartVatPo.ToString("0.00").Replace(",", ".")))
                End If
                ' Expiry date and series are emitted only for values 1 and 3. In a correction, the
                ' same values are repeated as the before-correction ones.
                If RozbicieDostawy = 1 Or RozbicieDostawy = 3 Then
                    If Not IsDBNull(drP("ob_Termin")) AndAlso drP("ob_Termin") > #1/1/2000# Then
                        dataVal = drP("ob_Termin")
                        pozycjaXML.AppendChild(xmlDoc.CreateElement("data-waznosci")).AppendChild(xmlDoc.CreateTextNode(dataVal.ToString("yyyy-MM-dd")))
                        If Korekta Then
                            pozycjaXML.AppendChild(xmlDoc.CreateElement("data-waznosci-przed-kor")).AppendChild(xmlDoc.CreateTextNode(dataVal.ToString("yyyy-MM-dd")))
                        End If
                    End If
                    If Not IsDBNull(drP("ob_NumerSeryjny")) AndAlso Not String.IsNullOrEmpty(CStr(drP("ob_NumerSeryjny"))) Then
                        ' The series is trimmed and cut to 15 characters once, then reused in both
                        ' elements.
                        seria = Microsoft.VisualBasic.Left(drP("ob_NumerSeryjny").ToString.Trim, 15)
                        pozycjaXML.AppendChild(xmlDoc.CreateElement("seria")).AppendChild(xmlDoc.CreateTextNode(seria))
                        If Korekta Then
                            pozycjaXML.AppendChild(xmlDoc.CreateElement("seria-przed-kor")).AppendChild(xmlDoc.CreateTextNode(seria))
                        End If
                    End If
                End If
                ' PKWiU and barcode are trimmed, cut to 15 characters, and skipped when null or
                ' empty.
                If Not IsDBNull(drP("tw_PKWiU")) AndAlso Not String.IsNullOrEmpty(CStr(drP("tw_PKWiU"))) Then
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("pkwiu")).AppendChild(xmlDoc.CreateTextNode(Microsoft.VisualBasic.Left(drP("tw_PKWiU").ToString.Trim, 15)))
                    If Korekta Then
                        pozycjaXML.AppendChild(xmlDoc.CreateElement("pkwiu-przed-kor")).AppendChild(xmlDoc.CreateTextNode(Microsoft.VisualBasic.Left(drP("tw_PKWiU").ToString.Trim, 15)))
                    End If
                End If
                If Not IsDBNull(drP("tw_PodstKodKresk")) AndAlso Not String.IsNullOrEmpty(CStr(drP("tw_PodstKodKresk"))) Then
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("kod-kreskowy")).AppendChild(xmlDoc.CreateTextNode(Microsoft.VisualBasic.Left(drP("tw_PodstKodKresk").ToString.Trim, 15)))
                End If
                ' Discounts come from RabatPo and RabatPrzed in a correction and from ob_Rabat
                ' otherwise. They are formatted like the money values.
                If Korekta Then
                    tVal = CDec(drP("RabatPo"))
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("upust")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
                    tVal = CDec(drP("RabatPrzed"))
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("upust-przed-kor")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
                Else
                    tVal = CDec(drP("ob_Rabat"))
                    pozycjaXML.AppendChild(xmlDoc.CreateElement("upust")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
                End If
                ' nPoz advances for every row, so it always equals the position's 1-based order
                ' within DtPoz.
                nPoz += 1
            Next
            '   podsumowanie
            podsumowanieXML = fakturaXML.AppendChild(xmlDoc.CreateElement("podsumowanie"))
            lista_stawekXML = podsumowanieXML.AppendChild(xmlDoc.CreateElement("stawki"))
            ' One stawka element is written per DtVat row. A correction reads the correction
            ' columns, and an ordinary invoice reads the vt_ totals.
            For Each drP As DataRow In DtVat.Rows
                stawkaXML = lista_stawekXML.AppendChild(xmlDoc.CreateElement("stawka"))
                vatVal = Microsoft.VisualBasic.Left(drP("vat_symbol").ToString.Trim, 5)
                stawkaXML.AppendChild(xmlDoc.CreateElement("stawka-vat")).AppendChild(xmlDoc.CreateTextNode(vatVal))
                If Korekta Then
                    fWartVatPo = CDec(drP("WartVatKorekta"))
                    fWartNettoPo = CDec(drP("WartNettoKorekta"))
                    fWartBruttoPo = CDec(drP("WartBruttoKorekta"))
                Else
                    fWartVatPo = CDec(drP("vt_WartVat"))
                    fWartNettoPo = CDec(drP("vt_WartNetto"))
                    fWartBruttoPo = CDec(drP("vt_WartBrutto"))
                End If
                ' Each amount is converted like the header totals, so 46.00 VAT at rate 4.60 gives
                ' 10.00. The unconverted -pln value is added only for a foreign document, whereas
                ' in the header the -pln elements are always written.
                tVal = Math.Round(fWartVatPo / kursWaluty, 2)
                stawkaXML.AppendChild(xmlDoc.CreateElement("wartosc-vat")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
                If kursWaluty <> 1 OrElse String.Compare(waluta, "PLN") <> 0 Then
                    stawkaXML.AppendChild(xmlDoc.CreateElement("wartosc-vat-pln")).AppendChild(xmlDoc.CreateTextNode(fWartVatPo.ToString("0.00").Replace(",", ".")))
                End If
                tVal = Math.Round(fWartNettoPo / kursWaluty, 2)
                stawkaXML.AppendChild(xmlDoc.CreateElement("wartosc-netto")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
                If kursWaluty <> 1 OrElse String.Compare(waluta, "PLN") <> 0 Then
                    stawkaXML.AppendChild(xmlDoc.CreateElement("wartosc-netto-pln")).AppendChild(xmlDoc.CreateTextNode(fWartNettoPo.ToString("0.00").Replace(",", ".")))
                End If
                tVal = Math.Round(fWartBruttoPo / kursWaluty, 2)
                stawkaXML.AppendChild(xmlDoc.CreateElement("wartosc-brutto")).AppendChild(xmlDoc.CreateTextNode(tVal.ToString("0.00").Replace(",", ".")))
                If kursWaluty <> 1 OrElse String.Compare(waluta, "PLN") <> 0 Then
                    stawkaXML.AppendChild(xmlDoc.CreateElement("wartosc-brutto-pln")).AppendChild(xmlDoc.CreateTextNode(fWartBruttoPo.ToString("0.00").Replace(",", ".")))
                End If
            Next
        Catch ex As Exception
            ' Any exception while building the products, header, lines or summary ends here, so no
            ' file is written.
            blad("Błąd tworzenia zawartości pozycji XML", ex, Nothing, Nothing)
            Return False
        End Try
        Try
            ' The document is serialized to a string first because the text is edited before
            ' saving. Indented formatting is used.
            Dim sw As New StringWriter()
            Dim xw As New XmlTextWriter(sw)
            xw.Formatting = Formatting.Indented
            xmlDoc.WriteTo(xw)
            Dim swVal As String = sw.ToString()
            xw.Close()
            sw.Close()
            ' Patches the text so the schema-location attribute carries the xsi prefix. It expects
            ' the writer to have emitted the attribute without the prefix, since the attribute had
            ' a prefix but no namespace URI.
            swVal = swVal.Replace("schemaLocation=""http", "xsi:schemaLocation=""http")
            If konf.VBool7 AndAlso Not String.IsNullOrEmpty(transformataXsl) Then
                ' Only the opening xsl:stylesheet tag and xsl:output are inserted here. The
                ' closing tag has to come from transformataXsl, which is appended after the dokumenty element.
                ' When transformataXsl is empty, the placeholder comment and the stylesheet instruction stay
                ' in the file unchanged.
                swVal = swVal.Replace("<!--RALSAZA Schema Insert-->", "<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform"" xmlns:ksx=""http://www.ks-ewd.pl/osoz-edi"" xmlns:ds=""http://www.w3.org/2000/09/xmldsig#"">" & Wspolne_RALSAZA.NewLine(1) & "<xsl:output encoding=""utf-8"" indent=""no"" method=""html""/>")
                ' The stylesheet text follows the root element after one line break from
                ' Wspolne_RALSAZA.NewLine.
                swVal &= Wspolne_RALSAZA.NewLine(1) & transformataXsl
            End If
            System.Threading.Thread.Sleep(100)

            ' File.WriteAllText overwrites any existing file and writes UTF-8 without a byte-order
            ' mark, which matches the declared encoding.
            File.WriteAllText(PlikXML, swVal)
        Catch ex As Exception
            ' Serialization and write errors are reported here and return False. Reaching the
            ' final return means the file was written.
            blad("Błąd zapisu pliku XML", ex, Nothing, Nothing)
            Return False
        End Try
        Return True
    End Function

End Class
