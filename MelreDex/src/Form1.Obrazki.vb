' Cuts bitmap strips embedded in the assembly into icon arrays, uses them to paint the flag,
' status and type columns of the dgv_dok grid, and saves the chosen period kind when the form
' closes. LoadImagesFlagaStatus loads flagi.bmp, sgt_dokTyp.bmp and sgt_dokStatus.bmp through
' BitmapFromResource and slices them into FlagaImage, dokTypImage and dokStatusImage.
' dgv_dok_CellFormatting reads those arrays on every formatting pass, mapping codes from hidden
' row cells to a tile index and a tooltip, so the arrays must be filled before the grid paints
' rows. Form1_Closed is independent and writes one value to the registry through SetRegData.
Imports System.IO
Imports System.Reflection

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs for every cell the grid formats, but changes only the flw, Status and Typ columns,
    ''' replacing e.Value with an icon and setting the cell tooltip. The codes come from other cells
    ''' of the same row (flg_Numer, flg_Text, flg_Komentarz, dok_Typ, dok_PodTyp, dok_Status,
    ''' dok_StatusEx), so those columns must exist in the grid.
    ''' </summary>
    Private Sub dgv_dok_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgv_dok.CellFormatting

        ' Tooltip text and tile index start empty and 0; any case below that matches nothing
        ' leaves them so, giving an empty tooltip.
        Dim wiersz_tekst As String = ""
        Dim NrObrazka As Integer = 0
        ' Cell values are Objects, assigned to these Integers by implicit conversion.
        Dim wstaw_typ, wstaw_podtyp, wstaw_status, wstaw_statusEx As Integer
        
        
        '    obsługa flag
        '    ------------
        If e.ColumnIndex = dgv_dok.Columns("flw").Index Then
            Dim wiersz As DataGridViewRow = dgv_dok.Rows(e.RowIndex)

            ' AndAlso stops before the late-bound numeric comparison when the cell holds DBNull,
            ' so the comparison only ever sees a value.
            If Not IsDBNull(wiersz.Cells("flg_Numer").Value) AndAlso wiersz.Cells("flg_Numer").Value > 0 Then
                ' The flag number is reduced Mod 100 to pick a tile, e.g. flg_Numer 105 gives
                ' FlagaImage(5), while 100 gives the white slot 0; numbers 5 and 105 therefore
                ' share one icon.
                e.Value = FlagaImage((dgv_dok.Rows(e.RowIndex).Cells("flg_Numer").Value) Mod 100)
                ' The flag's own text is the default tooltip; rows with no flag (DBNull or 0) keep
                ' the cell's value and get an empty tooltip.
                wiersz_tekst = wiersz.Cells("flg_Text").Value.ToString.Trim

                ' DBNull is excluded first and an empty comment is skipped, so flg_Text stays the
                ' tooltip in both cases.
                If Not IsDBNull(wiersz.Cells("flg_Komentarz").Value) AndAlso Not String.IsNullOrEmpty(wiersz.Cells("flg_Komentarz").Value) Then
                    wiersz_tekst = wiersz.Cells("flg_Komentarz").Value.ToString.Trim
                End If

            End If

            ' tekst w podpowiedzi do zawartości pomocniczej do kolumny
            wiersz.Cells(e.ColumnIndex).ToolTipText = wiersz_tekst

        End If
           
        '    obsługa statusów dokumentu
        '    --------------------------
        If DokStatusWidoczne Then
            ' The status and type columns are both handled only while DokStatusWidoczne is True;
            ' otherwise their cells show their bound values unchanged.
            If e.ColumnIndex = dgv_dok.Columns("Status").Index Then
                Dim wiersz As DataGridViewRow = dgv_dok.Rows(e.RowIndex)

                ' All three codes must be present, the type above 0 and both statuses
                ' non-negative; otherwise no icon is set and the tooltip is cleared.
                If Not IsDBNull(wiersz.Cells("dok_Typ").Value) AndAlso Not IsDBNull(wiersz.Cells("dok_Status").Value) AndAlso
                Not IsDBNull(wiersz.Cells("dok_StatusEx").Value) AndAlso
                wiersz.Cells("dok_Typ").Value > 0 AndAlso wiersz.Cells("dok_Status").Value >= 0 AndAlso wiersz.Cells("dok_StatusEx").Value >= 0 Then
                    wstaw_typ = wiersz.Cells("dok_Typ").Value
                    wstaw_status = wiersz.Cells("dok_Status").Value
                    wstaw_statusEx = wiersz.Cells("dok_StatusEx").Value

                    ' Types 15 and 16 derive the icon from the completion bits in dok_StatusEx;
                    ' every other type maps dok_Status directly to a tile.
                    Select Case wstaw_typ
                        Case 15, 16
                            Select Case wstaw_status
                                Case 2
                                    NrObrazka = 2 ' x - anulowane,
                                    wiersz_tekst = "A - dokument unieważniony"
                                Case Else
                                    ' The tests run in order and the first match wins: full
                                    ' completion (4) outranks the final advance invoice (16),
                                    ' which outranks the partial one (8), and 16 and 8 count only
                                    ' while bit 1 is clear. Example: StatusEx 17 = 16+1 fails 4,
                                    ' fails 16 because bit 1 is set, fails 8 and both bit-2 tests,
                                    ' then matches bit 1 and shows tile 6 "C". StatusEx 24 = 16+8
                                    ' shows tile 9 "K".
                                    NrObrazka = 0
                                    ' dokumenty WB 15 = FV, 16 = FS
                                    '2^0=1; 2^1=2; 2^2=4; 2^3=8; 2^4=16; 2^5=32; 2^6=64; 2^7=128
                                    'b4	4	Dokument został zrealizowany w całości - rozliczony
                                    'b3	8	Dokument został zrealizowany fakturą zaliczkową częściową
                                    'b4	16	Dokument został zrealizowany fakturą zaliczkową końcową
                                    'b1	1   Dokument jest w czesci zrealizowany przez MM dokumentami
                                    If (wstaw_statusEx And 4) = 4 Then 'b4
                                        NrObrazka = 7 ' zrealizowane w całości
                                        wiersz_tekst = "CA - zrealizowano całkowicie"
                                    ElseIf (wstaw_statusEx And 16) = 16 And Not (wstaw_statusEx And 1) = 1 Then 'b4
                                        NrObrazka = 9 ' zrealizowane fakturą końcową
                                        wiersz_tekst = "K - zrealizowane fakturą zaliczkową końcową"
                                    ElseIf (wstaw_statusEx And 8) = 8 And Not (wstaw_statusEx And 1) = 1 Then 'b3
                                        NrObrazka = 8 ' zrealizowane fakturą częściową
                                        wiersz_tekst = "Z - zrealizowane fakturą zaliczkową częściową"
                                    ElseIf ((wstaw_statusEx And 2) = 2) Or ((wstaw_statusEx And 3) = 3) Then 'b1
                                        ' Bit 2 shows the same full-completion icon and text as
                                        ' bit 4.
                                        NrObrazka = 7 ' zrealizowane w całości gdy cześciowa zrealizowana przez paragony
                                        wiersz_tekst = "CA - zrealizowano całkowicie"
                                    ElseIf (wstaw_statusEx And 1) = 1 Then 'b1
                                        NrObrazka = 6 ' w części zrealizowane
                                        wiersz_tekst = "C - zrealizowane częściowo"
                                    ElseIf wstaw_status = 8 Then ' on-line
                                        NrObrazka = 7 ' zrealizowane w całości gdy cześciowa zrealizowana przez paragony
                                        wiersz_tekst = "CA - zrealizowano całkowicie"
                                    End If
                            End Select
                        Case Else
                            ' Statuses 0, 2, 3 and 4 map to tiles 1 to 4; any status above 4
                            ' matches nothing and keeps the cell's value.
                            Select Case wstaw_status
                                Case 0
                                    NrObrazka = 1 '  C - nie przesyłać do MZ 
                                    wiersz_tekst = "C - nie wywołuje skutku magazynowego"
                                Case 1
                                    ' Status 1 leaves NrObrazka at 0, so the cell keeps its own value
                                    ' and gets an empty tooltip.
                                    NrObrazka = 0
                                Case 2
                                    NrObrazka = 2 ' x - anulowane
                                    wiersz_tekst = "A - dokument unieważniony"
                                Case 3
                                    NrObrazka = 3 ' o - odłożony skutek magazynowy 
                                    wiersz_tekst = "O - odłożony skutek magazynowy"
                                Case 4
                                    wiersz_tekst = "Z - wywołuje skutek magazynowy tylko na magazynie źródłowym"
                                    NrObrazka = 4 '  zrealizowane
                            End Select
                    End Select

                End If
                ' ewentualne obrócenie obrazka statusu
                If NrObrazka <> 0 Then
                    ' Tile 0 is never written here, so unmatched codes keep the cell's own value
                    ' instead of showing an icon.
                    e.Value = dokStatusImage(NrObrazka)
                End If

                ' tekst w podpowiedzi do zawartości pomocniczej do kolumny
                dgv_dok.Rows(e.RowIndex).Cells(e.ColumnIndex).ToolTipText = wiersz_tekst
            End If


            '    obsługa typ podtyp
            '    --------------------------
            If e.ColumnIndex = dgv_dok.Columns("Typ").Index Then
                Dim wiersz As DataGridViewRow = dgv_dok.Rows(e.RowIndex)

                ' Reset so a type/subtype pair with no case below falls to dokTypImage(0) with an
                ' empty tooltip.
                NrObrazka = 0

                ' As in the status column, the DBNull checks come first so the late-bound
                ' comparisons only see values.
                If Not IsDBNull(wiersz.Cells("dok_Typ").Value) AndAlso Not IsDBNull(wiersz.Cells("dok_PodTyp").Value) AndAlso
                wiersz.Cells("dok_Typ").Value > 0 AndAlso wiersz.Cells("dok_PodTyp").Value >= 0 Then
                    
                    wstaw_typ = wiersz.Cells("dok_Typ").Value
                    wstaw_podtyp = wiersz.Cells("dok_PodTyp").Value

                    ' Tile numbers are not unique per document kind: 2/2 and 1/2 both use tile 2,
                    ' 6/2 and 16/1 both use tile 10, and types 10 and 11 share tiles 20 to 22, so
                    ' these pairs differ only in their tooltip.
                    Select Case wstaw_typ
                        Case 2
                            Select Case wstaw_podtyp
                                Case 1
                                    wiersz_tekst = "faktura detaliczna (FSd)"
                                    NrObrazka = 1
                                Case 2
                                    wiersz_tekst = "faktura zbiorcza (FSz)"
                                    NrObrazka = 2
                                Case 3
                                    wiersz_tekst = "faktura zaliczkowa (FSzal)"
                                    NrObrazka = 3
                                Case 4
                                    wiersz_tekst = "faktura zaliczkowa częściowa (FSzc)"
                                    NrObrazka = 4
                                Case 5
                                    wiersz_tekst = "faktura zaliczkowa końcowa (FSzk)"
                                    NrObrazka = 5
                            End Select
                        Case 1
                            Select Case wstaw_podtyp
                                Case 1
                                    wiersz_tekst = "faktura RR (FZr)"
                                    NrObrazka = 6
                                Case 2
                                    wiersz_tekst = "faktura zbiorcza (FZz)"
                                    NrObrazka = 2
                            End Select
                        ' Types 3, 4, 7, 8 and 9 match here and do nothing, leaving tile 0 and an
                        ' empty tooltip.
                        Case 3, 4, 7, 8, 9 '  zamówienia i oferty  >>> przesyłane po normalnemy
                        Case 5
                            Select Case wstaw_podtyp
                                Case 1
                                    wiersz_tekst = "korekta faktury do nieistniejącego (KFZn)"
                                    NrObrazka = 8
                            End Select
                        Case 6
                            Select Case wstaw_podtyp
                                Case 1
                                    wiersz_tekst = "korekta faktury do nieistniejącego (KFSn)"
                                    NrObrazka = 9
                                Case 2
                                    wiersz_tekst = "korekta zaliczki (KFSzal)"
                                    NrObrazka = 10
                            End Select
                        Case 16  '    zamówienie odbiorcy
                            Select Case wstaw_podtyp
                                Case 1
                                    wiersz_tekst = "zamówienie zaliczkowe (ZKzal)"
                                    NrObrazka = 10
                            End Select
                        Case 21
                            Select Case wstaw_podtyp
                                Case 1
                                    wiersz_tekst = "paragon fiskalny (PAf)"
                                    NrObrazka = 16
                                Case 2
                                    wiersz_tekst = "paragon imienny (PAi)"
                                    NrObrazka = 17
                                Case 3
                                    wiersz_tekst = "paragon odebrany z kasy (PAk)"
                                    NrObrazka = 18
                            End Select
                        Case 10
                            Select Case wstaw_podtyp
                                Case 1
                                    wiersz_tekst = "przyjęcie zewnętrzne automatyczne (PZa)"
                                    NrObrazka = 20
                                Case 2
                                    wiersz_tekst = "przyjęcie zewnętrzne z VAT (PZv)"
                                    NrObrazka = 21
                                Case 3
                                    wiersz_tekst = "przyjęcie zewnętrzne PZk"
                                    NrObrazka = 22
                            End Select
                        Case 11
                            Select Case wstaw_podtyp
                                Case 1
                                    wiersz_tekst = "wydanie zewnętrzne automatyczne (WZa)"
                                    NrObrazka = 20
                                Case 2
                                    wiersz_tekst = "wydanie zewnętrzne z VAT (WZv)"
                                    NrObrazka = 21
                                Case 3
                                    wiersz_tekst = "wydanie zewnętrzne WZk"
                                    NrObrazka = 22
                            End Select
                    End Select


                End If
                
                ' obrócenie obrazka typu
                e.Value = dokTypImage(NrObrazka)

                ' tekst w podpowiedzi do zawartości pomocniczej do kolumny
                dgv_dok.Rows(e.RowIndex).Cells(e.ColumnIndex).ToolTipText = wiersz_tekst
            End If

        End If

    End Sub

    ''' <summary>
    ''' Stores the last chosen period kind in the registry under LRegNameOkres, writing -1 when
    ''' nothing is selected.
    ''' </summary>
    Private Sub Form1_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        Dim intWybranyOkres As Integer

        ' wstaw do rejestru  ostatnie opcje
        If CmbM_Okres.WybranyRodzajOkresu = enumWyborDatyOkresy.BrakWyboru Then
            intWybranyOkres = -1
        Else
            intWybranyOkres = CmbM_Okres.WybranyRodzajOkresu
        End If

        ' Periods whose dates the user picks are saved as the current month.
        If intWybranyOkres = enumWyborDatyOkresy.Zakres Or intWybranyOkres = enumWyborDatyOkresy.Miesiac Or intWybranyOkres = enumWyborDatyOkresy.Dzien Then
            intWybranyOkres = enumWyborDatyOkresy.BiezacyMiesiac
        End If
        
        SetRegData(LRegNameOkres, intWybranyOkres)

    End Sub
    
    ''' <summary>
    ''' Cuts three embedded strips into tile arrays: flags 20x15 pixels, types and statuses 15x15. A
    ''' missing resource is only reported through blad and the function still returns True; False
    ''' comes only when an exception reaches the Catch, and the loops need the arrays to have at
    ''' least 101, 25 and 11 slots.
    ''' </summary>
    Friend Function LoadImagesFlagaStatus() As Boolean

        Dim resultOK As Boolean = True

        Try

            Dim wstawImage As Bitmap = BitmapFromResource("flagi.bmp")

            If wstawImage IsNot Nothing Then

                ' Magenta pixels in the strip become transparent, so each copied tile shows the
                ' grid background wherever the strip was magenta.
                wstawImage.MakeTransparent(Color.Magenta)

                Dim moj_grafika As Graphics
                Dim tloGrafiki As Brush = New SolidBrush(Color.White)
                ' przypisanie obrazków do pólek kolumny flag
                FlagaImage(0) = New Bitmap(20, 15)
                moj_grafika = Graphics.FromImage(FlagaImage(0))
                moj_grafika.FillRectangle(tloGrafiki, 0, 0, 20, 15)
                moj_grafika.Dispose()
                For a As Integer = 1 To 100
                    FlagaImage(a) = New Bitmap(20, 15)
                    moj_grafika = Graphics.FromImage(FlagaImage(a))
                    ' Tile a is cut from x = a*20 of the strip, e.g. a=3 reads pixel columns 60 to
                    ' 79, so the strip's first 20 pixels never reach the flag array.
                    Dim RectImage As Rectangle = New Rectangle(a * 20, 0, 20, 15)
                    moj_grafika.DrawImage(wstawImage, 0, 0, RectImage, GraphicsUnit.Pixel)
                    moj_grafika.Dispose()
                Next
                tloGrafiki.Dispose()
                wstawImage.Dispose()

            Else
                blad("Błąd ładowania obrazków flagi.bmp")
            End If

            wstawImage = BitmapFromResource("sgt_dokTyp.bmp")
            If wstawImage IsNot Nothing Then

                wstawImage.MakeTransparent(Color.Magenta)

                Dim moj_grafika As Graphics
                Dim tloGrafiki As Brush = New SolidBrush(Color.White)
                dokTypImage(0) = New Bitmap(15, 15)
                moj_grafika = Graphics.FromImage(dokTypImage(0))
                moj_grafika.FillRectangle(tloGrafiki, 0, 0, 15, 15)
                moj_grafika.Dispose()
                ' The loop starts at 0, so the white slot-0 tile drawn just above is replaced by
                ' the strip's first tile; the Typ column shows that tile for unmatched type codes.
                For a As Integer = 0 To 24
                    dokTypImage(a) = New Bitmap(15, 15)
                    moj_grafika = Graphics.FromImage(dokTypImage(a))
                    Dim RectImage As Rectangle = New Rectangle(a * 15, 0, 15, 15)
                    moj_grafika.DrawImage(wstawImage, 0, 0, RectImage, GraphicsUnit.Pixel)
                    moj_grafika.Dispose()
                Next
                tloGrafiki.Dispose()
                wstawImage.Dispose()

            Else
                blad("Błąd ładowania obrazków sgt_dokTyp.bmp")
            End If

            wstawImage = BitmapFromResource("sgt_dokStatus.bmp")
            If wstawImage IsNot Nothing Then

                wstawImage.MakeTransparent(Color.Magenta)

                Dim moj_grafika As Graphics
                Dim tloGrafiki As Brush = New SolidBrush(Color.White)
                dokStatusImage(0) = New Bitmap(15, 15)
                moj_grafika = Graphics.FromImage(dokStatusImage(0))
                moj_grafika.FillRectangle(tloGrafiki, 0, 0, 15, 15)
                moj_grafika.Dispose()
                For a As Integer = 0 To 10
                    dokStatusImage(a) = New Bitmap(15, 15)
                    moj_grafika = Graphics.FromImage(dokStatusImage(a))
                    ' Tile a sits at x = a*15, e.g. status tile 7 (full completion) comes from
                    ' pixel columns 105 to 119; slot 0 is again overwritten, but the Status column
                    ' never displays it.
                    Dim RectImage As Rectangle = New Rectangle(a * 15, 0, 15, 15)
                    moj_grafika.DrawImage(wstawImage, 0, 0, RectImage, GraphicsUnit.Pixel)
                    moj_grafika.Dispose()
                Next
                tloGrafiki.Dispose()
                wstawImage.Dispose()

            Else
                blad("Błąd ładowania obrazków sgt_dokStatus.bmp")
            End If

        Catch ex As Exception
            ' An exception here skips any loads not yet reached, so later arrays may stay
            ' unfilled, and the function returns False.
            blad("Błąd ładowania obrazków statusów/flag", ex)
            resultOK = False
        End Try

        Return resultOK
    End Function

    ''' <summary>
    ''' Resolves a file embedded in this assembly, building the manifest name as the assembly name,
    ''' a dot and the file name, e.g. the assembly name followed by .flagi.bmp. Returns Nothing when
    ''' the resource is absent or cannot be decoded, so callers test for Nothing instead of
    ''' catching.
    ''' </summary>
    Private Function BitmapFromResource(ByVal nazwa As String) As Bitmap
        Dim bmp As Bitmap = Nothing
        nazwa = Assembly.GetExecutingAssembly().GetName().Name + "." + nazwa

        Try
            ' GetManifestResourceStream returns Nothing for an unknown name, which is checked here
            ' instead of raising.
            Dim strm As Stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(nazwa)
            If strm IsNot Nothing Then
                bmp = Bitmap.FromStream(strm)
            End If
        Catch ex As Exception
            bmp = Nothing
        End Try

        Return bmp
    End Function


End Class
