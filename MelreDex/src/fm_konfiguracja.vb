' Edits the export configuration held in konf and the export directory kept in the registry, and
' can create a "Wyeksportowany dokument" flag set and a "Wyeksportowany" category directly in the
' database. fm_konfiguracja_Shown fills every control from konf, the registry and the lookup
' tables on Form1, and sets FormInited last so change handlers stay quiet while stored values are
' restored. bt_zapisz_Click validates the controls in a fixed order, writes values only for the
' export formats present in RodzajEksportow, and rebuilds the format bit mask in VInt9. If that
' mask changes, or a flag or category was created, a successful save ends the application so it
' starts again with the new settings.
Imports System.IO
Imports System.Data.SqlClient
Imports MelreDex.JR.Utils.GUI.Forms

Public Class fm_konfiguracja
    ''' <summary>
    ''' Each wrapper binds one combo box. bt_zapisz_Click reads its SelectedIndex to check that
    ''' something is chosen and its SelectedId to store the choice in konf.
    ''' </summary>
    Friend cmbD_IMKh As ComboBoxData
    Friend cmbD_EDIKh As ComboBoxData
    Friend cmbD_KamsoftTwBLOZ As ComboBoxData
    Friend cmbD_KamsoftTwKSZSA As ComboBoxData
    Friend cmbD_KamsoftKh As ComboBoxData
    Friend cmbD_DomEksp As ComboBoxData
    Friend cmbD_Email As ComboBoxData
    Friend cmbD_Flaga As ComboBoxData
    Friend cmbD_Kategoria As ComboBoxData
    Friend cmbD_INGOdbiorca As ComboBoxData
    Friend cmbD_CechaKh As ComboBoxData

    ''' <summary>
    ''' Multi-select list of bank accounts for the Kamsoft export. Its checked ids are saved as a
    ''' string in konf.VStr4 and restored through ZaznaczID.
    ''' </summary>
    Friend opc_KamsoftBanki As New Wybor_Opcji
    ''' <summary>
    ''' Menu with three options, ids 1 to 3, for how series and expiry codes are reported to
    ''' Kamsoft. The chosen id is stored in konf.VMoney1.
    ''' </summary>
    Friend cmbM_KamsoftDostawy As New ComboMenuBox
    Friend cmbM_INGCecha As New ComboMenuBox


    ''' <summary>
    ''' Set when a flag or category is created, or when the enabled format mask changes. After a
    ''' successful save it makes the program end instead of only closing this form.
    ''' </summary>
    Friend UruchomPonownie As Boolean = False
    ''' <summary>
    ''' Stays False until fm_konfiguracja_Shown has finished, so cmbM_KamsoftDostawy_ZmianaWyboru
    ''' ignores the option chosen while the stored setting is restored.
    ''' </summary>
    Public FormInited As Boolean = False

    Private Sub bt_anuluj_Click(sender As Object, e As EventArgs) Handles bt_anuluj.Click
        Me.Close()
    End Sub

#Region "Stwórz flagę"

    ''' <summary>
    ''' Creates one "Wyeksportowany dokument" flag with the same flag number in each of groups 4, 5
    ''' and 8, inside a single transaction. It then stores the id of the group-4 row in konf.VInt7
    ''' and selects it in cmbD_Flaga.
    ''' </summary>
    Private Sub lk_StworzFlage_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_StworzFlage.LinkClicked
        'Sprawdzenie czy flaga jest już

        Dim Sql As String
        Dim DT As New DataTable
        ' One INSERT per flag group, run together by sql_Exec under the same transaction.
        Dim sqlT(0 To 2) As String
        Dim TrN As SqlTransaction = Nothing
        Dim w_id As Integer
        Dim nr_flagi As Integer


        'Sprawdzamy czy plg już nie dodany
        For Each row As DataRow In Form1.DTFlagiFS.Rows
            ' Case-insensitive match on the text. Form1.DTFlagiFS holds only group-4 flags (see
            ' the reload below), so finding one existing row is enough to stop.
            If row.Item("flg_Text").ToString.ToUpper.Equals("Wyeksportowany dokument", StringComparison.OrdinalIgnoreCase) Then
                blad("Flagi oznaczające Wyeksportowany dokument są założone !!!", Nothing, Nothing, Nothing)
                Exit Sub
            End If
        Next

        Try

            ' Builds the candidate numbers 1 to 10 and removes any number already used by a flag
            ' in group 4, 5 or 8. What is left is free in all three groups at once. For example,
            ' if group 4 uses 1 and group 8 uses 2, the user can pick from 3 to 10.
            Sql = "SELECT ID, FLW FROM (SELECT 1 As ID, CAST(null As image) As flw UNION ALL " & _
                    "Select 2, CAST(null As image) As flw UNION ALL " & _
                    "Select 3, CAST(null As image) As flw UNION ALL " & _
                    "Select 4, CAST(null As image) As flw UNION ALL " & _
                    "Select 5, CAST(null As image) As flw UNION ALL " & _
                    "Select 6, CAST(null As image) As flw UNION ALL " & _
                    "Select 7, CAST(null As image) As flw UNION ALL " & _
                    "Select 8, CAST(null As image) As flw UNION ALL " & _
                    "Select 9, CAST(null As image) As flw UNION ALL " & _
                "Select 10, CAST(null As image) As flw) FLID WHERE ID NOT IN (SELECT flg_Numer FROM dbo.fl__Flagi WHERE flg_IdGrupy In (4, 5, 8))"


            If sql_Select(Form1.Myconn.SqlConn, True, DT, Sql, "Błąd odczytu wolnych flag", Nothing, 1500, Nothing) Then
                If DT.Rows.Count > 0 Then
                    Dim fr As New fm_WybierzFlage
                    fr.dgv.DataSource = DT
                    fr.ShowDialog(Me)
                    ' A value of zero or less means no flag was picked in the dialog, so nothing
                    ' is inserted and no transaction is opened.
                    nr_flagi = fr.WybranaFlagaId
                    fr.Close()
                    fr.Dispose()
                    If nr_flagi > 0 Then
                        'Wstawiamy flagę
                        TrN = Form1.Myconn.SqlConn.BeginTransaction
                        ' Asks for 3 ids to match the three rows below, which use w_id, w_id+1 and
                        ' w_id+2. A result of zero or less means the ids could not be obtained and
                        ' leads to a rollback.
                        w_id = tbl_insIdent_max_id(Form1.Myconn.SqlConn, "fl__Flagi", 3, TrN)
                        If w_id > 0 Then
                            sqlT(0) = "INSERT INTO dbo.fl__Flagi (flg_Id,flg_Numer,flg_Text,flg_IdGrupy,flg_Domyslna,flg_DomyslnyKomentarz) VALUES (" & _
                            w_id.ToString & "," & nr_flagi.ToString & ",'Wyeksportowany dokument',4,0,'')"
                            sqlT(1) = "INSERT INTO dbo.fl__Flagi (flg_Id,flg_Numer,flg_Text,flg_IdGrupy,flg_Domyslna,flg_DomyslnyKomentarz) VALUES (" & _
                            (w_id + 1).ToString & "," & nr_flagi.ToString & ",'Wyeksportowany dokument',5,0,'')"
                            sqlT(2) = "INSERT INTO dbo.fl__Flagi (flg_Id,flg_Numer,flg_Text,flg_IdGrupy,flg_Domyslna,flg_DomyslnyKomentarz) VALUES (" & _
                            (w_id + 2).ToString & "," & nr_flagi.ToString & ",'Wyeksportowany dokument',8,0,'')"
                            ' On failure, w_id is set to -1 so that the single check further down
                            ' rolls the transaction back instead of committing it.
                            If Not sql_Exec(Form1.Myconn.SqlConn, True, sqlT, "Bład dodania flag własnych", TrN, Nothing, 1500) Then
                                w_id = -1
                            End If

                            If w_id > 0 Then
                                'przeczytanie flag do listy
                                sql_Select(Form1.Myconn.SqlConn, True, Form1.DTFlagiFS, "SELECT flg_Id, flg_Text FROM dbo.fl__Flagi WHERE flg_IdGrupy=4 ORDER BY flg_Text", Nothing, TrN, 1500, Nothing)
                            End If

                        End If
                        If w_id > 0 Then
                            ' The commit comes before the configuration is written, so konf never
                            ' points at a flag id that was rolled back.
                            TrN.Commit()
                            Form1.konf.VInt7 = w_id
                            ' The configuration is written right away, so the new flag stays
                            ' configured even if this form is later cancelled. The restart request
                            ' in UruchomPonownie only acts through bt_zapisz_Click.
                            Form1.konf.WriteConfig(Nothing, Nothing)
                            ch_oznaczFlaga.Checked = True
                            UruchomPonownie = True
                            ' The combo is cleared and refilled from the reloaded table so the new
                            ' row can be selected by its id.
                            cmbD_Flaga.Clear()
                            cmbD_Flaga.Add(Form1.DTFlagiFS, "flg_Id", "flg_Text", "")
                            cmbD_Flaga.SetSelectedID(w_id)


                            TipShowUni(lk_StworzFlage, ToolTip1, "Gotowe", True, 1.5D)
                        Else
                            TrN.Rollback()
                        End If
                    End If
                Else
                    blad("Nie udało się znaleźć wolnych flag", Nothing, Nothing, Nothing)
                End If
            End If

        Catch ex As Exception
            blad("Błąd tworzenia flag własnych", ex, Nothing, Nothing)
            ' TrN is Nothing if the failure happened before the transaction began. Rollback is
            ' wrapped in its own Try because it can throw too (for example after a commit), and
            ' that must not hide the error already reported.
            If TrN IsNot Nothing Then
                Try
                    TrN.Rollback()
                Catch exTr As Exception
                End Try
            End If
        End Try

    End Sub

#End Region

#Region "Kamsoft - raportowanie dostaw"

    ''' <summary>
    ''' Runs after the user picks an option in cmbM_KamsoftDostawy. Choosing option 3 (report every
    ''' delivery separately) shows a rounding warning, and answering Yes switches the menu to option
    ''' 1.
    ''' </summary>
    Private Sub cmbM_KamsoftDostawy_ZmianaWyboru()
        If Not FormInited Then Exit Sub

        If cmbM_KamsoftDostawy.WybraneId = 3 Then
            If FlexibleMessageBox.Show( _
                     "<c><b>UWAGA !!!!</b><cr>" & _
                     "<d>Przy stosowaniu rozbicia na kody serii/dostawy przy wystąpieniu wielu dostaw/terminów ważności do jednej pozycji faktury<cr>" & _
                     "i ich raportowaniu do Kamsoft mogą wystąpić problemy z zaokrąlaniem.<cr>" & _
                     "W takim wypadku suma wartości pozycji może się nie zgadzać z wartością całej faktury.<cr>" & _
                     "Przyład:<cr>" & _
                     "Wartość netto pozycji faktury: 123,23 netto. Są dwie dostawy. Wartość każdej dostawy to 123.23/2=61.615<cr>" & _
                     "Po zaokrągleniu każda pozycja to 61.61, co daje wartość 2 kodów serii jako 123.22. <b>Różnica 0.01 PLN</b><cr><cr>" & _
                     "<c>Dlatego przy raportowaniu do KAMSOFT informacji o kodach dostaw/serii/terminów ważności<cr>" & _
                     "powinno się dbać aby każda seria/termin ważności była jako osobna pozycja na fakturze.<cr>" & _
                     "oraz skorzystać z opcji programu<cr>" & _
                     "<b>Raportuj kod serii/termin ważności jeśli możliwe - musi być jedna seriia/termin dla pozycji faktury (ZALECANE)</b>" & _
                     "<cr><cr><b>Czy zmienić ustawienie na zalecane ?<b>", "!!!! UWAGA Ważna informacja !!!!", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                cmbM_KamsoftDostawy.WybierzOpcjeID(1)
            End If
        End If
    End Sub

#End Region

#Region "Przygotowanie Menu kategorii wygenerowany dokument"

    ''' <summary>
    ''' The category combo can only be used while marking by category is on. bt_zapisz_Click
    ''' requires a selection only in that case.
    ''' </summary>
    Private Sub ch_oznaczKategoria_CheckedChanged(sender As Object, e As EventArgs) Handles ch_oznaczKategoria.CheckedChanged
        cmb_oznaczKategoria.Enabled = ch_oznaczKategoria.Checked
    End Sub

#End Region

#Region "Stworz Kategorie"

    ''' <summary>
    ''' Inserts a "Wyeksportowany" category of type 2 under a transaction, reloads Form1.DtKat, and
    ''' stores the new id in konf.VInt8. It follows the same commit-then-write order as the flag
    ''' creation above.
    ''' </summary>
    Private Sub lk_StworzKategorie_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_StworzKategorie.LinkClicked

        Dim sql As String
        Dim w_id As Integer
        Dim TrN As SqlTransaction = Nothing

        'Sprawdzamy czy kategoria już nie dodana
        For Each rowKa As DataRow In Form1.DtKat.Rows
            ' Compares case-insensitively against all loaded categories, which are only those of
            ' type 2 (see the reload query below).
            If rowKa.Item("kat_nazwa").ToString.ToUpper.Equals("WYEKSPORTOWANY", StringComparison.OrdinalIgnoreCase) Then
                blad("Kategoria Wyeksportowany jest już założona !!!", Nothing, Nothing, Nothing)
                Exit Sub
            End If
        Next

        Try
            TrN = Form1.Myconn.SqlConn.BeginTransaction
            ' Asks for a single id for the one category row. A result of zero or less skips the
            ' insert and leads to the rollback below.
            w_id = tbl_insIdent_max_id(Form1.Myconn.SqlConn, "sl_Kategoria", 1, TrN)
            If w_id > 0 Then
                sql = "INSERT INTO dbo.sl_Kategoria (kat_Id,kat_Nazwa,kat_Typ,kat_Podtytul) VALUES (" & w_id.ToString & ",'Wyeksportowany',2,'')"
                If Not sql_Exec(Form1.Myconn.SqlConn, True, sql, "Bład dodania kategorii Wyeksportowany", TrN, Nothing, 1500) Then
                    w_id = -1
                End If
                If w_id > 0 Then
                    'przeczytanie kategorii do listy
                    sql_Select(Form1.Myconn.SqlConn, True, Form1.DtKat, "SELECT kat_id, kat_Nazwa FROM dbo.sl_Kategoria WHERE kat_Typ=2 ORDER BY kat_Nazwa", Nothing, TrN, 1500, Nothing)
                End If
            End If

            If w_id > 0 Then
                TrN.Commit()
                Form1.konf.VInt8 = w_id
                Form1.konf.WriteConfig(Nothing, Nothing)
                ch_oznaczKategoria.Checked = True
                UruchomPonownie = True
                cmbD_Kategoria.Clear()
                cmbD_Kategoria.Add(Form1.DtKat, "kat_Id", "kat_Nazwa", "")
                cmbD_Kategoria.SetSelectedID(w_id)

                TipShowUni(lk_StworzKategorie, ToolTip1, "Gotowe", True, 1.5D)

            Else
                TrN.Rollback()
            End If

        Catch ex As Exception
            blad("Błąd tworzenia kategorii", ex, Nothing, Nothing)
            If TrN IsNot Nothing Then
                ' Rollback may itself throw once the transaction is already finished, so its
                ' exception is swallowed to keep the error already reported.
                Try
                    TrN.Rollback()
                Catch exTr As Exception
                End Try
            End If
        End Try

    End Sub

#End Region

#Region "Flaga"

    ''' <summary>
    ''' Enables the flag combo only while marking by flag is on, which matches the check in
    ''' bt_zapisz_Click.
    ''' </summary>
    Private Sub ch_oznaczFlaga_CheckedChanged(sender As Object, e As EventArgs) Handles ch_oznaczFlaga.CheckedChanged
        cmb_oznaczFlaga.Enabled = ch_oznaczFlaga.Checked
    End Sub

#End Region

    ''' <summary>
    ''' Checks run in a fixed order. The first failing check switches to the tab that holds the
    ''' control, shows a tooltip on it and leaves, so only one problem is shown per click. Only
    ''' after every check passes are values written.
    ''' </summary>
    Private Sub bt_zapisz_Click(sender As Object, e As EventArgs) Handles bt_zapisz.Click
        Dim start_Format As Integer

        ' The format mask as it was before editing, compared at the end to decide whether a
        ' restart is needed.
        start_Format = Form1.konf.VInt9

        Try
            ' An empty path or a directory that does not exist blocks saving. If the check itself
            ' throws, the exception is swallowed and validation goes on.
            If tx_katalogExp.Text.Trim.Length = 0 OrElse System.IO.Directory.Exists(tx_katalogExp.Text.Trim) = False Then
                tbc.SelectTab(tb_ogolne)
                TipShowUni(tx_katalogExp, ToolTip1, "Uzupełnij dane", True, 1.5D)
                Exit Sub
            End If
        Catch ex As Exception
        End Try

        ' The default export is required only when the list has entries. An empty list passes with
        ' no selection.
        If Me.cmbD_DomEksp.SelectedIndex = -1 AndAlso Me.cmbD_DomEksp.Items.Rows.Count > 0 Then
            tbc.SelectTab(tb_ogolne)
            TipShowUni(Me.cmb_DomyslEksp, ToolTip1, "Uzupełnij dane", True, 1.5D)
            Exit Sub
        End If

        'kategoria i flaga przy eksporcie
        If ch_oznaczFlaga.Checked Then
            If cmb_oznaczFlaga.SelectedIndex < 0 Then
                tbc.SelectTab(tb_ogolne)
                TipShowUni(cmb_oznaczFlaga, ToolTip1, "Wybierz flagę", True, 1.5D)
                Exit Sub
            End If
        End If

        If ch_oznaczKategoria.Checked Then
            If cmb_oznaczKategoria.SelectedIndex < 0 Then
                tbc.SelectTab(tb_ogolne)
                TipShowUni(cmb_oznaczKategoria, ToolTip1, "Wybierz kategorię", True, 1.5D)
                Exit Sub
            End If
        End If

        If cmbD_Email.SelectedIndex = -1 Then
            tbc.SelectTab(tb_ogolne)
            TipShowUni(Me.cmb_PoleWlasneEmail, ToolTip1, "Uzupełnij dane", True, 1.5D)
            Exit Sub
        End If

        ' The checks and writes for a format run only when that format type exists in
        ' RodzajEksportow. Type 1 is the Intermarche tab, type 2 EDI XML, 4 Kamsoft and 16 ING
        ' factoring.
        If RodzajEksportow.Find(Function(p) p.TypPola = 1) IsNot Nothing Then
            If cmbD_IMKh.SelectedIndex = -1 Then
                tbc.SelectTab(tb_intermarche)
                TipShowUni(Me.cmb_IM_polekh, ToolTip1, "Uzupełnij dane", True, 1.5D)
                Exit Sub
            End If
        End If

        If RodzajEksportow.Find(Function(p) p.TypPola = 1) IsNot Nothing Then
            ' The supplier code must have 1 to 12 characters after trimming. For example, a
            ' 13-character code is rejected.
            If String.IsNullOrEmpty(Me.tx_IM_kod_dostawcy.Text.Trim) Or Me.tx_IM_kod_dostawcy.Text.Trim.Length > 12 Then
                tbc.SelectTab(tb_intermarche)
                TipShowUni(Me.tx_IM_kod_dostawcy, ToolTip1, "Uzupełnij dane", True, 1.5D)
                Exit Sub
            End If
        End If

        If RodzajEksportow.Find(Function(p) p.TypPola = 2) IsNot Nothing Then
            If cmbD_EDIKh.SelectedIndex = -1 Then
                tbc.SelectTab(tb_edixml)
                TipShowUni(Me.cmb_EDI_polekh, ToolTip1, "Uzupełnij dane", True, 1.5D)
                Exit Sub
            End If
        End If

        If RodzajEksportow.Find(Function(p) p.TypPola = 2) IsNot Nothing Then
            If String.IsNullOrEmpty(Me.tx_EDI_ILNSprzed.Text.Trim) Then
                tbc.SelectTab(tb_edixml)
                TipShowUni(Me.tx_EDI_ILNSprzed, ToolTip1, "Uzupełnij dane", True, 1.5D)
                Exit Sub
            End If
        End If

        If RodzajEksportow.Find(Function(p) p.TypPola = 4) IsNot Nothing Then
            ' An empty symbol is accepted. Only a length over 6 after trimming is rejected.
            If tx_kam_poleFi.Text.Trim.Length > 6 Then
                tbc.SelectTab(tb_kamsoft)
                TipShowUni(tx_kam_poleFi, ToolTip1, "Zbyt długi symbol", True, 1.5D)
                Exit Sub
            End If
        End If

        If RodzajEksportow.Find(Function(p) p.TypPola = 4) IsNot Nothing Then
            If cmbD_KamsoftTwBLOZ.SelectedIndex = -1 Then
                tbc.SelectTab(tb_kamsoft)
                TipShowUni(Me.cmb_kam_poleTwBLOZ, ToolTip1, "Uzupełnij dane", True, 1.5D)
                Exit Sub
            End If
        End If


        If RodzajEksportow.Find(Function(p) p.TypPola = 4) IsNot Nothing Then
            If cmbD_KamsoftTwKSZSA.SelectedIndex = -1 Then
                tbc.SelectTab(tb_kamsoft)
                TipShowUni(Me.cmb_kam_poleTwKSZSA, ToolTip1, "Uzupełnij dane", True, 1.5D)
                Exit Sub
            End If
        End If


        If RodzajEksportow.Find(Function(p) p.TypPola = 4) IsNot Nothing Then
            If cmbD_KamsoftKh.SelectedIndex = -1 Then
                tbc.SelectTab(tb_kamsoft)
                TipShowUni(Me.cmb_kam_poleKh, ToolTip1, "Uzupełnij dane", True, 1.5D)
                Exit Sub
            End If
        End If

        If RodzajEksportow.Find(Function(p) p.TypPola = 4) IsNot Nothing Then
            ' Only menu ids 1, 2 and 3 exist. Zero or less means nothing was chosen.
            If cmbM_KamsoftDostawy.WybraneId <= 0 OrElse cmbM_KamsoftDostawy.WybraneId >= 4 Then
                tbc.SelectTab(tb_kamsoft)
                TipShowUni(lk_Kamsoft_KodySeriiTermin, ToolTip1, "Uzupełnij dane", True, 1.5D)
                Exit Sub
            End If
        End If

        If RodzajEksportow.Find(Function(p) p.TypPola = 4) IsNot Nothing Then
            If opc_KamsoftBanki.ZaznaczoneID.Length = 0 Then
                tbc.SelectTab(tb_kamsoft)
                TipShowUni(lk_Kamsoft_RachBank, ToolTip1, "Wbierz bank/banki", True, 1.5D)
                Exit Sub
            End If
        End If

        If RodzajEksportow.Find(Function(p) p.TypPola = 16) IsNot Nothing Then
            ' CzekaNaWybor reports that the feature menu still has no choice made, so saving is
            ' blocked until one is picked.
            If cmbM_INGCecha.CzekaNaWybor Then
                tbc.SelectTab(tb_INGFaktoring)
                TipShowUni(lk_INGCechaKh, ToolTip1, "Wbierz cechę", True, 1.5D)
                Exit Sub
            End If
        End If

        If RodzajEksportow.Find(Function(p) p.TypPola = 16) IsNot Nothing Then
            If Me.cmbD_INGOdbiorca.SelectedIndex < 0 Then
                tbc.SelectTab(tb_INGFaktoring)
                TipShowUni(cmb_INGOdbiorcaKh, ToolTip1, "Wbierz pole odbiorcy", True, 1.5D)
                Exit Sub
            End If
        End If

        ' Checked before anything is stored, so leaving here keeps konf and the registry as they were.
        If Not (Me.ch_FormatIntermarche.Checked Or Me.ch_FormatKamsoft.Checked Or Me.ch_formatTarkus.Checked Or Me.ch_FormatINGFaktoring.Checked) Then
            ' Reached only when none of the four format check boxes is ticked.
            tbc.SelectTab(tb_ogolne)
            TipShowUni(Me.gr_Formaty, ToolTip1, "Jeden z formatów musi zostać włączony", True, 1.5D)
            Exit Sub
        End If

        ' Values for a format not present in RodzajEksportow are not touched, so konf keeps what
        ' it had for that format.
        If RodzajEksportow.Find(Function(p) p.TypPola = 1) IsNot Nothing Then
            konf.VInt1 = cmbD_IMKh.SelectedId
            konf.VStr2 = Me.tx_IM_kod_dostawcy.Text.Trim

        End If

        If RodzajEksportow.Find(Function(p) p.TypPola = 2) IsNot Nothing Then
            konf.VInt2 = cmbD_EDIKh.SelectedId
            konf.VStr3 = Me.tx_EDI_ILNSprzed.Text.Trim
        End If

        If RodzajEksportow.Find(Function(p) p.TypPola = 4) IsNot Nothing Then
            konf.VInt3 = cmbD_KamsoftTwBLOZ.SelectedId
            konf.VInt6 = cmbD_KamsoftKh.SelectedId
            konf.VInt10 = cmbD_KamsoftTwKSZSA.SelectedId
            konf.VMoney1 = cmbM_KamsoftDostawy.WybraneId
            konf.VBool7 = Me.ch_KamSoft_Transformata.Checked

            konf.VStr1 = tx_kam_poleFi.Text.Trim
            ' The checked bank ids are stored as one string, which fm_konfiguracja_Shown passes
            ' back to ZaznaczID.
            konf.VStr4 = opc_KamsoftBanki.ZaznaczoneIdStrToSplit

        End If

        If RodzajEksportow.Find(Function(p) p.TypPola = 16) IsNot Nothing Then
            konf.VMoney2 = cmbD_INGOdbiorca.SelectedId
            konf.VMoney3 = cmbM_INGCecha.WybraneId
            konf.VStr5 = tx_INGEmail.Text
            konf.VBool6 = ch_INGMnemonik.Checked
        End If

        ' The export directory goes to the registry, not to konf. It is written before
        ' WriteConfig, so it stays saved even if writing the configuration fails.
        SetRegData(LRegNameDir, tx_katalogExp.Text.Trim)

        konf.VInt4 = cmbD_DomEksp.SelectedId

        konf.VInt5 = cmbD_Email.SelectedId

        konf.VBool1 = Me.ch_KUwagi.Checked
        konf.VBool2 = Me.ch_KKategoria.Checked
        konf.VBool3 = Me.ch_KStatusDok.Checked
        konf.VBool4 = Me.ch_KFlaga.Checked
        konf.VBool5 = Me.ch_KasujPlikiEmail.Checked

        ' Copies the four visibility choices into the shared flags right away, as well as keeping
        ' them in konf.
        DokUwagiWidoczne = konf.VBool1
        DokKategoriaWidoczne = konf.VBool2
        DokStatusWidoczne = konf.VBool3
        DokFlagiWidoczne = konf.VBool4

        ' -1 means documents are not marked with a flag. It is stored when the option is off or
        ' nothing is selected, and fm_konfiguracja_Shown treats any negative value as off.
        If ch_oznaczFlaga.Checked Then
            If Me.cmbD_Flaga.SelectedIndex >= 0 Then
                konf.VInt7 = cmbD_Flaga.SelectedId
            Else
                konf.VInt7 = -1
            End If
        Else
            konf.VInt7 = -1
        End If

        If Me.ch_oznaczKategoria.Checked Then
            If Me.cmbD_Kategoria.SelectedIndex >= 0 Then
                konf.VInt8 = cmbD_Kategoria.SelectedId
            Else
                konf.VInt8 = -1
            End If
        Else
            konf.VInt8 = -1
        End If

        'Przygotowanie parametru kontroilującego pokazywanie na przyciskach wyboru formatu eksportu
        konf.VInt9 = 0

        If Me.ch_FormatIntermarche.Checked Then konf.VInt9 += 1
        If Me.ch_FormatKamsoft.Checked Then konf.VInt9 += 4
        If Me.ch_formatTarkus.Checked Then konf.VInt9 += 8
        If Me.ch_FormatINGFaktoring.Checked Then konf.VInt9 += 16

        ' Any change in the mask, such as going from 5 to 13 by ticking Tarkus, requires a
        ' restart.
        If konf.VInt9 <> start_Format Then
            UruchomPonownie = True
        End If

        If konf.WriteConfig(Nothing, Nothing) Then
            If UruchomPonownie Then
                'Wymagane jest ponowne uruchomienie programu. Zamykam program
                blad("Zmieniono konfigurację w sposób wymagający ponownego uruchomienia programu." & NewLine(1) & "Program zostanie zamknięty. Proszę uruchomić go ponownie", Nothing, Nothing, Nothing)
                ' Lets pending window messages run before End, which stops the process at once
                ' without closing the forms normally.
                Application.DoEvents()
                End
            Else
                Me.Close()
            End If
        Else
            ' A failed write leaves the form open so the user can try again. konf in memory
            ' already holds the new values.
            blad("Błąd zapisu konfiguracji", Nothing, Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Green or pink background shows whether the typed path currently exists. Any exception while
    ''' checking also shows pink.
    ''' </summary>
    Private Sub tx_katalogExp_TextChanged(sender As Object, e As EventArgs) Handles tx_katalogExp.TextChanged
        Try
            If System.IO.Directory.Exists(tx_katalogExp.Text) Then
                tx_katalogExp.BackColor = Color.LightGreen
            Else
                tx_katalogExp.BackColor = Color.LightPink
            End If

        Catch ex As Exception
            tx_katalogExp.BackColor = Color.LightPink
        End Try
    End Sub

    ''' <summary>
    ''' Opens a folder picker. It starts at the current path if that path exists and copies a
    ''' non-empty choice back into tx_katalogExp, which then updates its color.
    ''' </summary>
    Private Sub bt_katalog_Click(sender As Object, e As EventArgs) Handles bt_katalog.Click

        Dim kat As New FolderBrowserDialog

        kat.ShowNewFolderButton = True
        kat.Description = "Wybierz folder do ekrsportu plików"
        Try
            kat.RootFolder = System.Environment.SpecialFolder.MyComputer
            ' SelectedPath is set only for an existing directory. Otherwise the dialog opens at
            ' the computer root.
            If Not String.IsNullOrEmpty(tx_katalogExp.Text.Trim) AndAlso System.IO.Directory.Exists(tx_katalogExp.Text.Trim) Then kat.SelectedPath = tx_katalogExp.Text.Trim
        Catch ex As Exception
            kat.RootFolder = System.Environment.SpecialFolder.MyComputer
        End Try

        ' Both conditions are evaluated. The path is copied only on OK with a non-empty selection.
        If kat.ShowDialog = DialogResult.OK And kat.SelectedPath.Length > 0 Then

            tx_katalogExp.Text = kat.SelectedPath

        End If

        kat.Dispose()
    End Sub

    ''' <summary>
    ''' All cmbD_* objects are created only once the window is visible.
    ''' The save handler depends on them.
    ''' </summary>
    Private Sub fm_konfiguracja_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        Dim katalog As String

        ' These two wrappers are created here and filled further down, after the other combos are
        ' built.
        cmbD_Flaga = New ComboBoxData(cmb_oznaczFlaga)
        cmbD_Kategoria = New ComboBoxData(cmb_oznaczKategoria)

        Me.ch_KUwagi.Checked = konf.VBool1
        Me.ch_KKategoria.Checked = konf.VBool2
        Me.ch_KStatusDok.Checked = konf.VBool3
        Me.ch_KFlaga.Checked = konf.VBool4
        Me.ch_KasujPlikiEmail.Checked = konf.VBool5

        Me.ch_KamSoft_Transformata.Checked = konf.VBool7


        Me.tx_kam_poleFi.Text = konf.VStr1

        ' Each helper call fills a combo from a field list and returns a wrapper with the stored
        ' id preselected, here konf.VInt1.
        cmbD_IMKh = WypelnijComboBoxPoleWlasne(Me.cmb_IM_polekh, LSPolaKInterMarche, konf.VInt1)

        cmbD_EDIKh = WypelnijComboBoxPoleWlasne(Me.cmb_EDI_polekh, LsPolaKEdiXML, konf.VInt2)

        cmbD_KamsoftTwBLOZ = WypelnijComboBoxPoleWlasne(Me.cmb_kam_poleTwBLOZ, LsPolaTKamsoftBLOZ, konf.VInt3)

        cmbD_DomEksp = WypelnijComboBoxPoleWlasne(Me.cmb_DomyslEksp, RodzajEksportow, konf.VInt4)

        cmbD_Email = WypelnijComboBoxPoleWlasne(Me.cmb_PoleWlasneEmail, LSPolaKEmail, konf.VInt5)

        cmbD_KamsoftKh = WypelnijComboBoxPoleWlasne(Me.cmb_kam_poleKh, LSPolaKhKamsoft, konf.VInt6)
        cmbD_INGOdbiorca = WypelnijComboBoxPoleWlasne(Me.cmb_INGOdbiorcaKh, LSPolaKhINGFaktoring, konf.VMoney2)

        If cmbM_INGCecha.Init(lk_INGCechaKh, True, "(dowolna)", True, "(brak)", False) Then
            ' Any stored value below -1 is passed as -1 when the menu is filled.
            cmbM_INGCecha.Dodaj(DTCecha, "ckh_id", "ckh_nazwa", If(konf.VMoney3 < -1, -1, konf.VMoney3), "")
        End If

        If cmbM_KamsoftDostawy.Init(lk_Kamsoft_KodySeriiTermin, False, "(dowolny)", False, "(brak)", False) Then
            cmbM_KamsoftDostawy.Dodaj("Raportuj kod serii/termin ważności jeśli możliwe - musi być jedna seriia/termin dla pozycji faktury (ZALECANE)." & NewLine(1) & _
                                      "Przy wielu seriach na pozycję nic nie raportuje", 1, True, Nothing, "")
            cmbM_KamsoftDostawy.Dodaj("NIE raportuj kod serii/termin ważności", 2, False, Nothing, "")
            cmbM_KamsoftDostawy.Dodaj("Raportuj wszystkie kod serii/termin w rozbiciu na dostawy (NIE ZALECANE)", 3, False, Nothing, "")
            ' The callback is registered before the stored option is restored below. FormInited is
            ' still False at that point, so restoring option 3 does not show the warning.
            cmbM_KamsoftDostawy.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf cmbM_KamsoftDostawy_ZmianaWyboru)
        End If

        ' Only ids 1 to 3 are restored. Any other stored value leaves the menu as Init and Dodaj
        ' set it.
        If konf.VMoney1 > 0 AndAlso konf.VMoney1 < 4 Then cmbM_KamsoftDostawy.WybierzOpcjeID(konf.VMoney1)

        katalog = GetRegDataS(LRegNameDir)
        ' With no directory saved in the registry, the user's desktop is proposed.
        If String.IsNullOrEmpty(katalog) Then
            katalog = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        End If
        tx_katalogExp.Text = katalog

        tx_IM_kod_dostawcy.Text = konf.VStr2
        tx_EDI_ILNSprzed.Text = konf.VStr3
        tx_INGEmail.Text = konf.VStr5
        ch_INGMnemonik.Checked = konf.VBool6
        'Przedstawiamy możliwe flagi i kategorie
        cmbD_Flaga.Add(Form1.DTFlagiFS, "flg_Id", "flg_Text", "")
        ' A negative stored id means marking is off. Otherwise the check box is ticked and that id
        ' is selected.
        If konf.VInt7 < 0 Then
            ch_oznaczFlaga.Checked = False
            cmbD_Flaga.Unselected()
        Else
            ch_oznaczFlaga.Checked = True
            cmbD_Flaga.SetSelectedID(konf.VInt7)
        End If

        cmbD_Kategoria.Add(Form1.DtKat, "kat_Id", "kat_Nazwa", "")
        If konf.VInt8 < 0 Then
            ch_oznaczKategoria.Checked = False
            cmbD_Kategoria.Unselected()
        Else
            ch_oznaczKategoria.Checked = True
            cmbD_Kategoria.SetSelectedID(konf.VInt8)
        End If


        ' A format box is ticked only when its bit is set in both the stored mask and
        ' Liczba_Stanowisk. For example, VInt9 = 5 with Liczba_Stanowisk = 4 ticks only Kamsoft.
        If (konf.VInt9 And 1) = 1 AndAlso (Liczba_Stanowisk And 1) = 1 Then ch_FormatIntermarche.Checked = True
        If (konf.VInt9 And 4) = 4 AndAlso (Liczba_Stanowisk And 4) = 4 Then ch_FormatKamsoft.Checked = True
        If (konf.VInt9 And 8) = 8 AndAlso (Liczba_Stanowisk And 8) = 8 Then ch_formatTarkus.Checked = True
        If (konf.VInt9 And 16) = 16 AndAlso (Liczba_Stanowisk And 16) = 16 Then ch_FormatINGFaktoring.Checked = True

        ' A nonzero result of And is taken as True, so each format check box is enabled and shown
        ' only when its bit is in Liczba_Stanowisk.
        If Liczba_Stanowisk And 1 Then
            ch_FormatIntermarche.Enabled = True
            ch_FormatIntermarche.Visible = True
        End If

        If Liczba_Stanowisk And 4 Then
            ch_FormatKamsoft.Enabled = True
            ch_FormatKamsoft.Visible = True
        End If

        If Liczba_Stanowisk And 8 Then
            ch_formatTarkus.Enabled = True
            ch_formatTarkus.Visible = True
        End If

        If Liczba_Stanowisk And 16 Then
            ch_FormatINGFaktoring.Enabled = True
            ch_FormatINGFaktoring.Visible = True
        End If

        cmbD_KamsoftTwKSZSA = WypelnijComboBoxPoleWlasne(Me.cmb_kam_poleTwKSZSA, LsPolaTKamsoftKSZSA, konf.VInt10)

        If opc_KamsoftBanki.Init(lk_Kamsoft_RachBank, "Wybierz banki", DTBanki, "rb_id", "opis", False, "", False, ToolTip1, False) Then

            opc_KamsoftBanki.ZaznaczID(konf.VStr4)
        End If

        'usuwamy zakładki dla nieaktywnych formatów
        If (RodzajEksportow.Find(Function(p) p.TypPola = 1)) Is Nothing Then
            HideTabPage(tb_intermarche)
            Me.ch_FormatIntermarche.Checked = False
        End If

        If (RodzajEksportow.Find(Function(p) p.TypPola = 2)) Is Nothing Then
            HideTabPage(tb_edixml)
        End If

        If (RodzajEksportow.Find(Function(p) p.TypPola = 4)) Is Nothing Then
            HideTabPage(Me.tb_kamsoft)
            Me.ch_FormatKamsoft.Checked = False
        End If

        If (RodzajEksportow.Find(Function(p) p.TypPola = 8)) Is Nothing Then

            Me.ch_formatTarkus.Checked = False
        End If

        If (RodzajEksportow.Find(Function(p) p.TypPola = 16)) Is Nothing Then
            HideTabPage(Me.tb_INGFaktoring)
            Me.ch_FormatINGFaktoring.Checked = False
        End If

        ' Set last, so later changes to the Kamsoft delivery menu show the warning.
        FormInited = True

    End Sub

    Private Sub HideTabPage(tp As TabPage)
        ' The Contains check means a page that is already removed is left alone.
        If Me.tbc.TabPages.Contains(tp) Then
            Me.tbc.TabPages.Remove(tp)
        End If
    End Sub
End Class
