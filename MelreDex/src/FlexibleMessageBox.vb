Imports System.Text.RegularExpressions

Namespace JR.Utils.GUI.Forms

    ''' <summary>
    ''' Okno komunikatu o zmiennym rozmiarze dla dłuższych tekstów. Tekst może zawierać znaczniki:
    ''' &lt;c&gt; - wyśrodkowanie kolejnych akapitów, &lt;d&gt; - powrót do wyrównania do lewej,
    ''' &lt;b&gt;...&lt;/b&gt; - pogrubienie, &lt;cr&gt; - nowa linia. Znaczniki nie są wyświetlane.
    ''' </summary>
    Public NotInheritable Class FlexibleMessageBox

        ''' <summary>Znaczniki rozpoznawane w tekście (wielkość liter bez znaczenia)</summary>
        Private Shared ReadOnly ZnacznikiRegex As New Regex("<c>|<d>|<b>|</b>|<cr>", RegexOptions.IgnoreCase)

        ''' <summary>
        ''' The constructor is private, so the class is used only through its shared members and
        ''' never instantiated.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Pokazuje komunikat i czeka na wybór przycisku.
        ''' </summary>
        ''' <param name="text">treść ze znacznikami &lt;c&gt; &lt;b&gt; &lt;/b&gt; &lt;cr&gt; &lt;d&gt;</param>
        ''' <param name="caption">tytuł okna</param>
        ''' <param name="buttons">przyciski</param>
        ''' <param name="icon">ikona</param>
        ''' <returns>wynik wybranego przycisku; zamknięcie okna krzyżykiem daje Cancel</returns>
        Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
            ' Using disposes the dialog once ShowDialog returns, including on the early Return
            ' inside the block; the result is already read by then.
            Using fm As New FlexibleMessageBoxForm(text, caption, buttons, icon)
                ' Form.ActiveForm is Nothing when no form of this application is active, and then
                ' the dialog is shown without an owner.
                Dim wlasciciel As Form = Form.ActiveForm
                If wlasciciel IsNot Nothing Then
                    Return fm.ShowDialog(wlasciciel)
                End If
                Return fm.ShowDialog()
            End Using
        End Function

        ''' <summary>
        ''' Wpisuje tekst do pola, zamieniając znaczniki na formatowanie. Wyrównanie (&lt;c&gt; /
        ''' &lt;d&gt;) obowiązuje od akapitu, w którym stoi znacznik, do następnej zmiany.
        ''' </summary>
        ''' <remarks>
        ''' Najpierw wpisywany jest cały tekst bez znaczników, potem formatowane są zakresy. Dopisywanie
        ''' fragmentów z różnymi czcionkami Mono rysuje błędnie; formatowanie zakresów działa tak samo
        ''' w .NET i w Mono.
        ''' </remarks>
        Friend Shared Sub WypelnijTekst(ByVal rtb As RichTextBox, ByVal tekst As String)
            ' czysty collects the text with the tags stripped. The offsets stored in pogrubione
            ' and akapity are positions in this string, and it later becomes the control's text
            ' unchanged.
            Dim czysty As New System.Text.StringBuilder
            Dim pogrubione As New List(Of KeyValuePair(Of Integer, Integer)) ' początek, długość
            Dim akapity As New List(Of KeyValuePair(Of Integer, HorizontalAlignment)) ' początek akapitu, wyrównanie
            ' A value of -1 means no <b> is open. A second <b> before </b> does not move the
            ' start, so bold never nests.
            Dim pogrubienieOd As Integer = -1
            Dim wyrownanie As HorizontalAlignment = HorizontalAlignment.Left
            Dim poz As Integer = 0

            ' Znaki nowej linii w samym tekście są tym samym co <cr>.
            tekst = tekst.Replace(vbCrLf, "<cr>").Replace(vbCr, "<cr>").Replace(vbLf, "<cr>")
            ' The first paragraph starts at 0 and is left-aligned; a <c> before any <cr>
            ' overwrites this entry. Example: "a<b>x</b><cr><c>y" gives the text "ax" + LF + "y",
            ' the bold range (1,1) and the paragraphs (0,Left) and (3,Center).
            akapity.Add(New KeyValuePair(Of Integer, HorizontalAlignment)(0, wyrownanie))

            For Each m As Match In ZnacznikiRegex.Matches(tekst)
                ' poz is the end of the previous tag, so this copies the plain text between two
                ' tags.
                czysty.Append(tekst, poz, m.Index - poz)
                Select Case m.Value.ToLowerInvariant()
                    Case "<c>", "<d>"
                        ' The new alignment also carries into later paragraphs, because every <cr>
                        ' records the current wyrownanie.
                        wyrownanie = If(m.Value.ToLowerInvariant() = "<c>", HorizontalAlignment.Center, HorizontalAlignment.Left)
                        ' Zmiana wyrównania dotyczy bieżącego akapitu (ostatniego na liście).
                        akapity(akapity.Count - 1) = New KeyValuePair(Of Integer, HorizontalAlignment)(akapity(akapity.Count - 1).Key, wyrownanie)
                    Case "<b>"
                        If pogrubienieOd < 0 Then pogrubienieOd = czysty.Length
                    Case "</b>"
                        ' Empty pairs such as <b></b> add no range, and a </b> with no open <b> is
                        ' ignored.
                        If pogrubienieOd >= 0 AndAlso czysty.Length > pogrubienieOd Then pogrubione.Add(New KeyValuePair(Of Integer, Integer)(pogrubienieOd, czysty.Length - pogrubienieOd))
                        pogrubienieOd = -1
                    Case "<cr>"
                        czysty.Append(vbLf)
                        ' The line break is a single vbLf character, and the next paragraph starts
                        ' right after it.
                        akapity.Add(New KeyValuePair(Of Integer, HorizontalAlignment)(czysty.Length, wyrownanie))
                End Select
                poz = m.Index + m.Length
            Next
            ' This copies the tail after the last tag, or the whole text when there are no tags.
            czysty.Append(tekst, poz, tekst.Length - poz)
            ' Niezamknięte <b> pogrubia tekst do końca.
            If pogrubienieOd >= 0 AndAlso czysty.Length > pogrubienieOd Then pogrubione.Add(New KeyValuePair(Of Integer, Integer)(pogrubienieOd, czysty.Length - pogrubienieOd))

            rtb.Text = czysty.ToString()
            ' The bold font is derived from the control's current font, so only the style changes.
            Dim czcionkaB As New Font(rtb.Font, FontStyle.Bold)
            For Each zakres In pogrubione
                rtb.Select(zakres.Key, zakres.Value)
                rtb.SelectionFont = czcionkaB
            Next
            For i As Integer = 0 To akapity.Count - 1
                ' A paragraph ends one character before the next one starts, which leaves the LF
                ' out; the last paragraph runs to the end of the text. In the example above this
                ' selects (0,2) and then (3,1).
                Dim koniec As Integer = If(i < akapity.Count - 1, akapity(i + 1).Key - 1, rtb.TextLength)
                ' Two <cr> in a row make a zero-length paragraph. Math.Max keeps the length at 0
                ' instead of -1, and the alignment is still applied at that position.
                rtb.Select(akapity(i).Key, Math.Max(0, koniec - akapity(i).Key))
                rtb.SelectionAlignment = akapity(i).Value
            Next
            ' Collapsing the selection to the start leaves no text highlighted when the dialog
            ' opens.
            rtb.Select(0, 0)
        End Sub

        ''' <summary>Okno komunikatu: ikona, tekst w RichTextBox i przyciski</summary>
        Private Class FlexibleMessageBoxForm
            Inherits System.Windows.Forms.Form

            Private rtb_Tekst As RichTextBox
            Private pic_Ikona As PictureBox
            Private pn_Przyciski As FlowLayoutPanel

            Friend Sub New(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon)
                InitializeComponent()
                ' A Nothing caption gives an empty title.
                Me.Text = If(caption, "")

                ' Icon values that are not mapped hide the picture, and the text keeps its
                ' designer position.
                Dim ikona As Icon = IkonaKomunikatu(icon)
                If ikona Is Nothing Then
                    pic_Ikona.Visible = False
                Else
                    pic_Ikona.Image = ikona.ToBitmap()
                End If

                ' Uchwyt pola powstaje przed formatowaniem: pogrubienia nadane wcześniej Mono gubi.
                Dim uchwyt As IntPtr = rtb_Tekst.Handle
                ' A Nothing text is treated as empty.
                WypelnijTekst(rtb_Tekst, If(text, ""))
                DodajPrzyciski(buttons)
                ' This must run after WypelnijTekst, because it measures the lines already in
                ' rtb_Tekst.
                UstawRozmiar()
            End Sub

            Private Sub InitializeComponent()
                Me.rtb_Tekst = New System.Windows.Forms.RichTextBox()
                Me.pic_Ikona = New System.Windows.Forms.PictureBox()
                Me.pn_Przyciski = New System.Windows.Forms.FlowLayoutPanel()
                CType(Me.pic_Ikona, System.ComponentModel.ISupportInitialize).BeginInit()
                Me.SuspendLayout()
                '
                'rtb_Tekst
                '
                Me.rtb_Tekst.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
                Me.rtb_Tekst.BackColor = System.Drawing.SystemColors.Window
                Me.rtb_Tekst.BorderStyle = System.Windows.Forms.BorderStyle.None
                Me.rtb_Tekst.DetectUrls = False
                Me.rtb_Tekst.Location = New System.Drawing.Point(58, 12)
                Me.rtb_Tekst.Name = "rtb_Tekst"
                Me.rtb_Tekst.ReadOnly = True
                Me.rtb_Tekst.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
                Me.rtb_Tekst.Size = New System.Drawing.Size(414, 94)
                Me.rtb_Tekst.TabIndex = 1
                Me.rtb_Tekst.TabStop = False
                '
                'pic_Ikona
                '
                Me.pic_Ikona.Location = New System.Drawing.Point(12, 12)
                Me.pic_Ikona.Name = "pic_Ikona"
                Me.pic_Ikona.Size = New System.Drawing.Size(32, 32)
                Me.pic_Ikona.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
                Me.pic_Ikona.TabIndex = 2
                Me.pic_Ikona.TabStop = False
                '
                'pn_Przyciski
                '
                Me.pn_Przyciski.Dock = System.Windows.Forms.DockStyle.Bottom
                Me.pn_Przyciski.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
                Me.pn_Przyciski.Location = New System.Drawing.Point(0, 112)
                Me.pn_Przyciski.Name = "pn_Przyciski"
                Me.pn_Przyciski.Padding = New System.Windows.Forms.Padding(6)
                Me.pn_Przyciski.Size = New System.Drawing.Size(484, 44)
                Me.pn_Przyciski.TabIndex = 0
                '
                'FlexibleMessageBoxForm
                '
                Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
                Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
                Me.BackColor = System.Drawing.SystemColors.Window
                Me.ClientSize = New System.Drawing.Size(484, 156)
                Me.Controls.Add(Me.rtb_Tekst)
                Me.Controls.Add(Me.pic_Ikona)
                Me.Controls.Add(Me.pn_Przyciski)
                Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
                Me.MaximizeBox = False
                Me.MinimizeBox = False
                Me.MinimumSize = New System.Drawing.Size(260, 140)
                Me.Name = "FlexibleMessageBoxForm"
                Me.ShowIcon = False
                Me.ShowInTaskbar = False
                Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
                CType(Me.pic_Ikona, System.ComponentModel.ISupportInitialize).EndInit()
                Me.ResumeLayout(False)
            End Sub

            ''' <summary>
            ''' MessageBoxIcon aliases share values (Asterisk with Information, Exclamation with
            ''' Warning, Hand and Stop with Error), so they map here too; None and any other value
            ''' give Nothing.
            ''' </summary>
            Private Shared Function IkonaKomunikatu(ByVal icon As MessageBoxIcon) As Icon
                Select Case icon
                    Case MessageBoxIcon.Information
                        Return SystemIcons.Information
                    Case MessageBoxIcon.Warning
                        Return SystemIcons.Warning
                    Case MessageBoxIcon.Error
                        Return SystemIcons.Error
                    Case MessageBoxIcon.Question
                        Return SystemIcons.Question
                End Select
                Return Nothing
            End Function

            Private Sub DodajPrzyciski(ByVal buttons As MessageBoxButtons)
                ' The list is in left-to-right display order, and its first entry becomes the
                ' default button.
                Dim lista As New List(Of KeyValuePair(Of String, DialogResult))
                Select Case buttons
                    Case MessageBoxButtons.OKCancel
                        lista.Add(New KeyValuePair(Of String, DialogResult)("OK", System.Windows.Forms.DialogResult.OK))
                        lista.Add(New KeyValuePair(Of String, DialogResult)("Anuluj", System.Windows.Forms.DialogResult.Cancel))
                    Case MessageBoxButtons.AbortRetryIgnore
                        lista.Add(New KeyValuePair(Of String, DialogResult)("&Przerwij", System.Windows.Forms.DialogResult.Abort))
                        lista.Add(New KeyValuePair(Of String, DialogResult)("P&onów", System.Windows.Forms.DialogResult.Retry))
                        lista.Add(New KeyValuePair(Of String, DialogResult)("&Ignoruj", System.Windows.Forms.DialogResult.Ignore))
                    Case MessageBoxButtons.YesNoCancel
                        lista.Add(New KeyValuePair(Of String, DialogResult)("&Tak", System.Windows.Forms.DialogResult.Yes))
                        lista.Add(New KeyValuePair(Of String, DialogResult)("&Nie", System.Windows.Forms.DialogResult.No))
                        lista.Add(New KeyValuePair(Of String, DialogResult)("Anuluj", System.Windows.Forms.DialogResult.Cancel))
                    Case MessageBoxButtons.YesNo
                        lista.Add(New KeyValuePair(Of String, DialogResult)("&Tak", System.Windows.Forms.DialogResult.Yes))
                        lista.Add(New KeyValuePair(Of String, DialogResult)("&Nie", System.Windows.Forms.DialogResult.No))
                    Case MessageBoxButtons.RetryCancel
                        lista.Add(New KeyValuePair(Of String, DialogResult)("P&onów", System.Windows.Forms.DialogResult.Retry))
                        lista.Add(New KeyValuePair(Of String, DialogResult)("Anuluj", System.Windows.Forms.DialogResult.Cancel))
                    ' This branch covers MessageBoxButtons.OK and any value not listed above.
                    Case Else
                        lista.Add(New KeyValuePair(Of String, DialogResult)("OK", System.Windows.Forms.DialogResult.OK))
                End Select

                ' Panel układa od prawej, więc przyciski dodaje się od ostatniego.
                For i As Integer = lista.Count - 1 To 0 Step -1
                    Dim bt As New Button
                    bt.Text = lista(i).Key
                    bt.DialogResult = lista(i).Value
                    bt.Size = New Size(88, 26)
                    ' TabIndex follows the list position, so the tab order runs left to right even
                    ' though the buttons are added in reverse.
                    bt.TabIndex = i
                    pn_Przyciski.Controls.Add(bt)
                    ' Enter presses the first button in the list.
                    If i = 0 Then Me.AcceptButton = bt
                    ' Escape maps to the Cancel button, or to the only button when there is one.
                    ' YesNo and AbortRetryIgnore get no CancelButton.
                    If lista(i).Value = System.Windows.Forms.DialogResult.Cancel OrElse (lista.Count = 1) Then Me.CancelButton = bt
                Next
            End Sub

            ''' <summary>
            ''' Dobiera rozmiar okna do tekstu: szerokość najdłuższej linii, wysokość liczby linii, nie
            ''' więcej niż 3/4 obszaru roboczego ekranu (dalej przewijanie).
            ''' </summary>
            Private Sub UstawRozmiar()
                ' The limits come from the primary screen's working area, whichever screen the
                ' dialog appears on.
                Dim ekran As Rectangle = Screen.PrimaryScreen.WorkingArea
                ' Every line is measured in bold, so lines with bold parts still fit; plain lines
                ' get some extra room.
                Dim czcionkaB As New Font(rtb_Tekst.Font, FontStyle.Bold)
                Dim szer As Integer = 0
                For Each linia As String In rtb_Tekst.Lines
                    szer = Math.Max(szer, TextRenderer.MeasureText(linia, czcionkaB).Width)
                Next
                ' One spare line is added, and each line is 2 px taller than the font. Example: 5
                ' lines at font height 13 give 6 × 15 = 90.
                Dim wys As Integer = (rtb_Tekst.Lines.Length + 1) * (czcionkaB.Height + 2)

                ' The extras are the form area around the text box, which is 70 wide and 62 high
                ' at the designer sizes, plus room for the vertical scrollbar.
                Dim dodatekSzer As Integer = ClientSize.Width - rtb_Tekst.Width + SystemInformation.VerticalScrollBarWidth
                Dim dodatekWys As Integer = ClientSize.Height - rtb_Tekst.Height
                ' The width is clamped between MinimumSize.Width and 75% of the screen, for
                ' example 1440 on a 1920-wide working area; past that the text wraps or scrolls.
                Dim w As Integer = Math.Min(Math.Max(szer + dodatekSzer, MinimumSize.Width), CInt(ekran.Width * 0.75))
                ' The height has a floor of 140 and a cap of 75% of the screen height; taller text
                ' scrolls.
                Dim h As Integer = Math.Min(Math.Max(wys + dodatekWys, 140), CInt(ekran.Height * 0.75))
                ' rtb_Tekst is anchored on all four sides, so it grows by the same amount as the
                ' client area.
                ClientSize = New Size(w, h)
            End Sub

        End Class

    End Class

End Namespace
