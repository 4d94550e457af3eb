''' <summary>
''' Wybór numeru flagi przy zakładaniu flagi "Wyeksportowany dokument" (fm_konfiguracja). Wywołujący
''' podstawia do dgv.DataSource tabelę z kolumnami ID (numer flagi) i FLW (pusta kolumna obrazka);
''' w kolumnie FLW pokazywany jest obrazek flagi o danym numerze.
''' </summary>
Public Class fm_WybierzFlage

    ''' <summary>Wybrany numer flagi (kolumna ID), -1 gdy okno zamknięto bez wyboru</summary>
    Public WybranaFlagaId As Integer = -1

    ''' <summary>Obrazki flag okna głównego (Form1.LoadImagesFlagaStatus); indeks = numer flagi mod 100</summary>
    Private FlagaImage() As Bitmap
    ''' <summary>Pusty (przezroczysty) obrazek, gdy obrazka flagi nie ma</summary>
    Private Shared ReadOnly PustyObrazek As New Bitmap(1, 1)

    Private Sub fm_WybierzFlage_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FlagaImage = Application.OpenForms.OfType(Of Form1)().First().FlagaImage
        UzupelnijKolumny()
        UstawKolumny()
    End Sub

    Private Sub dgv_DataSourceChanged(sender As Object, e As EventArgs) Handles dgv.DataSourceChanged
        UzupelnijKolumny()
        UstawKolumny()
    End Sub

    ''' <summary>
    ''' Dodaje kolumnę obrazka dla kolumny FLW (Byte[]), gdy siatka jej nie utworzyła sama (Mono
    ''' pomija kolumny Byte[]). W .NET kolumna już jest i nic się nie zmienia.
    ''' </summary>
    Private Sub UzupelnijKolumny()
        Dim dt As DataTable = TryCast(dgv.DataSource, DataTable)
        If dt Is Nothing OrElse Not dgv.AutoGenerateColumns OrElse dgv.Columns.Count = 0 Then Exit Sub
        For Each kolumnaDanych As DataColumn In dt.Columns
            If kolumnaDanych.DataType Is GetType(Byte()) AndAlso Kolumna(kolumnaDanych.ColumnName) Is Nothing Then
                Dim nowa As New DataGridViewImageColumn()
                nowa.Name = kolumnaDanych.ColumnName
                nowa.DataPropertyName = kolumnaDanych.ColumnName
                dgv.Columns.Add(nowa)
            End If
        Next
    End Sub

    Private Sub dgv_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgv.DataBindingComplete
        UstawKolumny()
    End Sub

    ''' <summary>
    ''' Kolumny powstają z tabeli (AutoGenerateColumns), więc nagłówki i szerokości ustawia się po
    ''' powiązaniu danych. Nazwy kolumn porównywane są bez względu na wielkość liter.
    ''' </summary>
    Private Sub UstawKolumny()
        Dim kolId As DataGridViewColumn = Kolumna("ID")
        Dim kolFlw As DataGridViewColumn = Kolumna("FLW")
        If kolId IsNot Nothing Then
            kolId.HeaderText = "Numer flagi"
            kolId.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If
        If kolFlw IsNot Nothing Then
            kolFlw.HeaderText = "Flaga"
            kolFlw.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            kolFlw.DefaultCellStyle.NullValue = Nothing
        End If
    End Sub

    Private Function Kolumna(ByVal nazwa As String) As DataGridViewColumn
        For Each kol As DataGridViewColumn In dgv.Columns
            If String.Equals(kol.DataPropertyName, nazwa, StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(kol.Name, nazwa, StringComparison.OrdinalIgnoreCase) Then
                Return kol
            End If
        Next
        Return Nothing
    End Function

    Private Sub dgv_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgv.CellFormatting
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
        Dim kolFlw As DataGridViewColumn = Kolumna("FLW")
        Dim kolId As DataGridViewColumn = Kolumna("ID")
        If kolFlw Is Nothing OrElse kolId Is Nothing OrElse e.ColumnIndex <> kolFlw.Index Then Exit Sub

        Dim wartoscId As Object = dgv.Rows(e.RowIndex).Cells(kolId.Index).Value
        Dim obrazek As Bitmap = Nothing
        ' Numery flag powtarzają obrazki co 100, jak w kolumnie flag okna głównego.
        If wartoscId IsNot Nothing AndAlso Not IsDBNull(wartoscId) Then obrazek = FlagaImage(CInt(wartoscId) Mod 100)
        ' Bez obrazka komórka zostaje pusta (Mono dla Nothing/DBNull rysuje znak braku obrazka).
        e.Value = If(obrazek, PustyObrazek)
        e.FormattingApplied = True
    End Sub

    ''' <summary>Przyjmuje numer z bieżącego wiersza i zamyka okno z wynikiem OK</summary>
    Private Sub WybierzBiezacy()
        Dim kolId As DataGridViewColumn = Kolumna("ID")
        If kolId Is Nothing OrElse dgv.CurrentRow Is Nothing Then Exit Sub
        Dim wartoscId As Object = dgv.CurrentRow.Cells(kolId.Index).Value
        If wartoscId Is Nothing OrElse IsDBNull(wartoscId) Then Exit Sub

        WybranaFlagaId = CInt(wartoscId)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub bt_OK_Click(sender As Object, e As EventArgs) Handles bt_OK.Click
        WybierzBiezacy()
    End Sub

    Private Sub dgv_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgv.CellDoubleClick
        If e.RowIndex >= 0 Then WybierzBiezacy()
    End Sub

    Private Sub bt_Anuluj_Click(sender As Object, e As EventArgs) Handles bt_Anuluj.Click
        WybranaFlagaId = -1
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

End Class
