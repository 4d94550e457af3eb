' Reads the flag definitions for a set of flag groups from the database, fills the flag combo menu
' with them and restores the previous selection where possible, then attaches the list refresh as
' the handler for selection changes. A second table of group-4 flags is loaded alongside. A helper
' also pads or cuts text to a fixed width.
Imports InsERT
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Data.SqlClient
Imports Wspolne_RALSAZA

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Zmienne"

#End Region

#Region "Flagi"

    Private Function ZaladujFlagi(LsGrupaFlag As List(Of Integer), Optional ByVal PoprzedniaFlaga As Integer = -100, Optional BezInit As Boolean = False) As Boolean
        Dim OK As Boolean = True

        ' With groups 3 and 5 the list becomes "-100000, 3, 5", and with no groups the IN clause
        ' still stays valid.
        sqlIdGrupyFlag = "-100000" ' żeby nic nie wylapalo
        For Each s As Integer In LsGrupaFlag
            sqlIdGrupyFlag &= ", " & s.ToString
        Next

        If OK Then OK = sql_Select(Myconn.SqlConn, True, DtFlagi, "SELECT flg_id, flg_IdGrupy, flg_Numer, flg_Text FROM dbo.fl__Flagi WHERE flg_IdGrupy In (" & sqlIdGrupyFlag & ") ORDER BY flg_IdGrupy, flg_Text", "Błąd odczytu flag", Nothing, 1500, Nothing)

        ' The group prefix is written into DtFlagi itself, and only when several groups share the
        ' combo.
        If OK AndAlso LsGrupaFlag.Count > 1 Then
            For Each w As DataRow In DtFlagi.Rows
                w("flg_Text") = "(" & FlagiMnem(w("flg_IdGrupy")) & ") " & w("flg_Text")
            Next
        End If

        'Flagi do FS. Ładujemy na wszelki wypadek, żeby móc wykorzystywać w ML do FS.
        If OK Then OK = sql_Select(Myconn.SqlConn, True, DTFlagiFS, "SELECT flg_Id, flg_Numer, flg_Text FROM dbo.fl__Flagi WHERE flg_IdGrupy=4 ORDER BY flg_Text")


        ' With BezInit set, items are appended to the combo's existing setup.
        If Not BezInit Then
            If OK Then OK = cmbM_Flaga.Init(lk_Flaga, True, "(dowolna)", True, "(brak)")
        End If

        If OK Then
            For Each w As DataRow In DtFlagi.Rows
                ' The image index comes from flg_Numer Mod 100, so 107 gives 7. Once OK is False,
                ' the remaining rows are skipped.
                If OK Then OK = cmbM_Flaga.Dodaj(w("flg_Text"), w("flg_id"), False, FlagaImage(w("flg_Numer") Mod 100))
            Next
        End If

        If OK Then
            ' If the previous flag id cannot be selected, the combo falls back to "(dowolna)".
            If PoprzedniaFlaga > ComboMenuBox.IdBrakWyboru Then
                OK = cmbM_Flaga.WybierzOpcjeID(PoprzedniaFlaga)
                If Not OK Then OK = cmbM_Flaga.WybierzDowolny()
            Else
                If OK Then OK = cmbM_Flaga.WybierzDowolny()
            End If
        End If

        If OK Then cmbM_Flaga.DodajUruchomienieProceduryPoZmianieWyboru(AddressOf lk_Odswiez_LinkClicked)


        Return OK
    End Function

#End Region

#Region "Funkcje pomocnicze"
    ''' <summary>
    ''' Trims, then cuts or right-pads with spaces to exactly length characters, e.g. (" ab ", 4)
    ''' gives "ab  " and ("abcdef", 3) gives "abc".
    ''' </summary>
    Public Function strFixLeng(txt As String, length As Integer) As String

        'metoda wycina okreslona ilosc znakow z tekstu (przycina tekst do zadanej dlugosci - length). Parametry przekazywane sa wartoscia
        Return Strings.Left(txt.Trim, length) & Space(length - Strings.Left(txt.Trim, length).Length)

    End Function

#End Region

End Class
