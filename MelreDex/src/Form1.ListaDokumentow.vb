' Rebuilds the document list in dgv_dok from the current filter controls. UstawDGV first checks
' whether the set of ticked document types differs from DokTypZaznacz and, if it does, reloads
' cmbM_Flaga with the flags of those types. It then builds a WHERE clause from the date range and
' the type, warehouse, flag, category, export, payer-feature and customer-group filters. That
' clause runs between sqlDok and sqlDokOrder into DtDok, and the grid is rebound and a fixed set
' of its columns is shown and formatted. PrgInit is both an entry guard and a busy flag: it is
' cleared for the reload and set again on both outcomes.
Imports Wspolne_RALSAZA

Partial Public Class Form1
    Inherits Form


    Private Sub UstawDGV()
        Dim WarunekSQL As String = ""
        Dim ZaznaczonyNr As Integer = -1
        Dim TypDokSQL As String = ""
        Dim CzyZmianaWyboruTyp As Boolean = False
        Dim istnieje As Boolean

        Dim LsIdFlagiOpcje As New List(Of Integer)
        ' Besides blocking calls before initialisation, this returns at once for any nested call
        ' made while PrgInit is cleared during the reload below.
        If PrgInit = False Then Exit Sub

        ' Read before cmbM_Flaga is cleared, so ZaladujFlagi can be given the flag that was
        ' selected before the reload.
        Dim PoprzedniaFlagaId As Integer = cmbM_Flaga.WybraneId

        ' Compares the selections as sets: previous {3,5} and now {5,3} have the same length and
        ' each new ID is found, so nothing changed. Previous {3,5} and now {3,7} fail on 7, which
        ' forces the flag reload.
        If DokTypZaznacz.Length <> opc_TypDok.ZaznaczoneID.Length Then
            CzyZmianaWyboruTyp = True
        Else
            For Each typ In opc_TypDok.ZaznaczoneID
                istnieje = False
                For Each t In DokTypZaznacz
                    If t = typ Then istnieje = True
                Next
                If istnieje = False Then
                    CzyZmianaWyboruTyp = True
                    Exit For
                End If
            Next
        End If

        If CzyZmianaWyboruTyp Then
            ' Called with Nothing before the combo is cleared and refilled by ZaladujFlagi.
            cmbM_Flaga.DodajUruchomienieProceduryPoZmianieWyboru(Nothing)
            cmbM_Flaga.Czysc()
            Application.DoEvents()

            Dim TabelaID As Integer()
            ' With the any-type option checked, flags are gathered from every type, not only the
            ' ticked ones.
            If opc_TypDok.IsDowolneChecked Then TabelaID = opc_TypDok.WszystkieID Else TabelaID = opc_TypDok.ZaznaczoneID
            For Each ID_Typ In TabelaID
                istnieje = False
                Dim WybranyTyp As StrDokTyp
                For Each WybranyTyp In LsDokTypWybr
                    ' A type ID counts as a match against either DokTyp or DokTypCombo of an
                    ' entry.
                    If WybranyTyp.DokTyp = ID_Typ Or WybranyTyp.DokTypCombo = ID_Typ Then
                        istnieje = True
                        Exit For
                    End If
                Next

                ' After Exit For, WybranyTyp still holds the matching entry. Its IdFlagi is added only
                ' once, so LsIdFlagiOpcje has no duplicates.
                If istnieje Then
                    istnieje = False
                    For Each id As Integer In LsIdFlagiOpcje
                        If id = WybranyTyp.IdFlagi Then
                            istnieje = True
                            Exit For
                        End If
                    Next
                    If istnieje = False Then LsIdFlagiOpcje.Add(WybranyTyp.IdFlagi)
                End If
            Next
            ' Receives the distinct flag IDs of the chosen types and the previous selection
            ' captured above.
            ZaladujFlagi(LsIdFlagiOpcje, PoprzedniaFlagaId, True)
        End If
        ' Stored on every call, not only after a change, so the next call compares against this
        ' selection.
        DokTypZaznacz = opc_TypDok.ZaznaczoneID

        If opc_TypDok.IsDowolneChecked Then
            TypDokSQL = opc_TypDok.WszystkieIdSQLStr
        Else
            TypDokSQL = opc_TypDok.ZaznaczoneIdSQLStr
        End If

        ' WarunekSQL starts with WHERE and sits between sqlDok and sqlDokOrder, so sqlDok must
        ' not contain a WHERE of its own. BETWEEN includes both DataOd and DataDo.
        WarunekSQL = "WHERE D.dok_DataWyst BETWEEN " & dt2str(CmbM_Okres.DataOd, Daty2StrEnum.Dt2StrSQLCast) _
                    & " AND " & dt2str(CmbM_Okres.DataDo, Daty2StrEnum.Dt2StrSQLCast)
        ' The IDs in TypDokSQL are compared with dbo.fnMAKE_DOKPARAM of type and subtype, so they
        ' must be in the form that function returns.
        WarunekSQL += " AND dbo.fnMAKE_DOKPARAM(D.dok_Typ, D.dok_Podtyp) IN (" & TypDokSQL & ")"

        ' ISNULL maps a document with no warehouse to 0.
        If CmbM_Mag.MagazynDowolny = False Then WarunekSQL += " AND ISNULL (D.dok_MagId,0)=" & CmbM_Mag.MagazynId.ToString
        ' flg_Numer has no table alias, so sqlDok must supply it. The no-flag option compares with
        ' 0, which ISNULL also gives to documents without a flag. Otherwise the selected flag ID
        ' is translated to its flg_Numer through DtFlagi.
        If cmbM_Flaga.WybranaOpcjaDowolny = False Then
            WarunekSQL += " AND ISNULL (flg_Numer,0)="
            If cmbM_Flaga.WybranaOpcjaBrak Then
                WarunekSQL += "0"
            Else
                For Each rowFlagi As DataRow In DtFlagi.Rows
                    If rowFlagi.Item("flg_id") = cmbM_Flaga.WybraneId Then
                        WarunekSQL += rowFlagi.Item("flg_Numer").ToString
                        Exit For
                    End If
                Next
            End If
        End If
        If cmbM_Kat.WybranaOpcjaDowolny = False Then
            ' The no-category option filters on 0, which ISNULL gives to documents with no
            ' category. Otherwise the selected category ID is used.
            WarunekSQL += " AND ISNULL (D.dok_KatId,0)=" & If(cmbM_Kat.WybranaOpcjaBrak, 0, cmbM_Kat.WybraneId).ToString
        End If

        If cmbM_Eksport.WybranaOpcjaDowolny = False Then
            ' WybraneId 1 keeps documents that have a matching row in dbo.ralsaza_LogWysylki with
            ' status 1. Any other ID keeps the documents that have no such row.
            WarunekSQL += " AND D.dok_ID " & If(cmbM_Eksport.WybraneId = 1, "", "NOT") & " IN (SELECT dml_DokId" &
                                " FROM dbo.ralsaza_LogWysylki WHERE dml_PrgId=47 AND dml_Status=1) " & NewLine(1)
        End If
        If cmbM_CechaKh.WybranaOpcjaDowolny = False Then
            ' A document with no payer becomes -1. It therefore passes the no-feature test and
            ' fails the chosen-feature test, as long as no ck_idKhnt equals -1.
            WarunekSQL += " AND ISNULL (D.dok_PlatnikId,-1) "
            If cmbM_CechaKh.WybranaOpcjaBrak Then
                WarunekSQL &= " NOT IN (SELECT ck_idKhnt FROM dbo.kh_CechaKh) " & NewLine(1)
            Else
                WarunekSQL &= " IN (SELECT ck_idKhnt FROM dbo.kh_CechaKh WHERE ck_IdCecha=" & cmbM_CechaKh.WybraneId.ToString & ") " & NewLine(1)
            End If
        End If
        If cmbM_GrupaKh.WybranaOpcjaDowolny = False Then
            ' Uses the KH alias, so sqlDok must join the customer table under that name.
            WarunekSQL &= " AND ISNULL (KH.kh_IdGrupa,0)=" & cmbM_GrupaKh.WybraneId.ToString & " " & NewLine(1)
        End If

        ' Cleared for the whole reload, so calls reaching the guard at the top return without
        ' doing anything.
        PrgInit = False

        ' The dok_id of the current row is kept only when the grid has a current cell and row, a
        ' selection and a non-null ID. Otherwise ZaznaczonyNr stays -1 and no row is reselected
        ' later.
        If dgv_dok.CurrentCellAddress.X >= 0 Then
            If dgv_dok.CurrentCellAddress.Y >= 0 Then
                If dgv_dok.CurrentRow IsNot Nothing Then
                    If dgv_dok.SelectedRows.Count > 0 Then
                        If IsDBNull(dgv_dok.CurrentRow.Cells("dok_id").Value) = False Then
                            ZaznaczonyNr = dgv_dok.CurrentRow.Cells("dok_id").Value
                        End If
                    End If
                End If
            End If
        End If

        ' The grid is unbound before DtDok loses its rows and columns. The columns are removed so
        ' the query rebuilds the table's schema.
        dgv_dok.DataSource = Nothing
        DtDok.Clear()
        DtDok.Rows.Clear()
        DtDok.Columns.Clear()
        Me.Cursor = Cursors.WaitCursor

        Application.DoEvents()

        ' The full statement is sqlDok, the WHERE clause and sqlDokOrder, each on its own line.
        If sql_Select(Myconn.SqlConn, True, DtDok, sqlDok & Environment.NewLine & WarunekSQL & Environment.NewLine & sqlDokOrder, "Błąd przygotowania tabeli dokumentów", Nothing, 1500, Nothing) Then
            dgv_dok.DataSource = DtDok
            lb_IloscDok.Text = "Ilość dokumentów: " & DtDok.Rows.Count.ToString("### ### ### ### ##0")

            ' Every column starts hidden and read-only, and only the names below are shown again.
            ' Each of those names must be among the query's columns.
            For Each column As DataColumn In DtDok.Columns
                dgv_dok.Columns.Item(column.ColumnName).Visible = False
                dgv_dok.Columns.Item(column.ColumnName).ReadOnly = True
            Next
            ' Columns set to AutoSizeMode None keep their fixed Width. The rest share the
            ' remaining space by FillWeight, so Nazwa at 150 gets nearly twice the width of Dokum
            ' at 80.
            dgv_dok.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            dgv_dok.Columns.Item("Zaznacz").Visible = True
            dgv_dok.Columns.Item("Zaznacz").HeaderText = "Wybierz"
            dgv_dok.Columns.Item("Zaznacz").DisplayIndex = 0
            dgv_dok.Columns.Item("Zaznacz").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            dgv_dok.Columns.Item("Zaznacz").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgv_dok.Columns.Item("Zaznacz").Resizable = DataGridViewTriState.NotSet
            dgv_dok.Columns.Item("Zaznacz").Width = 60
            ' Read-only too: the click and Space handlers tick the rows, an editable box would untick them.
            dgv_dok.Columns.Item("Zaznacz").ReadOnly = True

            ' The Status and Typ columns both follow DokStatusWidoczne.
            dgv_dok.Columns.Item("Status").Visible = DokStatusWidoczne
            dgv_dok.Columns.Item("Status").HeaderText = "S"
            dgv_dok.Columns.Item("Status").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            dgv_dok.Columns.Item("Status").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgv_dok.Columns.Item("Status").DefaultCellStyle.NullValue = Nothing
            dgv_dok.Columns.Item("Status").Resizable = DataGridViewTriState.NotSet
            dgv_dok.Columns.Item("Status").DisplayIndex = 1
            dgv_dok.Columns.Item("Status").Width = 30

            dgv_dok.Columns.Item("Typ").Visible = DokStatusWidoczne
            dgv_dok.Columns.Item("Typ").HeaderText = "Typ"
            dgv_dok.Columns.Item("Typ").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            dgv_dok.Columns.Item("Typ").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgv_dok.Columns.Item("Typ").DefaultCellStyle.NullValue = Nothing
            dgv_dok.Columns.Item("Typ").Resizable = DataGridViewTriState.NotSet
            dgv_dok.Columns.Item("Typ").DisplayIndex = 2
            dgv_dok.Columns.Item("Typ").Width = 30

            dgv_dok.Columns.Item("Data").Visible = True
            dgv_dok.Columns.Item("Data").HeaderText = "Data"
            dgv_dok.Columns.Item("Data").DisplayIndex = 3
            dgv_dok.Columns.Item("Data").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            dgv_dok.Columns.Item("Data").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgv_dok.Columns.Item("Data").Resizable = DataGridViewTriState.NotSet
            dgv_dok.Columns.Item("Data").Width = 75

            dgv_dok.Columns.Item("Dokum").Visible = True
            dgv_dok.Columns.Item("Dokum").HeaderText = "Dokumument"
            dgv_dok.Columns.Item("Dokum").FillWeight = 80
            dgv_dok.Columns.Item("Dokum").DisplayIndex = 4

            dgv_dok.Columns.Item("DokumOryg").Visible = DokNrOrygWidoczne
            dgv_dok.Columns.Item("DokumOryg").HeaderText = "Nr Oryg."
            dgv_dok.Columns.Item("DokumOryg").FillWeight = 80
            dgv_dok.Columns.Item("DokumOryg").DisplayIndex = 5

            dgv_dok.Columns.Item("Symbol").Visible = True
            dgv_dok.Columns.Item("Symbol").HeaderText = "Symbol"
            dgv_dok.Columns.Item("Symbol").FillWeight = 80
            dgv_dok.Columns.Item("Symbol").DisplayIndex = 6

            dgv_dok.Columns.Item("Nazwa").Visible = True
            dgv_dok.Columns.Item("Nazwa").HeaderText = "Nazwa"
            dgv_dok.Columns.Item("Nazwa").FillWeight = 150
            dgv_dok.Columns.Item("Nazwa").DisplayIndex = 7

            dgv_dok.Columns.Item("WartN").Visible = True
            dgv_dok.Columns.Item("WartN").HeaderText = "Wart. Netto"
            dgv_dok.Columns.Item("WartN").DisplayIndex = 8
            dgv_dok.Columns.Item("WartN").DefaultCellStyle.Format = "###,###,###,##0.00"
            dgv_dok.Columns.Item("WartN").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            dgv_dok.Columns.Item("WartN").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            dgv_dok.Columns.Item("WartN").Resizable = DataGridViewTriState.NotSet
            dgv_dok.Columns.Item("WartN").Width = 100

            dgv_dok.Columns.Item("WartB").Visible = True
            dgv_dok.Columns.Item("WartB").HeaderText = "Wart. Brutto"
            dgv_dok.Columns.Item("WartB").DisplayIndex = 9
            dgv_dok.Columns.Item("WartB").DefaultCellStyle.Format = "###,###,###,##0.00"
            dgv_dok.Columns.Item("WartB").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            dgv_dok.Columns.Item("WartB").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            dgv_dok.Columns.Item("WartB").Resizable = DataGridViewTriState.NotSet
            dgv_dok.Columns.Item("WartB").Width = 100

            dgv_dok.Columns.Item("Waluta").DisplayIndex = 10
            dgv_dok.Columns.Item("Waluta").Visible = True
            dgv_dok.Columns.Item("Waluta").HeaderText = "Waluta"
            dgv_dok.Columns.Item("Waluta").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            dgv_dok.Columns.Item("Waluta").Resizable = DataGridViewTriState.NotSet
            dgv_dok.Columns.Item("Waluta").Width = 45
            dgv_dok.Columns.Item("Waluta").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

            dgv_dok.Columns.Item("kat_Nazwa").Visible = DokKategoriaWidoczne
            dgv_dok.Columns.Item("kat_Nazwa").HeaderText = "Kategoria"
            dgv_dok.Columns.Item("kat_Nazwa").FillWeight = 60
            dgv_dok.Columns.Item("kat_Nazwa").DisplayIndex = 11

            dgv_dok.Columns.Item("dok_Uwagi").Visible = DokUwagiWidoczne
            dgv_dok.Columns.Item("dok_Uwagi").HeaderText = "Uwagi"
            dgv_dok.Columns.Item("dok_Uwagi").FillWeight = 70
            dgv_dok.Columns.Item("dok_Uwagi").DisplayIndex = 12

            dgv_dok.Columns.Item("flw").Visible = DokFlagiWidoczne
            dgv_dok.Columns.Item("flw").HeaderText = "FW"
            dgv_dok.Columns.Item("flw").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            dgv_dok.Columns.Item("flw").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgv_dok.Columns.Item("flw").DefaultCellStyle.NullValue = Nothing
            dgv_dok.Columns.Item("flw").Resizable = DataGridViewTriState.NotSet
            dgv_dok.Columns.Item("flw").DisplayIndex = 13
            dgv_dok.Columns.Item("flw").Width = 30

            ' Restored before the F8 handler runs and the row is reselected, so code guarded by
            ' PrgInit works again from here.
            PrgInit = True

            ' When the F8 panel is open, its OK handler is applied again to the freshly loaded
            ' rows.
            If PanelF8.Visible = True Then bt_F8_OK_Click(Nothing, Nothing)

            ' The remembered document is found again by dok_id, and the visible Data cell becomes
            ' current. A hidden cell cannot be made current in a DataGridView.
            If ZaznaczonyNr > 0 Then
                For Each row As DataGridViewRow In dgv_dok.Rows
                    If row.Cells("dok_id").Value = ZaznaczonyNr Then
                        dgv_dok.CurrentCell = row.Cells("Data")
                        Exit For
                    End If
                Next
            End If
            dgv_dok.Focus()
        Else
            ' On a failed query the flag is still restored, but the grid stays unbound and DtDok
            ' stays empty.
            PrgInit = True
        End If
        ' Reached on both paths, so the wait cursor set before the query is always reset.
        Me.Cursor = Cursors.Default
        Application.DoEvents()
    End Sub

End Class
