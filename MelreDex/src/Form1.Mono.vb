Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Uzupełnia kolumny siatki, których DataGridView nie utworzył sam z tabeli DtDok. Mono nie
    ''' tworzy kolumn dla kolumn typu Byte[] (Status, Typ, flw z CAST (null as image)); bez nich
    ''' UstawDGV i CellFormatting nie znajdują kolumn po nazwie. W .NET niczego nie brakuje i
    ''' procedura nic nie zmienia.
    ''' </summary>
    Private Sub dgv_dok_DataSourceChanged(sender As Object, e As EventArgs) Handles dgv_dok.DataSourceChanged
        ' Bez źródła danych znikają kolumny utworzone z tabeli, więc i dodane tu kolumny obrazków; inaczej
        ' po ponownym powiązaniu stałyby przed pozostałymi (Zaznacz nie byłaby już kolumną 0).
        If dgv_dok.DataSource Is Nothing Then
            For i As Integer = dgv_dok.Columns.Count - 1 To 0 Step -1
                If TypeOf dgv_dok.Columns(i) Is DataGridViewImageColumn Then dgv_dok.Columns.RemoveAt(i)
            Next
        End If
        Dim dt As DataTable = TryCast(dgv_dok.DataSource, DataTable)
        If dt Is Nothing OrElse Not dgv_dok.AutoGenerateColumns Then Exit Sub

        For Each kolumna As DataColumn In dt.Columns
            If Not dgv_dok.Columns.Contains(kolumna.ColumnName) Then
                Dim nowa As DataGridViewColumn
                If kolumna.DataType Is GetType(Byte()) Then
                    nowa = New DataGridViewImageColumn()
                Else
                    nowa = New DataGridViewTextBoxColumn()
                End If
                nowa.Name = kolumna.ColumnName
                nowa.DataPropertyName = kolumna.ColumnName
                nowa.HeaderText = kolumna.ColumnName
                ' Na miejscu kolumny w tabeli, aby kolejność kolumn była taka jak w .NET.
                dgv_dok.Columns.Insert(Math.Min(kolumna.Ordinal, dgv_dok.Columns.Count), nowa)
            End If
        Next
    End Sub

    ''' <summary>Pusty (przezroczysty) obrazek komórek bez flagi lub statusu</summary>
    Private Shared ReadOnly PustyObrazek As New Bitmap(1, 1)

    ''' <summary>
    ''' Komórka obrazka z wartością DBNull (brak flagi, statusu) ma być pusta. CellFormatting z
    ''' Form1.Obrazki.vb zostawia wtedy DBNull, a Mono próbuje zamienić DBNull na obrazek i zgłasza wyjątek
    ''' przy rysowaniu (a dla Nothing rysuje znak braku obrazka); tu DBNull zamieniane jest na pusty
    ''' przezroczysty obrazek, a gotowy obrazek oznaczany jako sformatowany. Kolejność obu procedur
    ''' CellFormatting nie ma znaczenia: Form1.Obrazki.vb wpisuje obrazek niezależnie od zastanej wartości.
    ''' </summary>
    Private Sub dgv_dok_CellFormattingPusteObrazki(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgv_dok.CellFormatting
        If e.ColumnIndex < 0 OrElse e.RowIndex < 0 Then Exit Sub
        If Not TypeOf dgv_dok.Columns(e.ColumnIndex) Is DataGridViewImageColumn Then Exit Sub
        If e.Value Is Nothing OrElse IsDBNull(e.Value) Then
            e.Value = PustyObrazek
            e.FormattingApplied = True
        ElseIf TypeOf e.Value Is Image Then
            e.FormattingApplied = True
        End If
    End Sub

End Class
