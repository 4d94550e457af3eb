' Runs the export form: the Generate button checks the grid, the export folder and the export
' kind. It then collects the ticked grid rows into a list keyed by a combined type code and passes
' the list to one of several file writers. Mouse, keyboard and menu handlers tick or untick grid
' rows by writing the Zaznacz value. The F8 panel filters the shared DtDok view, and the untick,
' tick and invert actions only reach rows that pass that filter. Helper functions build SQL text
' that logs a sent document and sets its flag, keep a fixed table of document types, and read or
' write registry settings.
Imports DbManLib
Imports System.IO
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Połączenie z bazą


    Private Sub bt_generuj_Click(sender As Object, e As EventArgs) Handles bt_generuj.Click
        ' The list returned by GenerujPliki is ignored here. The grid is always reloaded
        ' afterwards through the refresh link handler, which does nothing until PrgInit is set.
        GenerujPliki(bt_generuj)
        lk_Odswiez_LinkClicked(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' The checks run in a fixed order: the grid has rows, a folder is typed in, the folder exists,
    ''' and an export kind is chosen. Each failed check shows a tooltip and returns an empty list.
    ''' On success the list from the chosen writer is returned, and the caller and the final tooltip
    ''' treat an empty list as failure.
    ''' </summary>
    Private Function GenerujPliki(ButtonGen As Button) As List(Of Wspolne_RALSAZA.PolaWlasne)
        'Funkcja generuje dany typ pliku i umieszcza go we wskazanym katalogu
        Dim PlikInfo As New List(Of Wspolne_RALSAZA.PolaWlasne)
        ' PlikError is never filled. Returning it on every early exit gives the caller an empty
        ' list rather than Nothing.
        Dim PlikError As New List(Of Wspolne_RALSAZA.PolaWlasne)
        If dgv_dok.Rows.Count <= 0 Then
            'Brak plików do eksportu dla wybranego programu"
            Wspolne_RALSAZA.TipShowUni(ButtonGen, ToolTip1, "Brak danych", True, 1.5)
            Return PlikError
        End If

        If tx_katalog.Text.Trim.Length = 0 Then
            Wspolne_RALSAZA.TipShowUni(ButtonGen, ToolTip1, "Nie wybrano katalogu do eksportu plików", True, 1.5)
            Return PlikError
        End If
        ' If Directory.Exists throws, the Catch block is empty, so the export continues with that
        ' folder.
        Try
            If Directory.Exists(tx_katalog.Text.Trim) = False Then
                'Podany katalog do eksportu plików nie istnieje
                Wspolne_RALSAZA.TipShowUni(ButtonGen, ToolTip1, "Katalog do eksportu plików nie istnieje", True, 1.5)
                Return PlikError
            End If
        Catch ex As Exception

        End Try
        ' A WybraneId below 1 means no export kind is chosen. This tooltip is anchored on the
        ' export kind link label instead of the button.
        If cmbM_RodzjaEksp.WybraneId < 1 Then
            Wspolne_RALSAZA.TipShowUni(lk_RodzajEksportu, ToolTip1, "Wybierz rodzaj eksportu", True, 1.5)
            Return PlikError
        End If


        Dim KatalogEksportu As String = tx_katalog.Text.Trim


        ' The old status text is saved here so that both later exits (the no-ticked-rows return
        ' and the normal end) can restore it and hide the progress bar.
        pg1.Visible = True
        pg1.Value = 0
        Dim PoprzedniStatus As String = lb_status.Text
        lb_status.Text = "Eksport"

        'Ładuje listę dokumentów do wyeksportowania
        Dim ListaDoEksp As New List(Of Wspolne_RALSAZA.PolaWlasne)
        ' Only rows whose zaznacz cell is True are exported. The type key is 65536 * dok_Typ +
        ' dok_PodTyp; for example, type 2 with subtype 1 gives 131073. This is the same encoding
        ' as DokTypCombo in DokTypAdd, so the two can be compared.
        For Each rw As DataGridViewRow In dgv_dok.Rows
            If CBool(rw.Cells("zaznacz").Value) = True Then
                ListaDoEksp.Add(New Wspolne_RALSAZA.PolaWlasne(CInt(rw.Cells("dok_id").Value), CStr(rw.Cells("Dokum").Value), "", CInt(65536 * rw.Cells("dok_Typ").Value + rw.Cells("dok_PodTyp").Value), "", True))
            End If
        Next
        ' This case is reached when the grid has rows but none of them is ticked.
        If ListaDoEksp.Count = 0 Then
            'Nie zaznaczono dokumentów do eksportu
            Wspolne_RALSAZA.TipShowUni(ButtonGen, ToolTip1, "Nie zaznaczono dokumentów do eksportu", True, 1.5)
            lb_status.Text = PoprzedniStatus : pg1.Visible = False
            Return PlikError
        End If


        ' Ids 1, 2, 4, 8 and 16 produce files; 1 and 2 both use the EDI/InterMarche writer. Id 3,
        ' or any other value, leaves PlikInfo empty, and the user then sees the error tip.
        Select Case cmbM_RodzjaEksp.WybraneId
            Case 2
                PlikInfo = Zapisz_EDIXML(ListaDoEksp, KatalogEksportu, 2)
            Case 4
                PlikInfo = Zapisz_KamsoftXML(ListaDoEksp, KatalogEksportu)
            Case 8
                PlikInfo = Zapisz_TarkusXML(ListaDoEksp, KatalogEksportu)
            Case 16
                PlikInfo = Zapisz_INGFaktoring(ListaDoEksp, KatalogEksportu)
            Case 1
                PlikInfo = Zapisz_EDIXML(ListaDoEksp, KatalogEksportu, 1)
            Case 3
                Exit Select
        End Select


        ' Success is judged only by whether the writer returned at least one entry.
        If PlikInfo.Count > 0 Then
            Wspolne_RALSAZA.TipShowUni(bt_generuj, ToolTip1, "Wygenerowane....", True, 1.5)
        Else
            Wspolne_RALSAZA.TipShowUni(bt_generuj, ToolTip1, "Błąd...", True, 1.5)
        End If
        lb_status.Text = PoprzedniStatus
        pg1.Visible = False

        Return PlikInfo
    End Function

    Private Sub bt_zamknij_Click(sender As Object, e As EventArgs) Handles bt_zamknij.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The current folder is preselected only when it is non-empty and exists on disk. If setting
    ''' the dialog paths throws, the catch only sets RootFolder again, and the dialog still opens.
    ''' </summary>
    Private Sub bt_dir_Click(sender As Object, e As EventArgs) Handles bt_dir.Click
        Dim dir As New FolderBrowserDialog
        dir.ShowNewFolderButton = True
        dir.Description = "Wybierz folder do ekrsportu plików"
        Try
            dir.RootFolder = Environment.SpecialFolder.MyComputer
            If String.IsNullOrEmpty(tx_katalog.Text.Trim) = False AndAlso Directory.Exists(tx_katalog.Text.Trim) Then
                dir.SelectedPath = tx_katalog.Text.Trim
            End If
        Catch ex As Exception
            dir.RootFolder = Environment.SpecialFolder.MyComputer
        End Try
        ' Because And does not short-circuit, SelectedPath is read even when the dialog is
        ' cancelled. The text box changes only on OK with a non-empty path.
        If dir.ShowDialog() = Windows.Forms.DialogResult.OK And dir.SelectedPath.Length > 0 Then
            tx_katalog.Text = dir.SelectedPath
        End If
        dir.Dispose()
    End Sub
    ''' <summary>
    ''' Returns table entries in the order of the requested keys. For each key it takes the first
    ''' entry with a matching DokTypCombo. Keys that are not in the table are skipped, and a key
    ''' repeated in the input adds its entry again.
    ''' </summary>
    Private Function LoadDokHTypWybr(ByVal TypDok() As Integer) As List(Of StrDokTyp)
        Dim Wybrane As List(Of StrDokTyp) = New List(Of StrDokTyp)
        For Each DokID In TypDok
            ' The full type table is rebuilt on every pass of the outer loop.
            For Each ele In LoadDokHTypAll()
                If ele.DokTypCombo = DokID Then
                    Wybrane.Add(ele)
                    Exit For
                End If
            Next
        Next
        Return Wybrane
    End Function
    ''' <summary>
    ''' Appends IdTyp to the form-level array TypDok only if it is not already there, growing the
    ''' array by one slot. TypDok must already be an array, because a For Each over Nothing throws.
    ''' </summary>
    Private Sub TypDokDodaj(ByVal IdTyp As Integer)
        Dim dodaj As Boolean = True
        Dim IloscTypow As Integer
        For Each ele In TypDok
            If ele = IdTyp Then
                dodaj = False
            End If
        Next
        If dodaj Then
            IloscTypow = TypDok.Length
            Array.Resize(TypDok, IloscTypow + 1)
            TypDok(IloscTypow) = IdTyp
        End If
    End Sub
    ''' <summary>
    ''' Builds one SQL batch: a log row holding the program number, kind, document id, formatted
    ''' date and status. When Status is 1 and konf.VInt8 is positive, the batch also moves the
    ''' document to that category. All values are concatenated into the text.
    ''' </summary>
    Private Function InsertLogWysylka(ByVal SqlConn As SqlClient.SqlConnection, ByVal DokumentId As Integer, ByVal Rodzaj As Integer, ByVal Status As Integer, ByVal DataDoLogu As Date, Optional trans As SqlClient.SqlTransaction = Nothing) As Boolean
        Dim sql As String
        sql = "INSERT INTO dbo.ralsaza_LogWysylki (dml_PrgId,dml_Rodzaj,dml_DokId,dml_DateTime,dml_Status) VALUES (" & ProgramNumer.ToString & "," & Rodzaj.ToString & "," & DokumentId.ToString & "," & Wspolne_RALSAZA.dt2str(DataDoLogu, Wspolne_RALSAZA.Daty2StrEnum.Dt2StrSQLCzasCast) & "," & Status.ToString & ");"
        If Status = 1 AndAlso konf.VInt8 > 0 Then
            sql += Wspolne_RALSAZA.NewLine(1) & "UPDATE dbo.dok__dokument SET dok_KatId=" & konf.VInt8 & " WHERE dok_id=" & DokumentId.ToString
        End If
        ' The flag is set before the log batch runs, and its result is not checked. It runs on
        ' Myconn.SqlConn, not on the SqlConn argument, but it passes the same transaction.
        If Status = 1 AndAlso konf.VInt7 > 0 Then UstawFlage(Myconn.SqlConn, DokumentId, konf.VInt7, trans)
        Return Wspolne_RALSAZA.sql_Exec(SqlConn, True, sql, "Błąd dodania do logu wysyłki informacji o dokumenci", trans, Nothing, 1500)
    End Function

    ''' <summary>
    ''' If the document already has a flag value in groups 4, 5, 8 or 9, that value is updated to
    ''' FlagaId. Otherwise the code looks up the flag with the same flg_Numer in the group that
    ''' matches the document type, and inserts a new value for it. Wykonaj becomes False only when
    ''' that lookup fails or does not return exactly one row.
    ''' </summary>
    Private Function UstawFlage(SqlConn As SqlClient.SqlConnection, DokId As Integer, FlagaId As Integer, Optional ByVal trans As SqlClient.SqlTransaction = Nothing) As Boolean
        Dim sql As String
        Dim IdWart = -1
        Dim IdFlagi As Integer
        Dim IdGrupy As Integer
        Dim Wykonaj As Boolean = True

        Dim DtPomoc As New DataTable

        ' When the select call reports failure, IdWart is forced back to -1, which leads to the
        ' insert path. This lookup is not given the transaction.
        If Not Wspolne_RALSAZA.sql_Select_Value(Myconn.SqlConn, True, IdWart, "SELECT flw_IdObiektu FROM dbo.fl_Wartosc WHERE flw_IdGrupyFlag IN (4,5,8,9) AND flw_IdObiektu=" & DokId.ToString, "flw_IdObiektu", Nothing, Nothing, 1500) Then IdWart = -1
        If IdWart > 0 Then
            'UPDATE
            sql = "UPDATE dbo.fl_Wartosc SET flw_IdFlagi=" & FlagaId.ToString & ", "
            sql += "flw_IdUzytkownika=" & Myconn.GTUserId.ToString & ", "
            sql += "flw_CzasOstatniejZmiany=GETDATE(), "
            sql += "flw_Komentarz='Wyeksportowano: " & Wspolne_RALSAZA.dt2str(DateTime.Now, Wspolne_RALSAZA.Daty2StrEnum.DT2StrPolskaCzas) & "' "
            sql += "WHERE flw_IdGrupyFlag IN (4,5,8,9) AND flw_IdObiektu=" & DokId.ToString
        Else
            'INSERT
            sql = "SELECT dok_id, dok_Typ, flg_id, flg_IdGrupy FROM dbo.dok__Dokument D INNER JOIN dbo.fl__Flagi F ON F.flg_IdGrupy=(CASE D.dok_Typ WHEN 2 THEN 4 WHEN 6 THEN 5 WHEN 16 THEN 8 WHEN 15 THEN 9 ELSE -1 END) WHERE F.flg_Numer IN (SELECT flg_numer FROM dbo.fl__Flagi WHERE flg_id=" & FlagaId & ") AND dok_id=" & DokId
            ' And does not short-circuit, so Rows.Count is read even when the select fails.
            ' Exactly one matching row is required.
            If Wspolne_RALSAZA.sql_Select(SqlConn, True, DtPomoc, sql, "Błąd sprawdzania flagi użytkownika", trans, 1500, Nothing) And DtPomoc.Rows.Count = 1 Then
                IdFlagi = -1
                IdGrupy = -1
                If IsDBNull(DtPomoc.Rows(0).Item("flg_id")) = False Then IdFlagi = CInt(DtPomoc.Rows(0).Item("flg_id"))
                If IsDBNull(DtPomoc.Rows(0).Item("flg_IdGrupy")) = False Then IdGrupy = CInt(DtPomoc.Rows(0).Item("flg_IdGrupy"))
                ' If the row has a null or non-positive id or group, Wykonaj stays True but sql
                ' still holds the lookup SELECT, and that SELECT is what gets executed.
                If IdFlagi > 0 AndAlso IdGrupy > 0 Then
                    sql = Wspolne_RALSAZA.NewLine(1) & "INSERT INTO dbo.fl_Wartosc (flw_IdGrupyFlag,flw_TypObiektu,flw_IdObiektu,flw_IdFlagi,flw_Komentarz,flw_IdUzytkownika,flw_CzasOstatniejZmiany) VALUES (" & IdGrupy.ToString & ",0," & DokId.ToString & "," & IdFlagi.ToString
                    sql += ",'Wyeksportowano: " & Wspolne_RALSAZA.dt2str(DateTime.Now, Wspolne_RALSAZA.Daty2StrEnum.DT2StrPolskaCzas) & "'," & Myconn.GTUserId.ToString & ",GETDATE())"
                End If
            Else
                Wykonaj = False
            End If
        End If
        ' The statement runs on Myconn.SqlConn, even though the lookup above used the SqlConn
        ' argument.
        Return Wspolne_RALSAZA.sql_Exec(Myconn.SqlConn, Wykonaj, sql, Nothing, trans, Nothing, 1500)
    End Function

    ''' <summary>
    ''' Fixed table of document type and subtype pairs, each with a description, a mnemonic and a
    ''' flag group id. The groups are 4 for sales invoices, 5 for their corrections, 6 for receipts,
    ''' 7 for retail returns, 8 and 9 for orders, 10 and 11 for purchases, and 12 and 13 for
    ''' warehouse issues and intakes. Groups 4, 5, 8 and 9 match the CASE in UstawFlage.
    ''' </summary>
    Private Function LoadDokHTypAll() As List(Of StrDokTyp)

        Dim dokt As List(Of StrDokTyp) = New List(Of StrDokTyp) From {DokTypAdd(2, 0, "Faktura VAT sprzedaży", "FS", 4), DokTypAdd(2, 1, "Faktura sprzedaży detaliczna", "FSd", 4)}
        dokt.Add(DokTypAdd(2, 2, "Faktura sprzedaży zbiorcza", "FSz", 4))
        dokt.Add(DokTypAdd(2, 3, "Faktura sprzedaży zaliczkowa", "FSzal", 4))
        dokt.Add(DokTypAdd(2, 4, "Faktura sprzedaży zaliczkowa cząstkowa", "FSzc", 4))
        dokt.Add(DokTypAdd(2, 5, "Faktura sprzedaży zaliczkowa końcowa", "FSzk", 4))

        dokt.Add(DokTypAdd(62, 0, "Faktura VAT Marża", "FM", 4))
        dokt.Add(DokTypAdd(4, 0, "Rachunek Sprzedaży", "RS", 4))
        dokt.Add(DokTypAdd(6, 0, "Korekta faktury VAT sprzedaży", "KFS", 5))
        dokt.Add(DokTypAdd(6, 1, "Korekta faktury VAT sprzedaży do nieistn.", "KFSn", 5))
        dokt.Add(DokTypAdd(6, 2, "Korekta faktury VAT sprzedaży zaliczkowej", "KFSz", 5))
        dokt.Add(DokTypAdd(67, 0, "Korekta Faktura VAT Marża", "KFM", 5))
        dokt.Add(DokTypAdd(67, 1, "Korekta Faktura VAT Marża do nieistn.", "KFMn", 5))
        dokt.Add(DokTypAdd(21, 0, "Paragon", "PA", 6))
        dokt.Add(DokTypAdd(21, 1, "Paragon fiskalny", "PAf", 6))
        dokt.Add(DokTypAdd(21, 2, "Paragon imienny", "PAi", 6))
        dokt.Add(DokTypAdd(21, 3, "Paragon odebrany z kasy", "PAk", 6))
        dokt.Add(DokTypAdd(14, 0, "Zwrot ze sprzedaży detalicznej", "ZW", 7))
        dokt.Add(DokTypAdd(14, 1, "Zwrot ze sprzedaży detal. do nieistniejącego", "ZWn", 7))
        dokt.Add(DokTypAdd(16, 0, "Zamówienie od klienta", "ZK", 8))
        dokt.Add(DokTypAdd(16, 1, "Zamówienie od klienta zaliczkowe", "ZKzal", 8))
        dokt.Add(DokTypAdd(15, 0, "Zamówienie do dostawcy", "ZD", 9))
        dokt.Add(DokTypAdd(1, 0, "Faktura VAT zakupu", "FZ", 10))
        dokt.Add(DokTypAdd(1, 1, "Faktura VAT zakupu RR", "FZr", 10))
        dokt.Add(DokTypAdd(1, 2, "Faktura VAT zakupu zbiorcza", "FZz", 10))
        dokt.Add(DokTypAdd(3, 0, "Rachunek Zakupu", "RZ", 10))
        dokt.Add(DokTypAdd(5, 0, "Korekta faktury VAT zakupu", "KFZ", 11))
        dokt.Add(DokTypAdd(5, 1, "Korekta faktury VAT zakupu do nieistn.", "KFZn", 11))
        dokt.Add(DokTypAdd(9, 0, "Przesunięcie międzymagazynowe", "MM", 12))
        dokt.Add(DokTypAdd(11, 0, "Wydanie zewnętrzne", "WZ", 12))
        dokt.Add(DokTypAdd(11, 1, "Wydanie zewnętrzne automatyczne", "WZa", 12))
        dokt.Add(DokTypAdd(11, 2, "Wydanie zewnętrzne z VAT", "WZv", 12))
        dokt.Add(DokTypAdd(11, 3, "Wydanie zewnętrzne WZk", "WZk", 12))
        dokt.Add(DokTypAdd(36, 0, "Zwroty z wydań magazynowych", "ZWZ", 12))
        dokt.Add(DokTypAdd(10, 0, "Przyjęcie zewnętrzne", "PZ", 13))
        dokt.Add(DokTypAdd(10, 1, "Przyjęcie zewnętrzne automatyczne", "PZa", 13))
        dokt.Add(DokTypAdd(10, 2, "Przyjęcie zewnętrzne z VAT", "PZv", 13))
        dokt.Add(DokTypAdd(10, 3, "Przyjęcie zewnętrzne PZk", "PZk", 13))
        dokt.Add(DokTypAdd(35, 0, "Zwroty z przyjęć magazynowych", "ZPZ", 13))
        dokt.Add(DokTypAdd(12, 0, "Przychód wewnętrzny", "PW", 13))
        dokt.Add(DokTypAdd(13, 0, "Rozchód wewnętrzny", "RW", 12))
        Return dokt

    End Function

    ''' <summary>
    ''' DokTypCombo packs type and subtype into one integer. For example, (6, 2) gives 6 * 65536 + 2
    ''' = 393218. The subtype must stay below 65536, or it overlaps the type part. The flag group id
    ''' is stored in the IdFlagi field.
    ''' </summary>
    Private Function DokTypAdd(ByVal DokTyp As Integer, ByVal DokPodTyp As Integer, ByVal DokOpis As String, ByVal DokMnemonik As String, ByVal FlagaGrupaId As Integer) As StrDokTyp
        Dim danedok As New StrDokTyp
        danedok.IdFlagi = FlagaGrupaId
        danedok.DokTyp = DokTyp
        danedok.DokPodTyp = DokPodTyp
        danedok.Opis = DokOpis
        danedok.Mnemonik = DokMnemonik
        danedok.DokTypCombo = DokTyp * 65536 + DokPodTyp
        Return danedok
    End Function

    ''' <summary>
    ''' F8 toggles the filter panel. While the panel is open, CancelButton is cleared so Escape does
    ''' not close the form, and tx_F8_KeyDown handles Escape instead. F5 reloads the grid.
    ''' </summary>
    Private Sub Form1_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F8 Then
            If PanelF8.Visible Then
                bt_F8_Zamknij_Click(Nothing, Nothing)
            Else
                PanelF8.Visible = True
                tx_F8.Focus()
                tx_F8.SelectAll()
                Me.CancelButton = Nothing
            End If
        End If
        If e.KeyCode = Keys.F5 Then lk_Odswiez_LinkClicked(Nothing, Nothing)
    End Sub

    Private Sub lk_Odswiez_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_Odswiez.LinkClicked
        ' Before initialisation finishes, refresh requests are ignored.
        If PrgInit Then UstawDGV()
    End Sub

    Private Sub bt_F8_Czysc_Click(sender As Object, e As EventArgs) Handles bt_F8_Czysc.Click
        tx_F8.Text = ""
        ' Clearing RowFilter shows every row of DtDok again. The panel stays open.
        DtDok.DefaultView.RowFilter = ""
    End Sub

    ''' <summary>
    ''' Enter applies the filter and Escape closes the panel. SuppressKeyPress stops the key from
    ''' reaching the text box.
    ''' </summary>
    Private Sub tx_F8_KeyDown(sender As Object, e As KeyEventArgs) Handles tx_F8.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            bt_F8_OK_Click(Nothing, Nothing)
        End If
        If e.KeyCode = Keys.Escape Then
            e.SuppressKeyPress = True
            bt_F8_Zamknij_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub bt_F8_OK_Click(sender As Object, e As EventArgs) Handles bt_F8_OK.Click
        ' Keeps rows whose Symbol or Nazwa contains the typed text, which is passed through
        ' str2sql before it goes into the filter expression. Empty text gives '%%'.
        DtDok.DefaultView.RowFilter = "Symbol Like '%" & Wspolne_RALSAZA.str2sql(tx_F8.Text.Trim) & "%' OR Nazwa LIKE '%" & Wspolne_RALSAZA.str2sql(tx_F8.Text.Trim) & "%'"
    End Sub

    ''' <summary>
    ''' Double-clicking any data cell toggles the tick on all selected rows. Header cells (index -1)
    ''' and rows with a null Dokum are ignored.
    ''' </summary>
    Private Sub dgv_dok_DblClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgv_dok.CellMouseDoubleClick
        'Tym podwójnym kliknięciem się zaznacza lub odznacza pozycje
        If PrgInit AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 AndAlso IsDBNull(dgv_dok.Rows(e.RowIndex).Cells("Dokum").Value) = False Then
            WybierzZaznaczoneToolStripMenuItem_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' A single click toggles only when it lands in column 0.
    ''' </summary>
    Private Sub dgv_dok_CellClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgv_dok.CellMouseClick
        If PrgInit AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex = 0 AndAlso IsDBNull(dgv_dok.Rows(e.RowIndex).Cells("Dokum").Value) = False Then
            WybierzZaznaczoneToolStripMenuItem_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub dgv_dok_KeyDown(sender As Object, e As KeyEventArgs) Handles dgv_dok.KeyDown
        ' Space toggles the tick on the selected rows, with no PrgInit check.
        If e.KeyCode = Keys.Space Then
            WybierzZaznaczoneToolStripMenuItem_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Closing the panel removes the filter, gives Escape back to the Close button, and returns
    ''' focus to the grid.
    ''' </summary>
    Private Sub bt_F8_Zamknij_Click(sender As Object, e As EventArgs) Handles bt_F8_Zamknij.Click
        DtDok.DefaultView.RowFilter = ""
        PanelF8.Visible = False
        Me.CancelButton = bt_zamknij
        dgv_dok.Focus()
    End Sub

    Private Sub lk_Zaznacz_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_ZaznaczDok.LinkClicked
        ' sender must be a LinkLabel, or DirectCast throws. The menu opens just below the label.
        Dim aLinkLabel As LinkLabel = DirectCast(sender, LinkLabel)
        CMnu_Zaznacz.Show(aLinkLabel, 0, aLinkLabel.Height)
    End Sub

    Private Sub ZaznaczWszystkieToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ZaznaczWszystkieToolStripMenuItem.Click
        dgv_dok_UstawAll(False, True)
    End Sub

    Private Sub OdznaczWszystkieToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OdznaczWszystkieToolStripMenuItem.Click
        dgv_dok_UstawAll(False, False)
    End Sub

    Private Sub WybierzZaznaczoneToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WybierzZaznaczoneToolStripMenuItem.Click
        dgv_dok_UstawWybrane(True, True)
    End Sub
    ''' <summary>
    ''' Registers the update checker, then makes the form at least 80% of the working area of the
    ''' screen it starts on and centres it there. For example, in a 1920x1040 area a 1000x700 form
    ''' becomes 1536x832 at offset (192, 104).
    ''' </summary>
    Private Sub MyBase_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        NowaWersja.Init(Reg_Proj_Update_Url, Reg_Proj_XML, 7, True, PomocToolStripMenuItem, pg1, pic_NowaWersja, lb_status, WersjaUprawenien, Reg_Proj_Wersja_Int, "Subiekt", LicInfo)
        Dim ObszarRoboczy As Rectangle = Screen.GetWorkingArea(Me.Location)
        Dim MinSzerokosc As Integer = CInt(Int(ObszarRoboczy.Width * 0.8))
        Dim MinWysokosc As Integer = CInt(Int(ObszarRoboczy.Height * 0.8))

        Me.Size = New System.Drawing.Size(If(Me.Size.Width < MinSzerokosc, MinSzerokosc, Me.Size.Width), If(Me.Size.Height < MinWysokosc, MinWysokosc, Me.Size.Height))
        Me.Location = New System.Drawing.Point(ObszarRoboczy.X + CInt(Int((ObszarRoboczy.Width - Me.Size.Width) / 2.0R)), ObszarRoboczy.Y + CInt(Int((ObszarRoboczy.Height - Me.Size.Height) / 2.0R)))

        Try
            ' The first command-line argument is the program path, so StartowyDir becomes the
            ' program's folder. Any failure leaves StartowyDir unchanged.
            If Environment.GetCommandLineArgs.Length > 0 Then
                StartowyDir = Path.GetDirectoryName(Environment.GetCommandLineArgs()(0))
            End If
        Catch ex As Exception
        End Try
        LicInfo.SetUpMenu(PomocToolStripMenuItem)
        NowaWersja.SetUpPictureNewVersion(Nothing)
    End Sub
    Private Sub OdwróćZaznacznieToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OdwrocZaznacznieToolStripMenuItem.Click
        dgv_dok_UstawAll(True, True)
    End Sub
    ''' <summary>
    ''' Works on the DtDok rows that match the current RowFilter, so hidden rows keep their ticks.
    ''' If Odwroc is True, each value is inverted, with DBNull counting as False; otherwise each row
    ''' gets Wartosc.
    ''' </summary>
    Private Sub dgv_dok_UstawAll(ByVal Odwroc As Boolean, ByVal Wartosc As Boolean)
        Dim ustaw As Boolean

        For Each rw As DataRow In DtDok.Select(DtDok.DefaultView.RowFilter)
            If Odwroc Then
                If IsDBNull(rw.Item("Zaznacz")) Then
                    ustaw = False
                Else
                    ustaw = CBool(rw.Item("Zaznacz"))
                End If
                ustaw = Not ustaw
            Else
                ustaw = Wartosc
            End If
            rw.Item("Zaznacz") = ustaw
        Next
        ' Column 0 is refreshed in every grid row so the changed table values are repainted.
        For i = 0 To dgv_dok.Rows.Count - 1
            dgv_dok.UpdateCellValue(0, i)
        Next
    End Sub
    ''' <summary>
    ''' Same idea as dgv_dok_UstawAll, but it writes to the selected grid cells and skips rows with
    ''' a null dok_id. Every caller here passes Odwroc = True, so it always toggles.
    ''' </summary>
    Private Sub dgv_dok_UstawWybrane(ByVal Odwroc As Boolean, ByVal Wartosc As Boolean)
        Dim ustaw As Boolean
        For Each rw As DataGridViewRow In dgv_dok.SelectedRows
            If rw.Selected AndAlso IsDBNull(rw.Cells("dok_id").Value) = False Then
                If Odwroc Then
                    If IsDBNull(rw.Cells("Zaznacz").Value) Then
                        ustaw = False
                    Else
                        ustaw = CBool(rw.Cells("Zaznacz").Value)
                    End If
                    ustaw = Not ustaw
                Else
                    ustaw = Wartosc
                End If
                rw.Cells("Zaznacz").Value = ustaw
            End If
        Next
        For i = 0 To dgv_dok.Rows.Count - 1
            dgv_dok.UpdateCellValue(0, i)
        Next
    End Sub

#Region "info: prg, user, gt"

    ''' <summary>
    ''' Passes -1999999999 as the fallback value, so callers can tell it apart from real settings. A
    ''' new RegistryConfiguration is created on each call.
    ''' </summary>
    Friend Shared Function GetRegDataI(ByVal RegName As String) As Integer
        Dim reg As New RegistryConfiguration(Reg_Proj_XML, False)
        Return reg.ReadRegConfigKey(RegName, -1999999999)
    End Function

    ''' <summary>
    ''' Passes an empty string as the fallback value, and it likewise opens a new
    ''' RegistryConfiguration on every call.
    ''' </summary>
    Friend Shared Function GetRegDataS(ByVal RegName As String) As String
        Dim reg As New RegistryConfiguration(Reg_Proj_XML, False)
        Return reg.ReadRegConfigKey(RegName, "")
    End Function


    ''' <summary>
    ''' Returns True whatever WriteRegConfigKey does.
    ''' </summary>
    Friend Shared Function SetRegData(ByVal RegName As String, ByVal Value As Integer) As Boolean
        SetRegData = True
        Dim reg As New RegistryConfiguration(Reg_Proj_XML, False)
        reg.WriteRegConfigKey(RegName, Value)
    End Function

    ''' <summary>
    ''' Same as the Integer overload, but for string values. It also returns True whatever the write
    ''' does.
    ''' </summary>
    Friend Shared Function SetRegData(ByVal RegName As String, ByVal Value As String) As Boolean
        SetRegData = True
        Dim reg As New RegistryConfiguration(Reg_Proj_XML, False)
        reg.WriteRegConfigKey(RegName, Value)
    End Function

#End Region

End Class
