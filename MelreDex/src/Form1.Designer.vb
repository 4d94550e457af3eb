Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.PlikToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.KonfiguracjaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ZakończToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PomocToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OProgramieToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PanelTop = New System.Windows.Forms.FlowLayoutPanel()
        Me.lb_Okres = New System.Windows.Forms.Label()
        Me.lk_Okres = New System.Windows.Forms.LinkLabel()
        Me.lb_Magazyn = New System.Windows.Forms.Label()
        Me.lk_Magazyn = New System.Windows.Forms.LinkLabel()
        Me.lb_Dokument = New System.Windows.Forms.Label()
        Me.lk_Dokument = New System.Windows.Forms.LinkLabel()
        Me.lb_Flaga = New System.Windows.Forms.Label()
        Me.lk_Flaga = New System.Windows.Forms.LinkLabel()
        Me.lb_Kategoria = New System.Windows.Forms.Label()
        Me.lk_Kategoria = New System.Windows.Forms.LinkLabel()
        Me.lb_StatusEksportu = New System.Windows.Forms.Label()
        Me.lk_StatusEksportu = New System.Windows.Forms.LinkLabel()
        Me.lb_GrupaKh = New System.Windows.Forms.Label()
        Me.lk_GrupaKh = New System.Windows.Forms.LinkLabel()
        Me.lb_CechaKh = New System.Windows.Forms.Label()
        Me.lk_CechaKh = New System.Windows.Forms.LinkLabel()
        Me.lk_Odswiez = New System.Windows.Forms.LinkLabel()
        Me.lb_demo = New System.Windows.Forms.Label()
        Me.pic_NowaWersja = New System.Windows.Forms.PictureBox()
        Me.PanelData = New System.Windows.Forms.Panel()
        Me.dgv_dok = New System.Windows.Forms.DataGridView()
        Me.CMnu_Zaznacz = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ZaznaczWszystkieToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OdznaczWszystkieToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.OdwrocZaznacznieToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.WybierzZaznaczoneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PanelF8 = New System.Windows.Forms.Panel()
        Me.lb_Wybierz = New System.Windows.Forms.Label()
        Me.tx_F8 = New System.Windows.Forms.TextBox()
        Me.bt_F8_OK = New System.Windows.Forms.Button()
        Me.bt_F8_Czysc = New System.Windows.Forms.Button()
        Me.bt_F8_Zamknij = New System.Windows.Forms.Button()
        Me.PanelDown = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tx_katalog = New System.Windows.Forms.TextBox()
        Me.bt_dir = New System.Windows.Forms.Button()
        Me.lb_RodzajEksportu = New System.Windows.Forms.Label()
        Me.lk_RodzajEksportu = New System.Windows.Forms.LinkLabel()
        Me.lk_ZaznaczDok = New System.Windows.Forms.LinkLabel()
        Me.lb_IloscDok = New System.Windows.Forms.Label()
        Me.bt_generuj = New System.Windows.Forms.Button()
        Me.bt_Email = New System.Windows.Forms.Button()
        Me.bt_zamknij = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.lb_status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.pg1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MenuStrip1.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        CType(Me.pic_NowaWersja, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelData.SuspendLayout()
        CType(Me.dgv_dok, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CMnu_Zaznacz.SuspendLayout()
        Me.PanelF8.SuspendLayout()
        Me.PanelDown.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PlikToolStripMenuItem, Me.PomocToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(820, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'PlikToolStripMenuItem
        '
        Me.PlikToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.KonfiguracjaToolStripMenuItem, Me.ToolStripSeparator1, Me.ZakończToolStripMenuItem})
        Me.PlikToolStripMenuItem.Name = "PlikToolStripMenuItem"
        Me.PlikToolStripMenuItem.Size = New System.Drawing.Size(38, 20)
        Me.PlikToolStripMenuItem.Text = "&Plik"
        '
        'KonfiguracjaToolStripMenuItem
        '
        Me.KonfiguracjaToolStripMenuItem.Name = "KonfiguracjaToolStripMenuItem"
        Me.KonfiguracjaToolStripMenuItem.Size = New System.Drawing.Size(141, 22)
        Me.KonfiguracjaToolStripMenuItem.Text = "&Konfiguracja"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(138, 6)
        '
        'ZakończToolStripMenuItem
        '
        Me.ZakończToolStripMenuItem.Name = "ZakończToolStripMenuItem"
        Me.ZakończToolStripMenuItem.Size = New System.Drawing.Size(141, 22)
        Me.ZakończToolStripMenuItem.Text = "&Zakończ"
        '
        'PomocToolStripMenuItem
        '
        Me.PomocToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OProgramieToolStripMenuItem})
        Me.PomocToolStripMenuItem.Name = "PomocToolStripMenuItem"
        Me.PomocToolStripMenuItem.Size = New System.Drawing.Size(57, 20)
        Me.PomocToolStripMenuItem.Text = "P&omoc"
        '
        'OProgramieToolStripMenuItem
        '
        Me.OProgramieToolStripMenuItem.Name = "OProgramieToolStripMenuItem"
        Me.OProgramieToolStripMenuItem.Size = New System.Drawing.Size(140, 22)
        Me.OProgramieToolStripMenuItem.Text = "&O programie"
        '
        'PanelTop
        '
        Me.PanelTop.AutoSize = True
        Me.PanelTop.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PanelTop.Controls.Add(Me.lb_Okres)
        Me.PanelTop.Controls.Add(Me.lk_Okres)
        Me.PanelTop.Controls.Add(Me.lb_Magazyn)
        Me.PanelTop.Controls.Add(Me.lk_Magazyn)
        Me.PanelTop.Controls.Add(Me.lb_Dokument)
        Me.PanelTop.Controls.Add(Me.lk_Dokument)
        Me.PanelTop.Controls.Add(Me.lb_Flaga)
        Me.PanelTop.Controls.Add(Me.lk_Flaga)
        Me.PanelTop.Controls.Add(Me.lb_Kategoria)
        Me.PanelTop.Controls.Add(Me.lk_Kategoria)
        Me.PanelTop.Controls.Add(Me.lb_StatusEksportu)
        Me.PanelTop.Controls.Add(Me.lk_StatusEksportu)
        Me.PanelTop.Controls.Add(Me.lb_GrupaKh)
        Me.PanelTop.Controls.Add(Me.lk_GrupaKh)
        Me.PanelTop.Controls.Add(Me.lb_CechaKh)
        Me.PanelTop.Controls.Add(Me.lk_CechaKh)
        Me.PanelTop.Controls.Add(Me.lk_Odswiez)
        Me.PanelTop.Controls.Add(Me.lb_demo)
        Me.PanelTop.Controls.Add(Me.pic_NowaWersja)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 24)
        Me.PanelTop.MinimumSize = New System.Drawing.Size(0, 26)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Padding = New System.Windows.Forms.Padding(4, 4, 4, 2)
        Me.PanelTop.Size = New System.Drawing.Size(820, 26)
        Me.PanelTop.TabIndex = 1
        '
        'lb_Okres
        '
        Me.lb_Okres.AutoSize = True
        Me.lb_Okres.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.lb_Okres.Name = "lb_Okres"
        Me.lb_Okres.Size = New System.Drawing.Size(37, 13)
        Me.lb_Okres.TabIndex = 0
        Me.lb_Okres.Text = "Okres:"
        '
        'lk_Okres
        '
        Me.lk_Okres.AutoSize = True
        Me.lk_Okres.Margin = New System.Windows.Forms.Padding(0, 3, 12, 3)
        Me.lk_Okres.Name = "lk_Okres"
        Me.lk_Okres.Size = New System.Drawing.Size(55, 13)
        Me.lk_Okres.TabIndex = 1
        Me.lk_Okres.TabStop = True
        Me.lk_Okres.Text = "(dowolny)"
        '
        'lb_Magazyn
        '
        Me.lb_Magazyn.AutoSize = True
        Me.lb_Magazyn.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.lb_Magazyn.Name = "lb_Magazyn"
        Me.lb_Magazyn.Size = New System.Drawing.Size(52, 13)
        Me.lb_Magazyn.TabIndex = 2
        Me.lb_Magazyn.Text = "Magazyn:"
        '
        'lk_Magazyn
        '
        Me.lk_Magazyn.AutoSize = True
        Me.lk_Magazyn.Margin = New System.Windows.Forms.Padding(0, 3, 12, 3)
        Me.lk_Magazyn.Name = "lk_Magazyn"
        Me.lk_Magazyn.Size = New System.Drawing.Size(55, 13)
        Me.lk_Magazyn.TabIndex = 3
        Me.lk_Magazyn.TabStop = True
        Me.lk_Magazyn.Text = "(dowolny)"
        '
        'lb_Dokument
        '
        Me.lb_Dokument.AutoSize = True
        Me.lb_Dokument.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.lb_Dokument.Name = "lb_Dokument"
        Me.lb_Dokument.Size = New System.Drawing.Size(59, 13)
        Me.lb_Dokument.TabIndex = 4
        Me.lb_Dokument.Text = "Dokument:"
        '
        'lk_Dokument
        '
        Me.lk_Dokument.AutoSize = True
        Me.lk_Dokument.Margin = New System.Windows.Forms.Padding(0, 3, 12, 3)
        Me.lk_Dokument.Name = "lk_Dokument"
        Me.lk_Dokument.Size = New System.Drawing.Size(55, 13)
        Me.lk_Dokument.TabIndex = 5
        Me.lk_Dokument.TabStop = True
        Me.lk_Dokument.Text = "(dowolny)"
        '
        'lb_Flaga
        '
        Me.lb_Flaga.AutoSize = True
        Me.lb_Flaga.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.lb_Flaga.Name = "lb_Flaga"
        Me.lb_Flaga.Size = New System.Drawing.Size(36, 13)
        Me.lb_Flaga.TabIndex = 6
        Me.lb_Flaga.Text = "Flaga:"
        '
        'lk_Flaga
        '
        Me.lk_Flaga.AutoSize = True
        Me.lk_Flaga.Margin = New System.Windows.Forms.Padding(0, 3, 12, 3)
        Me.lk_Flaga.Name = "lk_Flaga"
        Me.lk_Flaga.Size = New System.Drawing.Size(55, 13)
        Me.lk_Flaga.TabIndex = 7
        Me.lk_Flaga.TabStop = True
        Me.lk_Flaga.Text = "(dowolna)"
        '
        'lb_Kategoria
        '
        Me.lb_Kategoria.AutoSize = True
        Me.lb_Kategoria.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.lb_Kategoria.Name = "lb_Kategoria"
        Me.lb_Kategoria.Size = New System.Drawing.Size(55, 13)
        Me.lb_Kategoria.TabIndex = 8
        Me.lb_Kategoria.Text = "Kategoria:"
        '
        'lk_Kategoria
        '
        Me.lk_Kategoria.AutoSize = True
        Me.lk_Kategoria.Margin = New System.Windows.Forms.Padding(0, 3, 12, 3)
        Me.lk_Kategoria.Name = "lk_Kategoria"
        Me.lk_Kategoria.Size = New System.Drawing.Size(55, 13)
        Me.lk_Kategoria.TabIndex = 9
        Me.lk_Kategoria.TabStop = True
        Me.lk_Kategoria.Text = "(dowolna)"
        '
        'lb_StatusEksportu
        '
        Me.lb_StatusEksportu.AutoSize = True
        Me.lb_StatusEksportu.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.lb_StatusEksportu.Name = "lb_StatusEksportu"
        Me.lb_StatusEksportu.Size = New System.Drawing.Size(84, 13)
        Me.lb_StatusEksportu.TabIndex = 10
        Me.lb_StatusEksportu.Text = "Status eksportu:"
        '
        'lk_StatusEksportu
        '
        Me.lk_StatusEksportu.AutoSize = True
        Me.lk_StatusEksportu.Margin = New System.Windows.Forms.Padding(0, 3, 12, 3)
        Me.lk_StatusEksportu.Name = "lk_StatusEksportu"
        Me.lk_StatusEksportu.Size = New System.Drawing.Size(55, 13)
        Me.lk_StatusEksportu.TabIndex = 11
        Me.lk_StatusEksportu.TabStop = True
        Me.lk_StatusEksportu.Text = "(dowolny)"
        '
        'lb_GrupaKh
        '
        Me.lb_GrupaKh.AutoSize = True
        Me.lb_GrupaKh.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.lb_GrupaKh.Name = "lb_GrupaKh"
        Me.lb_GrupaKh.Size = New System.Drawing.Size(101, 13)
        Me.lb_GrupaKh.TabIndex = 12
        Me.lb_GrupaKh.Text = "Grupa kontrahenta:"
        '
        'lk_GrupaKh
        '
        Me.lk_GrupaKh.AutoSize = True
        Me.lk_GrupaKh.Margin = New System.Windows.Forms.Padding(0, 3, 12, 3)
        Me.lk_GrupaKh.Name = "lk_GrupaKh"
        Me.lk_GrupaKh.Size = New System.Drawing.Size(55, 13)
        Me.lk_GrupaKh.TabIndex = 13
        Me.lk_GrupaKh.TabStop = True
        Me.lk_GrupaKh.Text = "(dowolna)"
        '
        'lb_CechaKh
        '
        Me.lb_CechaKh.AutoSize = True
        Me.lb_CechaKh.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.lb_CechaKh.Name = "lb_CechaKh"
        Me.lb_CechaKh.Size = New System.Drawing.Size(102, 13)
        Me.lb_CechaKh.TabIndex = 14
        Me.lb_CechaKh.Text = "Cecha kontrahenta:"
        '
        'lk_CechaKh
        '
        Me.lk_CechaKh.AutoSize = True
        Me.lk_CechaKh.Margin = New System.Windows.Forms.Padding(0, 3, 12, 3)
        Me.lk_CechaKh.Name = "lk_CechaKh"
        Me.lk_CechaKh.Size = New System.Drawing.Size(55, 13)
        Me.lk_CechaKh.TabIndex = 15
        Me.lk_CechaKh.TabStop = True
        Me.lk_CechaKh.Text = "(dowolna)"
        '
        'lk_Odswiez
        '
        Me.lk_Odswiez.AutoSize = True
        Me.lk_Odswiez.Margin = New System.Windows.Forms.Padding(12, 3, 12, 3)
        Me.lk_Odswiez.Name = "lk_Odswiez"
        Me.lk_Odswiez.Size = New System.Drawing.Size(73, 13)
        Me.lk_Odswiez.TabIndex = 16
        Me.lk_Odswiez.TabStop = True
        Me.lk_Odswiez.Text = "Odśwież (F5)"
        Me.ToolTip1.SetToolTip(Me.lk_Odswiez, "Odśwież listę dokumentów (F5). Szukanie: F8")
        '
        'lb_demo
        '
        Me.lb_demo.AutoSize = True
        Me.lb_demo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_demo.ForeColor = System.Drawing.Color.Red
        Me.lb_demo.Margin = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.lb_demo.Name = "lb_demo"
        Me.lb_demo.Size = New System.Drawing.Size(0, 13)
        Me.lb_demo.TabIndex = 17
        '
        'pic_NowaWersja
        '
        Me.pic_NowaWersja.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pic_NowaWersja.Image = System.Drawing.SystemIcons.Information.ToBitmap()
        Me.pic_NowaWersja.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.pic_NowaWersja.Name = "pic_NowaWersja"
        Me.pic_NowaWersja.Size = New System.Drawing.Size(18, 18)
        Me.pic_NowaWersja.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pic_NowaWersja.TabIndex = 18
        Me.pic_NowaWersja.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pic_NowaWersja, "Dostępna jest nowa wersja programu")
        Me.pic_NowaWersja.Visible = False
        '
        'PanelData
        '
        Me.PanelData.Controls.Add(Me.dgv_dok)
        Me.PanelData.Controls.Add(Me.PanelF8)
        Me.PanelData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelData.Location = New System.Drawing.Point(0, 50)
        Me.PanelData.Name = "PanelData"
        Me.PanelData.Size = New System.Drawing.Size(820, 376)
        Me.PanelData.TabIndex = 2
        '
        'dgv_dok
        '
        Me.dgv_dok.AllowUserToAddRows = False
        Me.dgv_dok.AllowUserToDeleteRows = False
        Me.dgv_dok.AllowUserToResizeRows = False
        Me.dgv_dok.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgv_dok.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_dok.ContextMenuStrip = Me.CMnu_Zaznacz
        Me.dgv_dok.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_dok.Location = New System.Drawing.Point(0, 32)
        Me.dgv_dok.MultiSelect = True
        Me.dgv_dok.Name = "dgv_dok"
        Me.dgv_dok.RowHeadersVisible = False
        Me.dgv_dok.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv_dok.Size = New System.Drawing.Size(820, 344)
        Me.dgv_dok.TabIndex = 0
        '
        'CMnu_Zaznacz
        '
        Me.CMnu_Zaznacz.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ZaznaczWszystkieToolStripMenuItem, Me.OdznaczWszystkieToolStripMenuItem, Me.ToolStripSeparator2, Me.OdwrocZaznacznieToolStripMenuItem, Me.ToolStripSeparator3, Me.WybierzZaznaczoneToolStripMenuItem})
        Me.CMnu_Zaznacz.Name = "CMnu_Zaznacz"
        Me.CMnu_Zaznacz.Size = New System.Drawing.Size(250, 104)
        '
        'ZaznaczWszystkieToolStripMenuItem
        '
        Me.ZaznaczWszystkieToolStripMenuItem.Name = "ZaznaczWszystkieToolStripMenuItem"
        Me.ZaznaczWszystkieToolStripMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.ZaznaczWszystkieToolStripMenuItem.Text = "Zaznacz wszystkie"
        '
        'OdznaczWszystkieToolStripMenuItem
        '
        Me.OdznaczWszystkieToolStripMenuItem.Name = "OdznaczWszystkieToolStripMenuItem"
        Me.OdznaczWszystkieToolStripMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.OdznaczWszystkieToolStripMenuItem.Text = "Odznacz wszystkie"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(246, 6)
        '
        'OdwrocZaznacznieToolStripMenuItem
        '
        Me.OdwrocZaznacznieToolStripMenuItem.Name = "OdwrocZaznacznieToolStripMenuItem"
        Me.OdwrocZaznacznieToolStripMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.OdwrocZaznacznieToolStripMenuItem.Text = "Odwróć zaznaczenie"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(246, 6)
        '
        'WybierzZaznaczoneToolStripMenuItem
        '
        Me.WybierzZaznaczoneToolStripMenuItem.Name = "WybierzZaznaczoneToolStripMenuItem"
        Me.WybierzZaznaczoneToolStripMenuItem.ShortcutKeyDisplayString = "Spacja"
        Me.WybierzZaznaczoneToolStripMenuItem.Size = New System.Drawing.Size(249, 22)
        Me.WybierzZaznaczoneToolStripMenuItem.Text = "Zaznacz/odznacz wybrane wiersze"
        '
        'PanelF8
        '
        Me.PanelF8.Controls.Add(Me.lb_Wybierz)
        Me.PanelF8.Controls.Add(Me.tx_F8)
        Me.PanelF8.Controls.Add(Me.bt_F8_OK)
        Me.PanelF8.Controls.Add(Me.bt_F8_Czysc)
        Me.PanelF8.Controls.Add(Me.bt_F8_Zamknij)
        Me.PanelF8.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelF8.Location = New System.Drawing.Point(0, 0)
        Me.PanelF8.Name = "PanelF8"
        Me.PanelF8.Size = New System.Drawing.Size(820, 32)
        Me.PanelF8.TabIndex = 1
        Me.PanelF8.Visible = False
        '
        'lb_Wybierz
        '
        Me.lb_Wybierz.AutoSize = True
        Me.lb_Wybierz.Location = New System.Drawing.Point(8, 9)
        Me.lb_Wybierz.Name = "lb_Wybierz"
        Me.lb_Wybierz.Size = New System.Drawing.Size(155, 13)
        Me.lb_Wybierz.TabIndex = 0
        Me.lb_Wybierz.Text = "Szukaj (symbol lub nazwa):"
        '
        'tx_F8
        '
        Me.tx_F8.Location = New System.Drawing.Point(170, 6)
        Me.tx_F8.Name = "tx_F8"
        Me.tx_F8.Size = New System.Drawing.Size(260, 20)
        Me.tx_F8.TabIndex = 1
        '
        'bt_F8_OK
        '
        Me.bt_F8_OK.Location = New System.Drawing.Point(436, 4)
        Me.bt_F8_OK.Name = "bt_F8_OK"
        Me.bt_F8_OK.Size = New System.Drawing.Size(75, 24)
        Me.bt_F8_OK.TabIndex = 2
        Me.bt_F8_OK.Text = "Szukaj"
        Me.bt_F8_OK.UseVisualStyleBackColor = True
        '
        'bt_F8_Czysc
        '
        Me.bt_F8_Czysc.Location = New System.Drawing.Point(517, 4)
        Me.bt_F8_Czysc.Name = "bt_F8_Czysc"
        Me.bt_F8_Czysc.Size = New System.Drawing.Size(75, 24)
        Me.bt_F8_Czysc.TabIndex = 3
        Me.bt_F8_Czysc.Text = "Wyczyść"
        Me.bt_F8_Czysc.UseVisualStyleBackColor = True
        '
        'bt_F8_Zamknij
        '
        Me.bt_F8_Zamknij.Location = New System.Drawing.Point(598, 4)
        Me.bt_F8_Zamknij.Name = "bt_F8_Zamknij"
        Me.bt_F8_Zamknij.Size = New System.Drawing.Size(75, 24)
        Me.bt_F8_Zamknij.TabIndex = 4
        Me.bt_F8_Zamknij.Text = "Zamknij"
        Me.bt_F8_Zamknij.UseVisualStyleBackColor = True
        '
        'PanelDown
        '
        Me.PanelDown.Controls.Add(Me.Label2)
        Me.PanelDown.Controls.Add(Me.tx_katalog)
        Me.PanelDown.Controls.Add(Me.bt_dir)
        Me.PanelDown.Controls.Add(Me.lb_RodzajEksportu)
        Me.PanelDown.Controls.Add(Me.lk_RodzajEksportu)
        Me.PanelDown.Controls.Add(Me.lk_ZaznaczDok)
        Me.PanelDown.Controls.Add(Me.lb_IloscDok)
        Me.PanelDown.Controls.Add(Me.bt_generuj)
        Me.PanelDown.Controls.Add(Me.bt_Email)
        Me.PanelDown.Controls.Add(Me.bt_zamknij)
        Me.PanelDown.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelDown.Location = New System.Drawing.Point(0, 426)
        Me.PanelDown.Name = "PanelDown"
        Me.PanelDown.Size = New System.Drawing.Size(820, 72)
        Me.PanelDown.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(93, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Katalog eksportu:"
        '
        'tx_katalog
        '
        Me.tx_katalog.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tx_katalog.Location = New System.Drawing.Point(110, 9)
        Me.tx_katalog.Name = "tx_katalog"
        Me.tx_katalog.Size = New System.Drawing.Size(330, 20)
        Me.tx_katalog.TabIndex = 1
        '
        'bt_dir
        '
        Me.bt_dir.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_dir.Location = New System.Drawing.Point(444, 7)
        Me.bt_dir.Name = "bt_dir"
        Me.bt_dir.Size = New System.Drawing.Size(30, 24)
        Me.bt_dir.TabIndex = 2
        Me.bt_dir.Text = "..."
        Me.ToolTip1.SetToolTip(Me.bt_dir, "Wybierz katalog eksportu")
        Me.bt_dir.UseVisualStyleBackColor = True
        '
        'lb_RodzajEksportu
        '
        Me.lb_RodzajEksportu.AutoSize = True
        Me.lb_RodzajEksportu.Location = New System.Drawing.Point(8, 45)
        Me.lb_RodzajEksportu.Name = "lb_RodzajEksportu"
        Me.lb_RodzajEksportu.Size = New System.Drawing.Size(88, 13)
        Me.lb_RodzajEksportu.TabIndex = 3
        Me.lb_RodzajEksportu.Text = "Rodzaj eksportu:"
        '
        'lk_RodzajEksportu
        '
        Me.lk_RodzajEksportu.AutoSize = True
        Me.lk_RodzajEksportu.Location = New System.Drawing.Point(110, 45)
        Me.lk_RodzajEksportu.Name = "lk_RodzajEksportu"
        Me.lk_RodzajEksportu.Size = New System.Drawing.Size(55, 13)
        Me.lk_RodzajEksportu.TabIndex = 4
        Me.lk_RodzajEksportu.TabStop = True
        Me.lk_RodzajEksportu.Text = "(wybierz)"
        '
        'lk_ZaznaczDok
        '
        Me.lk_ZaznaczDok.AutoSize = True
        Me.lk_ZaznaczDok.Location = New System.Drawing.Point(280, 45)
        Me.lk_ZaznaczDok.Name = "lk_ZaznaczDok"
        Me.lk_ZaznaczDok.Size = New System.Drawing.Size(47, 13)
        Me.lk_ZaznaczDok.TabIndex = 5
        Me.lk_ZaznaczDok.TabStop = True
        Me.lk_ZaznaczDok.Text = "Zaznacz"
        Me.ToolTip1.SetToolTip(Me.lk_ZaznaczDok, "Zaznaczanie dokumentów do eksportu")
        '
        'lb_IloscDok
        '
        Me.lb_IloscDok.AutoSize = True
        Me.lb_IloscDok.Location = New System.Drawing.Point(340, 45)
        Me.lb_IloscDok.Name = "lb_IloscDok"
        Me.lb_IloscDok.Size = New System.Drawing.Size(103, 13)
        Me.lb_IloscDok.TabIndex = 6
        Me.lb_IloscDok.Text = "Ilość dokumentów: 0"
        '
        'bt_generuj
        '
        Me.bt_generuj.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_generuj.Location = New System.Drawing.Point(484, 20)
        Me.bt_generuj.Name = "bt_generuj"
        Me.bt_generuj.Size = New System.Drawing.Size(105, 32)
        Me.bt_generuj.TabIndex = 7
        Me.bt_generuj.Text = "&Generuj"
        Me.ToolTip1.SetToolTip(Me.bt_generuj, "Zapisz pliki zaznaczonych dokumentów w katalogu eksportu")
        Me.bt_generuj.UseVisualStyleBackColor = True
        '
        'bt_Email
        '
        Me.bt_Email.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_Email.Location = New System.Drawing.Point(595, 20)
        Me.bt_Email.Name = "bt_Email"
        Me.bt_Email.Size = New System.Drawing.Size(105, 32)
        Me.bt_Email.TabIndex = 8
        Me.bt_Email.Text = "&E-mail"
        Me.ToolTip1.SetToolTip(Me.bt_Email, "Zapisz pliki i wyślij je pocztą do kontrahentów")
        Me.bt_Email.UseVisualStyleBackColor = True
        '
        'bt_zamknij
        '
        Me.bt_zamknij.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_zamknij.Location = New System.Drawing.Point(706, 20)
        Me.bt_zamknij.Name = "bt_zamknij"
        Me.bt_zamknij.Size = New System.Drawing.Size(105, 32)
        Me.bt_zamknij.TabIndex = 9
        Me.bt_zamknij.Text = "Zamknij"
        Me.bt_zamknij.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lb_status, Me.pg1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 498)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(820, 22)
        Me.StatusStrip1.TabIndex = 4
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'lb_status
        '
        Me.lb_status.Name = "lb_status"
        Me.lb_status.Size = New System.Drawing.Size(603, 17)
        Me.lb_status.Spring = True
        Me.lb_status.Text = "Gotowy"
        Me.lb_status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pg1
        '
        Me.pg1.Name = "pg1"
        Me.pg1.Size = New System.Drawing.Size(200, 16)
        Me.pg1.Visible = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.bt_zamknij
        Me.ClientSize = New System.Drawing.Size(820, 520)
        Me.Controls.Add(Me.PanelData)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.PanelDown)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(640, 400)
        Me.Name = "Form1"
        Me.Text = "Eksport Dokumentów Sprzedaży dla Subiekta GT"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.PanelTop.ResumeLayout(False)
        Me.PanelTop.PerformLayout()
        CType(Me.pic_NowaWersja, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelData.ResumeLayout(False)
        CType(Me.dgv_dok, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CMnu_Zaznacz.ResumeLayout(False)
        Me.PanelF8.ResumeLayout(False)
        Me.PanelF8.PerformLayout()
        Me.PanelDown.ResumeLayout(False)
        Me.PanelDown.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents dgv_dok As System.Windows.Forms.DataGridView
    Friend WithEvents lb_Okres As System.Windows.Forms.Label
    Friend WithEvents lk_Odswiez As System.Windows.Forms.LinkLabel
    Friend WithEvents lb_Magazyn As System.Windows.Forms.Label
    Friend WithEvents bt_generuj As System.Windows.Forms.Button
    Friend WithEvents bt_zamknij As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tx_katalog As System.Windows.Forms.TextBox
    Friend WithEvents bt_dir As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents PlikToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZakończToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PomocToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OProgramieToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lb_demo As System.Windows.Forms.Label
    Friend WithEvents lk_Dokument As System.Windows.Forms.LinkLabel
    Friend WithEvents lb_Dokument As System.Windows.Forms.Label
    Friend WithEvents lk_ZaznaczDok As System.Windows.Forms.LinkLabel
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lb_status As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents pg1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents lk_Okres As System.Windows.Forms.LinkLabel
    Friend WithEvents lk_Magazyn As System.Windows.Forms.LinkLabel
    Friend WithEvents PanelF8 As System.Windows.Forms.Panel
    Friend WithEvents bt_F8_Czysc As System.Windows.Forms.Button
    Friend WithEvents bt_F8_Zamknij As System.Windows.Forms.Button
    Friend WithEvents bt_F8_OK As System.Windows.Forms.Button
    Friend WithEvents tx_F8 As System.Windows.Forms.TextBox
    Friend WithEvents lb_Wybierz As System.Windows.Forms.Label
    Friend WithEvents PanelDown As System.Windows.Forms.Panel
    Friend WithEvents PanelData As System.Windows.Forms.Panel
    Friend WithEvents lk_Kategoria As LinkLabel
    Friend WithEvents lb_Kategoria As Label
    Friend WithEvents KonfiguracjaToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents lk_Flaga As LinkLabel
    Friend WithEvents lb_Flaga As Label
    Friend WithEvents PanelTop As FlowLayoutPanel
    Friend WithEvents CMnu_Zaznacz As ContextMenuStrip
    Friend WithEvents ZaznaczWszystkieToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OdznaczWszystkieToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents OdwrocZaznacznieToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents WybierzZaznaczoneToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents lb_IloscDok As Label
    Friend WithEvents bt_Email As Button
    Friend WithEvents lk_RodzajEksportu As LinkLabel
    Friend WithEvents lb_RodzajEksportu As Label
    Friend WithEvents lb_StatusEksportu As Label
    Friend WithEvents lk_StatusEksportu As LinkLabel
    Friend WithEvents pic_NowaWersja As PictureBox
    Friend WithEvents lb_GrupaKh As Label
    Friend WithEvents lk_GrupaKh As LinkLabel
    Friend WithEvents lb_CechaKh As Label
End Class
