' Exports selected sales documents for two outside recipients: one XML file per document for
' Tarkus, and a single semicolon-separated CSV for ING Faktoring. Each export returns one
' PolaWlasne entry per produced file for the caller to send on. Both export methods walk a list of
' PolaWlasne entries, using IDPola as the document id, TypPola as the document kind and NazwaPola
' as the display name. They filter by kind, update lb_status and the pg1 progress bar, report
' skipped documents through blad and record exported documents through InsertLogWysylka. The
' Tarkus path loads payer and recipient rows through DaneNabywcyOdbiorcy and builds the file with
' DaneDokumentu and fs_TarkusXML, while the ING path runs its own document query.
Imports System.Text
Imports System.IO
Imports System.Xml
Imports Wspolne_RALSAZA

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Declarations"
#End Region

#Region "Funkcje"

    ''' <summary>
    ''' Loads the company's own address into the passed table. The table is reset first, including
    ''' its columns, so no schema from an earlier query lingers. Extra select and join fragments are
    ''' pasted verbatim into the SQL, so the select fragment must not begin with a comma. The result
    ''' is sql_Select's success flag.
    ''' </summary>
    Private Function DaneSprzedawcy(ByRef DTSprzedawca As DataTable, Optional SQLSelectDodatkowy As String = "", Optional SQLJoinDodatkowy As String = "") As Boolean

        DTSprzedawca.Rows.Clear()
        DTSprzedawca.Columns.Clear()
        DTSprzedawca.Clear()

        ' Country falls back to 'Polska', and the EU code, e-mail and REGON fall back to empty
        ' strings. E-mail and REGON come from the pd__Podmiot row with id 1, not from the address
        ' itself.
        Dim SQLStr As String = "SELECT A.*, ISNULL (P.pa_Nazwa,'Polska') as Panstwo, ISNULL (P.pa_KodPanstwaUE,'') as PanstwoKodUE, P.pa_CzlonekUE, ISNULL (PD.pd_Email,'') as kh_EMail, ISNULL (PD.pd_REGON,'') as kh_REGON "
        If Not String.IsNullOrEmpty(SQLSelectDodatkowy) Then SQLStr += ", " & SQLSelectDodatkowy
        SQLStr += NewLine(1)
        SQLStr += "FROM dbo.adr__Ewid A INNER JOIN dbo.pd__Podmiot PD ON PD.pd_id=1 LEFT JOIN dbo.sl_Panstwo P ON A.adr_IdPanstwo=P.pa_id " & NewLine(1)
        If Not String.IsNullOrEmpty(SQLJoinDodatkowy) Then SQLStr += SQLJoinDodatkowy & NewLine(1)
        SQLStr += "WHERE adr_TypAdresu=8"

        DaneSprzedawcy = sql_Select(Myconn.SqlConn, True, DTSprzedawca, SQLStr, "Błąd odczytu płatnika sprzedawcy/firmy", Nothing, 1500, Nothing)

    End Function

    ''' <summary>
    ''' Loads one document's payer and recipient address snapshots into two tables. It first reads
    ''' the two address-history ids from the document header, then runs the same query once per id.
    ''' It returns True only when the header row exists and both queries succeed. If the payer query
    ''' fails, the recipient query is not run and its table stays empty.
    ''' </summary>
    Private Function DaneNabywcyOdbiorcy(ByVal DokId As Integer, ByRef DTPlatnik As DataTable, ByRef DTOdbiorca As DataTable, _
                                         Optional ByVal SQLSelectDodatkowy As String = "", Optional ByVal SQLJoinDodatkowy As String = "") As Boolean
        Dim PlatnikOK As Boolean = False
        Dim DTDokHLoc As New DataTable

        DTPlatnik.Rows.Clear()
        DTPlatnik.Columns.Clear()
        DTPlatnik.Clear()
        DTOdbiorca.Clear()
        DTOdbiorca.Rows.Clear()
        DTOdbiorca.Columns.Clear()

        ' "''" is a SQL empty-string literal, so with no configured field EmailEF becomes
        ' ISNULL('','') and the query stays valid.
        Dim PoleEMailEdo As String = "''"
        ' PoleSQL is spliced into the SELECT as an expression, so it must refer to columns
        ' reachable through the joins below, such as those of the pw_dane alias W.
        Dim PwKhLoc As PolaWlasne = LSPolaKEmail.Find(Function(p) p.IDPola = konf.VInt5)
        If Not PwKhLoc Is Nothing Then PoleEMailEdo = PwKhLoc.PoleSQL

        If sql_Select(Myconn.SqlConn, True, DTDokHLoc, "SELECT dok_id, dok_PlatnikAdreshId, dok_OdbiorcaAdreshId FROM dbo.dok__dokument WHERE dok_id=" & DokId.ToString, "Błąd odczytu nagłówka adresowego dokumentu", Nothing, 1500, Nothing) Then
            If DTDokHLoc.Rows.Count = 1 Then
                Dim SQLStrAdr As String = "SELECT A.*, ISNULL (P.pa_Nazwa,'Polska') as Panstwo, ISNULL (P.pa_KodPanstwaUE,'') as PanstwoKodUE, P.pa_CzlonekUE, " & _
                    "K.kh_id, K.kh_symbol, ISNULL (K.kh_EMail,'') as kh_EMail, ISNULL (" & PoleEMailEdo & ",'') as EmailEF, ISNULL (K.kh_REGON,'') as kh_REGON "
                If Not String.IsNullOrEmpty(SQLSelectDodatkowy) Then SQLStrAdr += ", " & SQLSelectDodatkowy
                SQLStrAdr += NewLine(1)
                SQLStrAdr += "FROM dbo.adr_Historia A INNER JOIN dbo.adr__Ewid E ON A.adrh_IdAdresu=E.adr_Id INNER JOIN dbo.kh__Kontrahent K ON K.kh_id=E.adr_IdObiektu " & NewLine(1)
                SQLStrAdr += "LEFT JOIN dbo.pw_dane W ON (W.pwd_IdObiektu=E.adr_IdObiektu AND W.pwd_TypObiektu=-12) LEFT JOIN dbo.sl_Panstwo P ON A.adrh_IdPanstwo=P.pa_id " & NewLine(1)
                If Not String.IsNullOrEmpty(SQLJoinDodatkowy) Then SQLStrAdr += SQLJoinDodatkowy & NewLine(1)
                ' The query ends with an open "adrh_Id=" so that each of the two calls can append
                ' its own id.
                SQLStrAdr += "WHERE A.adrh_Id="

                Dim PlatnikAdrId As Integer = -1
                ' A missing payer id stays -1 and is still used in the query.
                If Not IsDBNull(DTDokHLoc.Rows(0)("dok_PlatnikAdreshId")) Then PlatnikAdrId = CInt(DTDokHLoc.Rows(0)("dok_PlatnikAdreshId"))
                Dim OdbiorcaAdrId As Integer
                ' A document with no recipient of its own reuses the payer address, so both tables
                ' then get the same row.
                If Not IsDBNull(DTDokHLoc.Rows(0)("dok_OdbiorcaAdreshId")) Then OdbiorcaAdrId = CInt(DTDokHLoc.Rows(0)("dok_OdbiorcaAdreshId")) Else OdbiorcaAdrId = PlatnikAdrId

                If sql_Select(Myconn.SqlConn, True, DTPlatnik, SQLStrAdr & PlatnikAdrId.ToString, "Błąd odczytu płatnika dokumentu", Nothing, 1500, Nothing) AndAlso _
                   sql_Select(Myconn.SqlConn, True, DTOdbiorca, SQLStrAdr & OdbiorcaAdrId.ToString, "Błąd odczytu płatnika dokumentu", Nothing, 1500, Nothing) Then PlatnikOK = True
            End If
        End If

        DaneNabywcyOdbiorcy = PlatnikOK

    End Function

    ''' <summary>
    ''' Writes one XML file per supported document into PthDir and returns one entry per written
    ''' file, holding the document id, full path and buyer e-mail. Documents whose data cannot be
    ''' read, or whose XML write fails, are left out of the result without a separate message.
    ''' </summary>
    Private Function Zapisz_TarkusXML(ByVal LDokId As List(Of PolaWlasne), ByVal PthDir As String) As List(Of PolaWlasne)
        Dim DTDok As New DataTable
        Dim DTVat As New DataTable
        Dim DTZrodlo As New DataTable
        Dim DTNabywca As New DataTable
        Dim DTOdbiorca As New DataTable
        Dim DTPoz As New DataTable
        Dim DokIdLoc As Integer
        Dim CzyZaplacono As Boolean

        Dim LPlUtwo As New List(Of PolaWlasne)
        Dim FPathTxt As String, EmailKhLoc As String
        Dim LicznikLoc As Integer, MaxLicznikLoc As Integer
        Dim PwZafKhLoc As PolaWlasne, PoleEMailEdo As String

        ' No check is made when VInt5 is 0 or at most -1000. Otherwise an unknown field id aborts
        ' the export before any file is written and returns an empty list.
        If Not (konf.VInt5 = 0 OrElse konf.VInt5 <= -1000) Then
            PwZafKhLoc = LSPolaKEmail.Find(Function(p) p.IDPola = konf.VInt5)
            If PwZafKhLoc IsNot Nothing Then
                PoleEMailEdo = PwZafKhLoc.PoleSQL
            Else
                blad("Brak pola własnego zapisanego w konfiguracji eksportu Email kontrahenta do wysyłki", Nothing, Nothing, Nothing)
                Return LPlUtwo
            End If
        End If

        LicznikLoc = 1
        MaxLicznikLoc = LDokId.Count
        For Each plv As PolaWlasne In LDokId
            ' Only kinds 131072 to 131074 are exported; any other kind is reported and skipped.
            If plv.TypPola >= 131072 AndAlso plv.TypPola <= 131074 Then
                CzyZaplacono = False
                DokIdLoc = plv.IDPola

                ' Backslashes, slashes and spaces in the document name become underscores before
                ' ReplaceCharFileName runs, so "FS 12/05" becomes "FS_12_05".
                FPathTxt = IO.Path.Combine(PthDir, ReplaceCharFileName(plv.NazwaPola.Replace("\", "_").Replace(" ", "_").Replace("/", "_")))
                Try
                    ' Existing files are never overwritten: "_kopia" is appended until the .xml
                    ' name is free, giving name_kopia.xml and then name_kopia_kopia.xml. Errors
                    ' while probing are swallowed and the last candidate name is used.
                    Do Until Not IO.File.Exists(FPathTxt & ".xml")
                        FPathTxt &= "_kopia"
                    Loop
                Catch
                End Try
                FPathTxt &= ".xml"

                lb_status.Text = "Eksport " & plv.NazwaPola
                ' The same tables are reused for every document, and DaneNabywcyOdbiorcy clears
                ' them first, so rows from the previous document never carry over.
                If DaneNabywcyOdbiorcy(DokIdLoc, DTNabywca, DTOdbiorca, "", "") Then
                    If DaneDokumentu(DokIdLoc, DTDok, DTVat, DTPoz, DTZrodlo, 2D, CzyZaplacono, "", "", "") Then
                        If fs_TarkusXML(DTDok, DTPoz, DTVat, FPathTxt) Then


                            ' The e-mail is taken from the configured custom field when it
                            ' contains "@". Failing that, the contractor's kh_EMail is used when
                            ' it contains "@"; otherwise the e-mail is empty. It is only set when
                            ' exactly one payer row came back.
                            EmailKhLoc = ""
                            If DTNabywca.Rows.Count = 1 Then
                                If Not IsDBNull(DTNabywca.Rows(0)("EmailEF")) AndAlso Not String.IsNullOrEmpty(IsDBNull(DTNabywca.Rows(0)("EmailEF"))) AndAlso DTNabywca.Rows(0)("EmailEF").ToString.Contains("@") Then
                                    EmailKhLoc = DTNabywca.Rows(0)("EmailEF").ToString.Trim
                                ElseIf Not IsDBNull(DTNabywca.Rows(0)("kh_email")) AndAlso Not String.IsNullOrEmpty(IsDBNull(DTNabywca.Rows(0)("kh_email"))) AndAlso DTNabywca.Rows(0)("kh_email").ToString.Contains("@") Then
                                    EmailKhLoc = DTNabywca.Rows(0)("kh_email")
                                End If

                            End If

                            ' The send log with code 8 is written only after the XML file was
                            ' produced.
                            LPlUtwo.Add(New PolaWlasne(DokIdLoc, FPathTxt, EmailKhLoc, 0, plv.NazwaPola, True))
                            InsertLogWysylka(Myconn.SqlConn, DokIdLoc, 8, 1, Date.Now, Nothing)
                        End If
                    End If
                End If
            Else
                blad("Eksport do firmy TARKUS:" & NewLine(1) & _
                     "Dokument " & plv.NazwaPola & " nie jest obsługiwany w zakresie eksportu i zostanie pominięty", Nothing, Nothing, Nothing)
            End If
            ' Progress is a truncated percentage capped at 100, so document 1 of 3 gives
            ' Int(33.33) = 33 and document 3 of 3 gives 100. Skipped documents advance the bar
            ' too.
            pg1.Value = If(Int(LicznikLoc / MaxLicznikLoc * 100.0R) > 100, 100, Int(LicznikLoc / MaxLicznikLoc * 100.0R))
            LicznikLoc += 1
        Next

        Return LPlUtwo
    End Function

    ''' <summary>
    ''' Writes all qualifying documents into one CSV file and returns at most one entry for it. That
    ''' entry holds id 16, the file path, konf.VStr5 and a comma-separated list of exported document
    ''' names. Nothing happens, and an empty list is returned, when VMoney2 is not positive or the
    ''' input list is empty.
    ''' </summary>
    Private Function Zapisz_INGFaktoring(ByVal LDokId As List(Of PolaWlasne), ByVal PthDir As String) As List(Of PolaWlasne)
        Dim CzystyStatus As Boolean = True
        Dim DTDokHLoc As New DataTable
        Dim LPlUtwo As New List(Of PolaWlasne)
        Dim LIdDoLoguLoc As New List(Of Integer)

        Dim NazwyDokumentowLoc As String, SqlSelLoc As String, PathTxtLoc As String
        Dim NabywcaLoc As String, KwNumerLoc As String
        Dim KwDataWystLoc As Date, KwDoDataZapLoc As Date
        Dim KwWartoscLoc As Decimal, KwWartoscWWalucieLoc As Decimal, KwWartoscWVATLoc As Decimal, KwKursLoc As Decimal
        Dim KwWalutaLoc As String
        Dim KwDoNrPelnyLoc As String
        Dim KwTypLoc As Integer
        Dim PolaEFLoc As String = "''"
        Dim LicznikLoc As Integer, MaxLicznikLoc As Integer

        Dim pw1 As PolaWlasne
        Dim PlikCsv As StreamWriter = Nothing
        LicznikLoc = 1
        NazwyDokumentowLoc = ""
        MaxLicznikLoc = LDokId.Count

        If konf.VMoney2 > 0 AndAlso MaxLicznikLoc > 0 Then
            ' VMoney2 is used as a custom-field id, and that field's PoleSQL becomes the Odbiorca
            ' column. An unknown id aborts the export before the file is created.
            pw1 = LSPolaKhINGFaktoring.Find(Function(p) p.IDPola = konf.VMoney2)
            If pw1 IsNot Nothing Then
                PolaEFLoc = pw1.PoleSQL
            Else
                blad("Brak pola własnego zapisanego w konfiguracji eksportu Email kontrahenta do wysyłki", Nothing, Nothing, Nothing)
                Return LPlUtwo
            End If

            ' The file name carries the date and time to the minute, and a name already taken gets
            ' "_kopia" suffixes, as in the XML export.
            PathTxtLoc = IO.Path.Combine(PthDir, "INGFaktoring " & Date.Now.ToString("yyyyMMdd HHmm"))
            Try
                Do Until Not IO.File.Exists(PathTxtLoc & ".csv")
                    PathTxtLoc &= "_kopia"
                Loop
            Catch
            End Try
            PathTxtLoc &= ".csv"

            Try
                ' The writer overwrites the file and uses UTF-8. From here on the file exists, so
                ' a later failure leads to its deletion at the end.
                PlikCsv = New StreamWriter(PathTxtLoc, False, System.Text.Encoding.UTF8)

                ' dok_KwWartoscWWalucie adds up all prepayment and payment amount columns,
                ' counting NULL as 0. It serves as the amount for foreign-currency documents.
                SqlSelLoc = "SELECT " & PolaEFLoc & " as Odbiorca, D.dok_NrPelny, D.dok_DataWyst, D.dok_Typ, D.dok_PlatTermin, D.dok_WartBrutto, D.dok_WartVat, D.dok_Waluta, D.dok_WalutaKurs, dok_DoDokNrPelny, " & NewLine(1) & _
                    "(ISNULL(D.dok_KwGotowkaPrzedplata, CONVERT(money, 0)) + ISNULL(D.dok_KwPrzelewPrzedplata, CONVERT(money, 0)) " & vbCrLf & _
                    "                         + ISNULL(D.dok_KwKartaPrzedplata, CONVERT(money, 0)) + ISNULL(D.dok_KwGotowka, CONVERT(money, 0)) + ISNULL(D.dok_KwKarta, CONVERT(money, 0)) + ISNULL(D.dok_KwKredyt, CONVERT(money, 0))" & vbCrLf & _
                    "                         + ISNULL(D.dok_KwPrzelew, CONVERT(money, 0)) + ISNULL(D.dok_KwDoZaplaty, CONVERT(money, 0))) AS dok_KwWartoscWWalucie " & NewLine(1) & _
                    "FROM dbo.dok__Dokument D LEFT JOIN dbo.adr_Historia A ON D.dok_PlatnikAdreshId=A.adrh_Id LEFT JOIN dbo.kh__Kontrahent K ON K.kh_id=D.dok_PlatnikId LEFT JOIN dbo.pw_dane W ON (W.pwd_IdObiektu=D.dok_PlatnikId AND W.pwd_TypObiektu=-12) WHERE D.dok_Id="

                For Each plv As PolaWlasne In LDokId
                    ' The accepted kinds are 131072 to 131077 and 393216 to 393218, a wider set
                    ' than the XML export accepts.
                    If (plv.TypPola >= 131072 AndAlso plv.TypPola <= 131077) OrElse
                      (plv.TypPola >= 393216 AndAlso plv.TypPola <= 393218) Then
                        lb_status.Text = "Eksport " & plv.NazwaPola
                        If sql_Select(Myconn.SqlConn, True, DTDokHLoc, SqlSelLoc & plv.IDPola.ToString, "Błąd odczytu danych dokumentu: " & plv.NazwaPola, Nothing, 1500, Nothing) AndAlso DTDokHLoc.Rows.Count > 0 Then
                            With DTDokHLoc.Rows(0)
                                Dim ZapisanoLoc As Boolean = False

                                ' Strings.Left cuts text fields to 20 characters and the currency
                                ' to 3. A missing currency defaults to PLN, and missing dates
                                ' become 1900-01-01, which fails the date test below.
                                If IsDBNull(.Item("Odbiorca")) Then NabywcaLoc = "" Else NabywcaLoc = Strings.Left(.Item("Odbiorca"), 20)

                                If IsDBNull(.Item("dok_Typ")) Then KwTypLoc = "" Else KwTypLoc = .Item("dok_Typ")
                                If IsDBNull(.Item("dok_NrPelny")) Then KwNumerLoc = "" Else KwNumerLoc = Strings.Left(.Item("dok_NrPelny"), 20)
                                If IsDBNull(.Item("dok_DataWyst")) Then KwDataWystLoc = New Date(1900, 1, 1) Else KwDataWystLoc = .Item("dok_DataWyst")
                                If IsDBNull(.Item("dok_PlatTermin")) Then KwDoDataZapLoc = New Date(1900, 1, 1) Else KwDoDataZapLoc = .Item("dok_PlatTermin")
                                If IsDBNull(.Item("dok_WartBrutto")) Then KwWartoscLoc = 0 Else KwWartoscLoc = .Item("dok_WartBrutto")
                                If IsDBNull(.Item("dok_KwWartoscWWalucie")) Then KwWartoscWWalucieLoc = 0 Else KwWartoscWWalucieLoc = .Item("dok_KwWartoscWWalucie")
                                If IsDBNull(.Item("dok_WartVat")) Then KwWartoscWVATLoc = 0 Else KwWartoscWVATLoc = .Item("dok_WartVat")
                                If IsDBNull(.Item("dok_Waluta")) Then KwWalutaLoc = "PLN" Else KwWalutaLoc = Strings.Left(.Item("dok_Waluta"), 3)
                                If Not IsDBNull(.Item("dok_WalutaKurs")) Then KwKursLoc = .Item("dok_WalutaKurs")
                                If IsDBNull(.Item("dok_DoDokNrPelny")) Then KwDoNrPelnyLoc = "" Else KwDoNrPelnyLoc = Strings.Left(.Item("dok_DoDokNrPelny"), 20)

                                ' A row is written only with a non-empty buyer code, number and
                                ' currency, a non-zero gross value, and issue and due dates both
                                ' after 1 January 2010.
                                If Not String.IsNullOrEmpty(NabywcaLoc) AndAlso Not String.IsNullOrEmpty(KwNumerLoc) AndAlso Not String.IsNullOrEmpty(KwWalutaLoc) AndAlso KwWartoscLoc <> 0 AndAlso _
                                    KwDataWystLoc > #1/1/2010# AndAlso KwDoDataZapLoc > #1/1/2010# Then
                                    ' Type 2 always qualifies, while type 6 qualifies only when it
                                    ' names the document it refers to. Any other type ends in the
                                    ' "incomplete data" message.
                                    If (KwTypLoc = 2) OrElse (KwTypLoc = 6 AndAlso Not String.IsNullOrEmpty(KwDoNrPelnyLoc)) Then

                                        'jeżeli waluta inna niż PLN to kwota w walucie, a kwota VAT na 0,00
                                        If KwWalutaLoc.ToUpper <> "PLN" Then
                                            ' For a document in EUR, for example, the exported
                                            ' amount is the payment-column sum rather than
                                            ' dok_WartBrutto, and VAT is written as 0.00.
                                            KwWartoscLoc = KwWartoscWWalucieLoc
                                            KwWartoscWVATLoc = 0
                                        End If

                                        If KwTypLoc = 2 Then KwDoNrPelnyLoc = ""
                                        If konf.VBool6 Then
                                            ' "KFS" is removed before "FS" so the whole prefix
                                            ' goes: "KFS 7/05" becomes "7/05", whereas removing
                                            ' "FS" first would leave "K7/05".
                                            KwNumerLoc = KwNumerLoc.Replace("KFS", "").Replace("FS", "").Replace(" ", "")
                                            KwDoNrPelnyLoc = KwDoNrPelnyLoc.Replace("KFS", "").Replace("FS", "").Replace(" ", "")
                                        End If

                                        ' The columns are buyer, number, issue date, due date,
                                        ' gross, VAT, currency and referenced number, joined by
                                        ' semicolons with no quoting. Amounts use the "0.00"
                                        ' format, whose decimal separator follows the current
                                        ' culture.
                                        PlikCsv.WriteLine(NabywcaLoc & ";" & KwNumerLoc & ";" & KwDataWystLoc.ToString("dd.MM.yyyy") & ";" & KwDoDataZapLoc.ToString("dd.MM.yyyy") & ";" & KwWartoscLoc.ToString("0.00") & ";" & KwWartoscWVATLoc.ToString("0.00") & ";" & KwWalutaLoc & ";" & KwDoNrPelnyLoc)
                                        ' Ids are only collected here; they are logged after the
                                        ' whole file has been written successfully.
                                        LIdDoLoguLoc.Add(plv.IDPola)
                                        NazwyDokumentowLoc &= If(Len(NazwyDokumentowLoc) = 0, "", ", ") & plv.NazwaPola

                                        ZapisanoLoc = True
                                    End If

                                End If
                                ' This is reached for supported documents that failed validation
                                ' or have an unaccepted dok_Typ.
                                If Not ZapisanoLoc Then
                                    blad("Eksport do formatu ING Faktoring:" & NewLine(1) & _
                                         "Dokument " & plv.NazwaPola & " ma niepełne dane i zostanie pominięty", Nothing, Nothing, Nothing)
                                End If
                            End With
                        End If
                    Else
                        blad("Eksport do formatu ING Faktoring:" & NewLine(1) & _
                             "Dokument " & plv.NazwaPola & " nie jest obsługiwany w zakresie eksportu i zostanie pominięty", Nothing, Nothing, Nothing)
                    End If
                    pg1.Value = If(Int(LicznikLoc / MaxLicznikLoc * 100.0R) > 100, 100, Int(LicznikLoc / MaxLicznikLoc * 100.0R))
                    LicznikLoc += 1
                Next

            Catch ex As Exception
                ' Any exception ends the loop, and rows already written are removed together with
                ' the file below.
                blad("Błąd zapisu pliku eksportu ING Faktoring", ex, Nothing, Nothing)
                CzystyStatus = False
            End Try

            ' Closing sits in its own Try so that a close failure does not prevent the status
            ' handling that follows.
            Try
                If PlikCsv IsNot Nothing Then
                    PlikCsv.Close()
                    PlikCsv.Dispose()
                End If
            Catch
            End Try

            ' On success the file is returned and each exported document is logged with code 16,
            ' even when no row qualified and the file is empty. On failure the partial file is
            ' deleted and nothing is logged or returned.
            If CzystyStatus Then
                LPlUtwo.Add(New PolaWlasne(16, PathTxtLoc, konf.VStr5, 0, NazwyDokumentowLoc, True))
                For Each x As Integer In LIdDoLoguLoc
                    InsertLogWysylka(Myconn.SqlConn, x, 16, 1, Date.Now, Nothing)
                Next
            Else
                Try
                    If IO.File.Exists(PathTxtLoc) Then IO.File.Delete(PathTxtLoc)
                Catch
                End Try
            End If
        End If


        Return LPlUtwo
    End Function

#End Region

End Class
