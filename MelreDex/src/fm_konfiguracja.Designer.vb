<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fm_konfiguracja
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fm_konfiguracja))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lb_katalogExp = New System.Windows.Forms.Label()
        Me.cmb_IM_polekh = New System.Windows.Forms.ComboBox()
        Me.tx_katalogExp = New System.Windows.Forms.TextBox()
        Me.bt_katalog = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tx_IM_kod_dostawcy = New System.Windows.Forms.TextBox()
        Me.tbc = New System.Windows.Forms.TabControl()
        Me.tb_ogolne = New System.Windows.Forms.TabPage()
        Me.gr_Formaty = New System.Windows.Forms.GroupBox()
        Me.ch_FormatINGFaktoring = New System.Windows.Forms.CheckBox()
        Me.ch_formatTarkus = New System.Windows.Forms.CheckBox()
        Me.ch_FormatKamsoft = New System.Windows.Forms.CheckBox()
        Me.ch_FormatIntermarche = New System.Windows.Forms.CheckBox()
        Me.lk_StworzKategorie = New System.Windows.Forms.LinkLabel()
        Me.lk_StworzFlage = New System.Windows.Forms.LinkLabel()
        Me.ch_oznaczKategoria = New System.Windows.Forms.CheckBox()
        Me.ch_oznaczFlaga = New System.Windows.Forms.CheckBox()
        Me.cmb_oznaczKategoria = New System.Windows.Forms.ComboBox()
        Me.cmb_oznaczFlaga = New System.Windows.Forms.ComboBox()
        Me.tx_poleEmail_INFO = New System.Windows.Forms.TextBox()
        Me.cmb_PoleWlasneEmail = New System.Windows.Forms.ComboBox()
        Me.lb_PoleWlasneEmail = New System.Windows.Forms.Label()
        Me.ch_KasujPlikiEmail = New System.Windows.Forms.CheckBox()
        Me.cmb_DomyslEksp = New System.Windows.Forms.ComboBox()
        Me.lb_DomyslEksp = New System.Windows.Forms.Label()
        Me.ch_KUwagi = New System.Windows.Forms.CheckBox()
        Me.ch_KFlaga = New System.Windows.Forms.CheckBox()
        Me.ch_KKategoria = New System.Windows.Forms.CheckBox()
        Me.ch_KStatusDok = New System.Windows.Forms.CheckBox()
        Me.lb_WyswietlanieKolumn = New System.Windows.Forms.Label()
        Me.tb_intermarche = New System.Windows.Forms.TabPage()
        Me.lb_IneterMarche = New System.Windows.Forms.Label()
        Me.tb_edixml = New System.Windows.Forms.TabPage()
        Me.lb_UstawEDI = New System.Windows.Forms.Label()
        Me.cmb_EDI_polekh = New System.Windows.Forms.ComboBox()
        Me.tx_EDI_ILNSprzed = New System.Windows.Forms.TextBox()
        Me.lb_EDI_polekh = New System.Windows.Forms.Label()
        Me.lb_EDI_ILNSprzed = New System.Windows.Forms.Label()
        Me.tb_kamsoft = New System.Windows.Forms.TabPage()
        Me.lk_Kamsoft_RachBank = New System.Windows.Forms.LinkLabel()
        Me.lb_Kamsoft_RachBank = New System.Windows.Forms.Label()
        Me.lb_Kamsoft_KodySeriiTermin = New System.Windows.Forms.Label()
        Me.lk_Kamsoft_KodySeriiTermin = New System.Windows.Forms.LinkLabel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tx_kam_poleFi = New System.Windows.Forms.TextBox()
        Me.lb_kam_poleFi = New System.Windows.Forms.Label()
        Me.lb_kam_poleKh2 = New System.Windows.Forms.Label()
        Me.cmb_kam_poleTwKSZSA = New System.Windows.Forms.ComboBox()
        Me.lb_kam_poleTwKSZSA = New System.Windows.Forms.Label()
        Me.cmb_kam_poleKh = New System.Windows.Forms.ComboBox()
        Me.lb_kam_poleKh = New System.Windows.Forms.Label()
        Me.ch_KamSoft_Transformata = New System.Windows.Forms.CheckBox()
        Me.lb_UstawKamsoft = New System.Windows.Forms.Label()
        Me.cmb_kam_poleTwBLOZ = New System.Windows.Forms.ComboBox()
        Me.lb_kam_poleTw = New System.Windows.Forms.Label()
        Me.tb_INGFaktoring = New System.Windows.Forms.TabPage()
        Me.ch_INGMnemonik = New System.Windows.Forms.CheckBox()
        Me.lk_INGCechaKh = New System.Windows.Forms.LinkLabel()
        Me.tx_INGEmail = New System.Windows.Forms.TextBox()
        Me.lb_INGEmail = New System.Windows.Forms.Label()
        Me.cmb_INGOdbiorcaKh = New System.Windows.Forms.ComboBox()
        Me.lb_INGFaktorig_Info = New System.Windows.Forms.Label()
        Me.lb_INGCechaKh = New System.Windows.Forms.Label()
        Me.lb_INGOdbiorcaKh = New System.Windows.Forms.Label()
        Me.bt_anuluj = New System.Windows.Forms.Button()
        Me.bt_zapisz = New System.Windows.Forms.Button()
        Me.tbc.SuspendLayout()
        Me.tb_ogolne.SuspendLayout()
        Me.gr_Formaty.SuspendLayout()
        Me.tb_intermarche.SuspendLayout()
        Me.tb_edixml.SuspendLayout()
        Me.tb_kamsoft.SuspendLayout()
        Me.tb_INGFaktoring.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(192, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Pole własne z kodem odbiorcy sklepu: "
        '
        'lb_katalogExp
        '
        Me.lb_katalogExp.AutoSize = True
        Me.lb_katalogExp.Location = New System.Drawing.Point(6, 24)
        Me.lb_katalogExp.Name = "lb_katalogExp"
        Me.lb_katalogExp.Size = New System.Drawing.Size(140, 13)
        Me.lb_katalogExp.TabIndex = 0
        Me.lb_katalogExp.Text = "Domyślny katalog eksportu: "
        '
        'cmb_IM_polekh
        '
        Me.cmb_IM_polekh.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_IM_polekh.Location = New System.Drawing.Point(266, 56)
        Me.cmb_IM_polekh.Name = "cmb_IM_polekh"
        Me.cmb_IM_polekh.Size = New System.Drawing.Size(318, 21)
        Me.cmb_IM_polekh.TabIndex = 2
        '
        'tx_katalogExp
        '
        Me.tx_katalogExp.Location = New System.Drawing.Point(151, 21)
        Me.tx_katalogExp.MaxLength = 255
        Me.tx_katalogExp.Name = "tx_katalogExp"
        Me.tx_katalogExp.Size = New System.Drawing.Size(392, 20)
        Me.tx_katalogExp.TabIndex = 1
        '
        'bt_katalog
        '
        Me.bt_katalog.Location = New System.Drawing.Point(551, 19)
        Me.bt_katalog.Name = "bt_katalog"
        Me.bt_katalog.Size = New System.Drawing.Size(79, 23)
        Me.bt_katalog.TabIndex = 2
        Me.bt_katalog.Text = "&Przeglądaj"
        Me.bt_katalog.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 83)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(250, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Nazwa dostawcy dla Intermache (max. 12 znaków):"
        '
        'tx_IM_kod_dostawcy
        '
        Me.tx_IM_kod_dostawcy.Location = New System.Drawing.Point(266, 83)
        Me.tx_IM_kod_dostawcy.MaxLength = 12
        Me.tx_IM_kod_dostawcy.Name = "tx_IM_kod_dostawcy"
        Me.tx_IM_kod_dostawcy.Size = New System.Drawing.Size(318, 20)
        Me.tx_IM_kod_dostawcy.TabIndex = 4
        '
        'tbc
        '
        Me.tbc.Controls.Add(Me.tb_ogolne)
        Me.tbc.Controls.Add(Me.tb_intermarche)
        Me.tbc.Controls.Add(Me.tb_edixml)
        Me.tbc.Controls.Add(Me.tb_kamsoft)
        Me.tbc.Controls.Add(Me.tb_INGFaktoring)
        Me.tbc.Location = New System.Drawing.Point(-1, 12)
        Me.tbc.Multiline = True
        Me.tbc.Name = "tbc"
        Me.tbc.SelectedIndex = 0
        Me.tbc.Size = New System.Drawing.Size(993, 401)
        Me.tbc.TabIndex = 0
        '
        'tb_ogolne
        '
        Me.tb_ogolne.Controls.Add(Me.gr_Formaty)
        Me.tb_ogolne.Controls.Add(Me.lk_StworzKategorie)
        Me.tb_ogolne.Controls.Add(Me.lk_StworzFlage)
        Me.tb_ogolne.Controls.Add(Me.ch_oznaczKategoria)
        Me.tb_ogolne.Controls.Add(Me.ch_oznaczFlaga)
        Me.tb_ogolne.Controls.Add(Me.cmb_oznaczKategoria)
        Me.tb_ogolne.Controls.Add(Me.cmb_oznaczFlaga)
        Me.tb_ogolne.Controls.Add(Me.tx_poleEmail_INFO)
        Me.tb_ogolne.Controls.Add(Me.cmb_PoleWlasneEmail)
        Me.tb_ogolne.Controls.Add(Me.lb_PoleWlasneEmail)
        Me.tb_ogolne.Controls.Add(Me.ch_KasujPlikiEmail)
        Me.tb_ogolne.Controls.Add(Me.cmb_DomyslEksp)
        Me.tb_ogolne.Controls.Add(Me.lb_DomyslEksp)
        Me.tb_ogolne.Controls.Add(Me.ch_KUwagi)
        Me.tb_ogolne.Controls.Add(Me.ch_KFlaga)
        Me.tb_ogolne.Controls.Add(Me.ch_KKategoria)
        Me.tb_ogolne.Controls.Add(Me.ch_KStatusDok)
        Me.tb_ogolne.Controls.Add(Me.lb_WyswietlanieKolumn)
        Me.tb_ogolne.Controls.Add(Me.bt_katalog)
        Me.tb_ogolne.Controls.Add(Me.lb_katalogExp)
        Me.tb_ogolne.Controls.Add(Me.tx_katalogExp)
        Me.tb_ogolne.Location = New System.Drawing.Point(4, 22)
        Me.tb_ogolne.Name = "tb_ogolne"
        Me.tb_ogolne.Padding = New System.Windows.Forms.Padding(3)
        Me.tb_ogolne.Size = New System.Drawing.Size(985, 375)
        Me.tb_ogolne.TabIndex = 0
        Me.tb_ogolne.Text = "Ustawienia ogólne"
        Me.tb_ogolne.UseVisualStyleBackColor = True
        '
        'gr_Formaty
        '
        Me.gr_Formaty.Controls.Add(Me.ch_FormatINGFaktoring)
        Me.gr_Formaty.Controls.Add(Me.ch_formatTarkus)
        Me.gr_Formaty.Controls.Add(Me.ch_FormatKamsoft)
        Me.gr_Formaty.Controls.Add(Me.ch_FormatIntermarche)
        Me.gr_Formaty.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.gr_Formaty.Location = New System.Drawing.Point(12, 233)
        Me.gr_Formaty.Name = "gr_Formaty"
        Me.gr_Formaty.Size = New System.Drawing.Size(329, 114)
        Me.gr_Formaty.TabIndex = 20
        Me.gr_Formaty.TabStop = False
        Me.gr_Formaty.Text = "Dostępne formaty eksportu (aktywuj aby używać):"
        '
        'ch_FormatINGFaktoring
        '
        Me.ch_FormatINGFaktoring.AutoSize = True
        Me.ch_FormatINGFaktoring.Enabled = False
        Me.ch_FormatINGFaktoring.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ch_FormatINGFaktoring.Location = New System.Drawing.Point(6, 88)
        Me.ch_FormatINGFaktoring.Name = "ch_FormatINGFaktoring"
        Me.ch_FormatINGFaktoring.Size = New System.Drawing.Size(146, 17)
        Me.ch_FormatINGFaktoring.TabIndex = 3
        Me.ch_FormatINGFaktoring.Text = "Eksport do ING Faktoring"
        Me.ch_FormatINGFaktoring.UseVisualStyleBackColor = True
        Me.ch_FormatINGFaktoring.Visible = False
        '
        'ch_formatTarkus
        '
        Me.ch_formatTarkus.AutoSize = True
        Me.ch_formatTarkus.Enabled = False
        Me.ch_formatTarkus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ch_formatTarkus.Location = New System.Drawing.Point(6, 65)
        Me.ch_formatTarkus.Name = "ch_formatTarkus"
        Me.ch_formatTarkus.Size = New System.Drawing.Size(113, 17)
        Me.ch_formatTarkus.TabIndex = 2
        Me.ch_formatTarkus.Text = "Eksport do Tarkus"
        Me.ch_formatTarkus.UseVisualStyleBackColor = True
        Me.ch_formatTarkus.Visible = False
        '
        'ch_FormatKamsoft
        '
        Me.ch_FormatKamsoft.AutoSize = True
        Me.ch_FormatKamsoft.Enabled = False
        Me.ch_FormatKamsoft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ch_FormatKamsoft.Location = New System.Drawing.Point(6, 42)
        Me.ch_FormatKamsoft.Name = "ch_FormatKamsoft"
        Me.ch_FormatKamsoft.Size = New System.Drawing.Size(143, 17)
        Me.ch_FormatKamsoft.TabIndex = 1
        Me.ch_FormatKamsoft.Text = "Eksport do Kamsoft XML"
        Me.ch_FormatKamsoft.UseVisualStyleBackColor = True
        Me.ch_FormatKamsoft.Visible = False
        '
        'ch_FormatIntermarche
        '
        Me.ch_FormatIntermarche.AutoSize = True
        Me.ch_FormatIntermarche.Enabled = False
        Me.ch_FormatIntermarche.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ch_FormatIntermarche.Location = New System.Drawing.Point(6, 19)
        Me.ch_FormatIntermarche.Name = "ch_FormatIntermarche"
        Me.ch_FormatIntermarche.Size = New System.Drawing.Size(136, 17)
        Me.ch_FormatIntermarche.TabIndex = 0
        Me.ch_FormatIntermarche.Text = "Eksport do Intermarche"
        Me.ch_FormatIntermarche.UseVisualStyleBackColor = True
        Me.ch_FormatIntermarche.Visible = False
        '
        'lk_StworzKategorie
        '
        Me.lk_StworzKategorie.AutoSize = True
        Me.lk_StworzKategorie.LinkColor = System.Drawing.Color.Black
        Me.lk_StworzKategorie.Location = New System.Drawing.Point(552, 186)
        Me.lk_StworzKategorie.Name = "lk_StworzKategorie"
        Me.lk_StworzKategorie.Size = New System.Drawing.Size(172, 13)
        Me.lk_StworzKategorie.TabIndex = 18
        Me.lk_StworzKategorie.TabStop = True
        Me.lk_StworzKategorie.Text = "Stworz Kategorię Wyeksportowany"
        '
        'lk_StworzFlage
        '
        Me.lk_StworzFlage.AutoSize = True
        Me.lk_StworzFlage.LinkColor = System.Drawing.Color.Black
        Me.lk_StworzFlage.Location = New System.Drawing.Point(552, 159)
        Me.lk_StworzFlage.Name = "lk_StworzFlage"
        Me.lk_StworzFlage.Size = New System.Drawing.Size(264, 13)
        Me.lk_StworzFlage.TabIndex = 15
        Me.lk_StworzFlage.TabStop = True
        Me.lk_StworzFlage.Text = "Stworz Flagę Weksportowany dokument (FS/KFS/ZK)"
        '
        'ch_oznaczKategoria
        '
        Me.ch_oznaczKategoria.AutoSize = True
        Me.ch_oznaczKategoria.Location = New System.Drawing.Point(9, 185)
        Me.ch_oznaczKategoria.Name = "ch_oznaczKategoria"
        Me.ch_oznaczKategoria.Size = New System.Drawing.Size(233, 17)
        Me.ch_oznaczKategoria.TabIndex = 16
        Me.ch_oznaczKategoria.Text = "Oznacz kategorią wygenerowany dokument"
        Me.ch_oznaczKategoria.UseVisualStyleBackColor = True
        '
        'ch_oznaczFlaga
        '
        Me.ch_oznaczFlaga.AutoSize = True
        Me.ch_oznaczFlaga.Location = New System.Drawing.Point(9, 158)
        Me.ch_oznaczFlaga.Name = "ch_oznaczFlaga"
        Me.ch_oznaczFlaga.Size = New System.Drawing.Size(212, 17)
        Me.ch_oznaczFlaga.TabIndex = 13
        Me.ch_oznaczFlaga.Text = "Oznacz flagą wygenerowany dokument"
        Me.ch_oznaczFlaga.UseVisualStyleBackColor = True
        '
        'cmb_oznaczKategoria
        '
        Me.cmb_oznaczKategoria.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_oznaczKategoria.Enabled = False
        Me.cmb_oznaczKategoria.FormattingEnabled = True
        Me.cmb_oznaczKategoria.Location = New System.Drawing.Point(248, 183)
        Me.cmb_oznaczKategoria.Name = "cmb_oznaczKategoria"
        Me.cmb_oznaczKategoria.Size = New System.Drawing.Size(295, 21)
        Me.cmb_oznaczKategoria.TabIndex = 17
        '
        'cmb_oznaczFlaga
        '
        Me.cmb_oznaczFlaga.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_oznaczFlaga.Enabled = False
        Me.cmb_oznaczFlaga.FormattingEnabled = True
        Me.cmb_oznaczFlaga.Location = New System.Drawing.Point(248, 156)
        Me.cmb_oznaczFlaga.Name = "cmb_oznaczFlaga"
        Me.cmb_oznaczFlaga.Size = New System.Drawing.Size(295, 21)
        Me.cmb_oznaczFlaga.TabIndex = 14
        '
        'tx_poleEmail_INFO
        '
        Me.tx_poleEmail_INFO.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.tx_poleEmail_INFO.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tx_poleEmail_INFO.Location = New System.Drawing.Point(570, 126)
        Me.tx_poleEmail_INFO.Multiline = True
        Me.tx_poleEmail_INFO.Name = "tx_poleEmail_INFO"
        Me.tx_poleEmail_INFO.ReadOnly = True
        Me.tx_poleEmail_INFO.Size = New System.Drawing.Size(173, 30)
        Me.tx_poleEmail_INFO.TabIndex = 12
        Me.tx_poleEmail_INFO.Text = "W przypadku braku E-mail w tym polu używa głownego E-mail firmy"
        '
        'cmb_PoleWlasneEmail
        '
        Me.cmb_PoleWlasneEmail.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_PoleWlasneEmail.FormattingEnabled = True
        Me.cmb_PoleWlasneEmail.Location = New System.Drawing.Point(165, 129)
        Me.cmb_PoleWlasneEmail.Name = "cmb_PoleWlasneEmail"
        Me.cmb_PoleWlasneEmail.Size = New System.Drawing.Size(378, 21)
        Me.cmb_PoleWlasneEmail.TabIndex = 11
        '
        'lb_PoleWlasneEmail
        '
        Me.lb_PoleWlasneEmail.AutoSize = True
        Me.lb_PoleWlasneEmail.Location = New System.Drawing.Point(6, 132)
        Me.lb_PoleWlasneEmail.Name = "lb_PoleWlasneEmail"
        Me.lb_PoleWlasneEmail.Size = New System.Drawing.Size(150, 13)
        Me.lb_PoleWlasneEmail.TabIndex = 10
        Me.lb_PoleWlasneEmail.Text = "Pole własne E-mail do faktury:"
        '
        'ch_KasujPlikiEmail
        '
        Me.ch_KasujPlikiEmail.AutoSize = True
        Me.ch_KasujPlikiEmail.Location = New System.Drawing.Point(9, 210)
        Me.ch_KasujPlikiEmail.Name = "ch_KasujPlikiEmail"
        Me.ch_KasujPlikiEmail.Size = New System.Drawing.Size(267, 17)
        Me.ch_KasujPlikiEmail.TabIndex = 19
        Me.ch_KasujPlikiEmail.Text = "Czy kasować wygnerowane pliki po wysyłce E-mail"
        Me.ch_KasujPlikiEmail.UseVisualStyleBackColor = True
        Me.ch_KasujPlikiEmail.Visible = False
        '
        'cmb_DomyslEksp
        '
        Me.cmb_DomyslEksp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_DomyslEksp.FormattingEnabled = True
        Me.cmb_DomyslEksp.Location = New System.Drawing.Point(151, 52)
        Me.cmb_DomyslEksp.Name = "cmb_DomyslEksp"
        Me.cmb_DomyslEksp.Size = New System.Drawing.Size(392, 21)
        Me.cmb_DomyslEksp.TabIndex = 4
        '
        'lb_DomyslEksp
        '
        Me.lb_DomyslEksp.AutoSize = True
        Me.lb_DomyslEksp.Location = New System.Drawing.Point(6, 55)
        Me.lb_DomyslEksp.Name = "lb_DomyslEksp"
        Me.lb_DomyslEksp.Size = New System.Drawing.Size(134, 13)
        Me.lb_DomyslEksp.TabIndex = 3
        Me.lb_DomyslEksp.Text = "Domyślny format eksportu: "
        '
        'ch_KUwagi
        '
        Me.ch_KUwagi.AutoSize = True
        Me.ch_KUwagi.Location = New System.Drawing.Point(389, 103)
        Me.ch_KUwagi.Name = "ch_KUwagi"
        Me.ch_KUwagi.Size = New System.Drawing.Size(127, 17)
        Me.ch_KUwagi.TabIndex = 9
        Me.ch_KUwagi.Text = "Uwagi do dokumentu"
        Me.ch_KUwagi.UseVisualStyleBackColor = True
        '
        'ch_KFlaga
        '
        Me.ch_KFlaga.AutoSize = True
        Me.ch_KFlaga.Location = New System.Drawing.Point(263, 103)
        Me.ch_KFlaga.Name = "ch_KFlaga"
        Me.ch_KFlaga.Size = New System.Drawing.Size(108, 17)
        Me.ch_KFlaga.TabIndex = 8
        Me.ch_KFlaga.Text = "Flaga dokumentu"
        Me.ch_KFlaga.UseVisualStyleBackColor = True
        '
        'ch_KKategoria
        '
        Me.ch_KKategoria.AutoSize = True
        Me.ch_KKategoria.Location = New System.Drawing.Point(130, 103)
        Me.ch_KKategoria.Name = "ch_KKategoria"
        Me.ch_KKategoria.Size = New System.Drawing.Size(127, 17)
        Me.ch_KKategoria.TabIndex = 7
        Me.ch_KKategoria.Text = "Kategoria dokumentu"
        Me.ch_KKategoria.UseVisualStyleBackColor = True
        '
        'ch_KStatusDok
        '
        Me.ch_KStatusDok.AutoSize = True
        Me.ch_KStatusDok.Location = New System.Drawing.Point(10, 103)
        Me.ch_KStatusDok.Name = "ch_KStatusDok"
        Me.ch_KStatusDok.Size = New System.Drawing.Size(114, 17)
        Me.ch_KStatusDok.TabIndex = 6
        Me.ch_KStatusDok.Text = "Status Dokumentu"
        Me.ch_KStatusDok.UseVisualStyleBackColor = True
        '
        'lb_WyswietlanieKolumn
        '
        Me.lb_WyswietlanieKolumn.AutoSize = True
        Me.lb_WyswietlanieKolumn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_WyswietlanieKolumn.Location = New System.Drawing.Point(6, 86)
        Me.lb_WyswietlanieKolumn.Name = "lb_WyswietlanieKolumn"
        Me.lb_WyswietlanieKolumn.Size = New System.Drawing.Size(270, 13)
        Me.lb_WyswietlanieKolumn.TabIndex = 5
        Me.lb_WyswietlanieKolumn.Text = "Jakie kolumny pokaza na listach dokumentów:"
        '
        'tb_intermarche
        '
        Me.tb_intermarche.Controls.Add(Me.lb_IneterMarche)
        Me.tb_intermarche.Controls.Add(Me.cmb_IM_polekh)
        Me.tb_intermarche.Controls.Add(Me.tx_IM_kod_dostawcy)
        Me.tb_intermarche.Controls.Add(Me.Label1)
        Me.tb_intermarche.Controls.Add(Me.Label3)
        Me.tb_intermarche.Location = New System.Drawing.Point(4, 22)
        Me.tb_intermarche.Name = "tb_intermarche"
        Me.tb_intermarche.Padding = New System.Windows.Forms.Padding(3)
        Me.tb_intermarche.Size = New System.Drawing.Size(985, 375)
        Me.tb_intermarche.TabIndex = 1
        Me.tb_intermarche.Text = "Ustawienia dla InterMarche"
        Me.tb_intermarche.UseVisualStyleBackColor = True
        '
        'lb_IneterMarche
        '
        Me.lb_IneterMarche.AutoSize = True
        Me.lb_IneterMarche.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_IneterMarche.Location = New System.Drawing.Point(9, 17)
        Me.lb_IneterMarche.Name = "lb_IneterMarche"
        Me.lb_IneterMarche.Size = New System.Drawing.Size(328, 20)
        Me.lb_IneterMarche.TabIndex = 0
        Me.lb_IneterMarche.Text = "Ustawienia dla eksportu do InterMarche"
        '
        'tb_edixml
        '
        Me.tb_edixml.Controls.Add(Me.lb_UstawEDI)
        Me.tb_edixml.Controls.Add(Me.cmb_EDI_polekh)
        Me.tb_edixml.Controls.Add(Me.tx_EDI_ILNSprzed)
        Me.tb_edixml.Controls.Add(Me.lb_EDI_polekh)
        Me.tb_edixml.Controls.Add(Me.lb_EDI_ILNSprzed)
        Me.tb_edixml.Location = New System.Drawing.Point(4, 22)
        Me.tb_edixml.Name = "tb_edixml"
        Me.tb_edixml.Size = New System.Drawing.Size(985, 375)
        Me.tb_edixml.TabIndex = 2
        Me.tb_edixml.Text = "Ustawienia EDI XML (Comarch)"
        Me.tb_edixml.UseVisualStyleBackColor = True
        '
        'lb_UstawEDI
        '
        Me.lb_UstawEDI.AutoSize = True
        Me.lb_UstawEDI.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_UstawEDI.Location = New System.Drawing.Point(9, 17)
        Me.lb_UstawEDI.Name = "lb_UstawEDI"
        Me.lb_UstawEDI.Size = New System.Drawing.Size(391, 20)
        Me.lb_UstawEDI.TabIndex = 0
        Me.lb_UstawEDI.Text = "Ustawienia dla eksportu do EDI XML (Comarch)"
        '
        'cmb_EDI_polekh
        '
        Me.cmb_EDI_polekh.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_EDI_polekh.FormattingEnabled = True
        Me.cmb_EDI_polekh.Location = New System.Drawing.Point(280, 53)
        Me.cmb_EDI_polekh.Name = "cmb_EDI_polekh"
        Me.cmb_EDI_polekh.Size = New System.Drawing.Size(318, 21)
        Me.cmb_EDI_polekh.TabIndex = 2
        '
        'tx_EDI_ILNSprzed
        '
        Me.tx_EDI_ILNSprzed.Location = New System.Drawing.Point(280, 80)
        Me.tx_EDI_ILNSprzed.MaxLength = 13
        Me.tx_EDI_ILNSprzed.Name = "tx_EDI_ILNSprzed"
        Me.tx_EDI_ILNSprzed.Size = New System.Drawing.Size(318, 20)
        Me.tx_EDI_ILNSprzed.TabIndex = 4
        '
        'lb_EDI_polekh
        '
        Me.lb_EDI_polekh.AutoSize = True
        Me.lb_EDI_polekh.Location = New System.Drawing.Point(10, 56)
        Me.lb_EDI_polekh.Name = "lb_EDI_polekh"
        Me.lb_EDI_polekh.Size = New System.Drawing.Size(205, 13)
        Me.lb_EDI_polekh.TabIndex = 1
        Me.lb_EDI_polekh.Text = "Pole własne z kodem ILN/GLN odbiorcy: "
        '
        'lb_EDI_ILNSprzed
        '
        Me.lb_EDI_ILNSprzed.AutoSize = True
        Me.lb_EDI_ILNSprzed.Location = New System.Drawing.Point(10, 83)
        Me.lb_EDI_ILNSprzed.Name = "lb_EDI_ILNSprzed"
        Me.lb_EDI_ILNSprzed.Size = New System.Drawing.Size(267, 13)
        Me.lb_EDI_ILNSprzed.TabIndex = 3
        Me.lb_EDI_ILNSprzed.Text = "Numer GLN/ILN sprzedawcy (jeśli nie masz wpisz NIP):"
        '
        'tb_kamsoft
        '
        Me.tb_kamsoft.Controls.Add(Me.lk_Kamsoft_RachBank)
        Me.tb_kamsoft.Controls.Add(Me.lb_Kamsoft_RachBank)
        Me.tb_kamsoft.Controls.Add(Me.lb_Kamsoft_KodySeriiTermin)
        Me.tb_kamsoft.Controls.Add(Me.lk_Kamsoft_KodySeriiTermin)
        Me.tb_kamsoft.Controls.Add(Me.Label4)
        Me.tb_kamsoft.Controls.Add(Me.tx_kam_poleFi)
        Me.tb_kamsoft.Controls.Add(Me.lb_kam_poleFi)
        Me.tb_kamsoft.Controls.Add(Me.lb_kam_poleKh2)
        Me.tb_kamsoft.Controls.Add(Me.cmb_kam_poleTwKSZSA)
        Me.tb_kamsoft.Controls.Add(Me.lb_kam_poleTwKSZSA)
        Me.tb_kamsoft.Controls.Add(Me.cmb_kam_poleKh)
        Me.tb_kamsoft.Controls.Add(Me.lb_kam_poleKh)
        Me.tb_kamsoft.Controls.Add(Me.ch_KamSoft_Transformata)
        Me.tb_kamsoft.Controls.Add(Me.lb_UstawKamsoft)
        Me.tb_kamsoft.Controls.Add(Me.cmb_kam_poleTwBLOZ)
        Me.tb_kamsoft.Controls.Add(Me.lb_kam_poleTw)
        Me.tb_kamsoft.Location = New System.Drawing.Point(4, 22)
        Me.tb_kamsoft.Name = "tb_kamsoft"
        Me.tb_kamsoft.Size = New System.Drawing.Size(985, 375)
        Me.tb_kamsoft.TabIndex = 3
        Me.tb_kamsoft.Text = "Ustawienia Kamsoft"
        Me.tb_kamsoft.UseVisualStyleBackColor = True
        '
        'lk_Kamsoft_RachBank
        '
        Me.lk_Kamsoft_RachBank.AutoSize = True
        Me.lk_Kamsoft_RachBank.LinkColor = System.Drawing.Color.Black
        Me.lk_Kamsoft_RachBank.Location = New System.Drawing.Point(246, 271)
        Me.lk_Kamsoft_RachBank.MaximumSize = New System.Drawing.Size(705, 40)
        Me.lk_Kamsoft_RachBank.Name = "lk_Kamsoft_RachBank"
        Me.lk_Kamsoft_RachBank.Size = New System.Drawing.Size(45, 13)
        Me.lk_Kamsoft_RachBank.TabIndex = 15
        Me.lk_Kamsoft_RachBank.TabStop = True
        Me.lk_Kamsoft_RachBank.Text = "Wybierz"
        '
        'lb_Kamsoft_RachBank
        '
        Me.lb_Kamsoft_RachBank.AutoSize = True
        Me.lb_Kamsoft_RachBank.Location = New System.Drawing.Point(10, 271)
        Me.lb_Kamsoft_RachBank.Name = "lb_Kamsoft_RachBank"
        Me.lb_Kamsoft_RachBank.Size = New System.Drawing.Size(209, 13)
        Me.lb_Kamsoft_RachBank.TabIndex = 14
        Me.lb_Kamsoft_RachBank.Text = "Rachunki bankowe pokazane na fakturze:"
        '
        'lb_Kamsoft_KodySeriiTermin
        '
        Me.lb_Kamsoft_KodySeriiTermin.AutoSize = True
        Me.lb_Kamsoft_KodySeriiTermin.Location = New System.Drawing.Point(10, 232)
        Me.lb_Kamsoft_KodySeriiTermin.Name = "lb_Kamsoft_KodySeriiTermin"
        Me.lb_Kamsoft_KodySeriiTermin.Size = New System.Drawing.Size(230, 13)
        Me.lb_Kamsoft_KodySeriiTermin.TabIndex = 12
        Me.lb_Kamsoft_KodySeriiTermin.Text = "Raportowanie kodów serii/Terminów ważności:"
        '
        'lk_Kamsoft_KodySeriiTermin
        '
        Me.lk_Kamsoft_KodySeriiTermin.AutoSize = True
        Me.lk_Kamsoft_KodySeriiTermin.LinkColor = System.Drawing.Color.Black
        Me.lk_Kamsoft_KodySeriiTermin.Location = New System.Drawing.Point(246, 232)
        Me.lk_Kamsoft_KodySeriiTermin.MaximumSize = New System.Drawing.Size(705, 40)
        Me.lk_Kamsoft_KodySeriiTermin.Name = "lk_Kamsoft_KodySeriiTermin"
        Me.lk_Kamsoft_KodySeriiTermin.Size = New System.Drawing.Size(45, 13)
        Me.lk_Kamsoft_KodySeriiTermin.TabIndex = 13
        Me.lk_Kamsoft_KodySeriiTermin.TabStop = True
        Me.lk_Kamsoft_KodySeriiTermin.Text = "Wybierz"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(638, 137)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(172, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Symbol max 6 znaków (opcjonalny)"
        '
        'tx_kam_poleFi
        '
        Me.tx_kam_poleFi.Location = New System.Drawing.Point(309, 134)
        Me.tx_kam_poleFi.Name = "tx_kam_poleFi"
        Me.tx_kam_poleFi.Size = New System.Drawing.Size(318, 20)
        Me.tx_kam_poleFi.TabIndex = 9
        '
        'lb_kam_poleFi
        '
        Me.lb_kam_poleFi.AutoSize = True
        Me.lb_kam_poleFi.Location = New System.Drawing.Point(10, 137)
        Me.lb_kam_poleFi.Name = "lb_kam_poleFi"
        Me.lb_kam_poleFi.Size = New System.Drawing.Size(220, 13)
        Me.lb_kam_poleFi.TabIndex = 8
        Me.lb_kam_poleFi.Text = "Symbol Sprzedawcy Identyfikator KAMSOFT:"
        '
        'lb_kam_poleKh2
        '
        Me.lb_kam_poleKh2.AutoSize = True
        Me.lb_kam_poleKh2.Location = New System.Drawing.Point(638, 112)
        Me.lb_kam_poleKh2.Name = "lb_kam_poleKh2"
        Me.lb_kam_poleKh2.Size = New System.Drawing.Size(172, 13)
        Me.lb_kam_poleKh2.TabIndex = 7
        Me.lb_kam_poleKh2.Text = "Symbol max 6 znaków (opcjonalny)"
        '
        'cmb_kam_poleTwKSZSA
        '
        Me.cmb_kam_poleTwKSZSA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_kam_poleTwKSZSA.FormattingEnabled = True
        Me.cmb_kam_poleTwKSZSA.Location = New System.Drawing.Point(309, 82)
        Me.cmb_kam_poleTwKSZSA.Name = "cmb_kam_poleTwKSZSA"
        Me.cmb_kam_poleTwKSZSA.Size = New System.Drawing.Size(318, 21)
        Me.cmb_kam_poleTwKSZSA.TabIndex = 4
        '
        'lb_kam_poleTwKSZSA
        '
        Me.lb_kam_poleTwKSZSA.AutoSize = True
        Me.lb_kam_poleTwKSZSA.Location = New System.Drawing.Point(10, 85)
        Me.lb_kam_poleTwKSZSA.Name = "lb_kam_poleTwKSZSA"
        Me.lb_kam_poleTwKSZSA.Size = New System.Drawing.Size(253, 13)
        Me.lb_kam_poleTwKSZSA.TabIndex = 3
        Me.lb_kam_poleTwKSZSA.Text = "Pole własne towarów z kodem w systemie KS-ZSA: "
        '
        'cmb_kam_poleKh
        '
        Me.cmb_kam_poleKh.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_kam_poleKh.FormattingEnabled = True
        Me.cmb_kam_poleKh.Location = New System.Drawing.Point(309, 108)
        Me.cmb_kam_poleKh.Name = "cmb_kam_poleKh"
        Me.cmb_kam_poleKh.Size = New System.Drawing.Size(318, 21)
        Me.cmb_kam_poleKh.TabIndex = 6
        '
        'lb_kam_poleKh
        '
        Me.lb_kam_poleKh.AutoSize = True
        Me.lb_kam_poleKh.Location = New System.Drawing.Point(10, 112)
        Me.lb_kam_poleKh.Name = "lb_kam_poleKh"
        Me.lb_kam_poleKh.Size = New System.Drawing.Size(245, 13)
        Me.lb_kam_poleKh.TabIndex = 5
        Me.lb_kam_poleKh.Text = "Pole własne Kontrahenta Identyfikator KAMSOFT:"
        '
        'ch_KamSoft_Transformata
        '
        Me.ch_KamSoft_Transformata.AutoSize = True
        Me.ch_KamSoft_Transformata.Location = New System.Drawing.Point(13, 210)
        Me.ch_KamSoft_Transformata.Name = "ch_KamSoft_Transformata"
        Me.ch_KamSoft_Transformata.Size = New System.Drawing.Size(545, 17)
        Me.ch_KamSoft_Transformata.TabIndex = 11
        Me.ch_KamSoft_Transformata.Text = "Dodaj do pliku transformatę XML, aby móc oglądać plik w przeglądarce (wyłącz aby " &
    "był mniejszy rozmiar pliku)"
        Me.ch_KamSoft_Transformata.UseVisualStyleBackColor = True
        '
        'lb_UstawKamsoft
        '
        Me.lb_UstawKamsoft.AutoSize = True
        Me.lb_UstawKamsoft.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_UstawKamsoft.Location = New System.Drawing.Point(9, 17)
        Me.lb_UstawKamsoft.Name = "lb_UstawKamsoft"
        Me.lb_UstawKamsoft.Size = New System.Drawing.Size(297, 20)
        Me.lb_UstawKamsoft.TabIndex = 0
        Me.lb_UstawKamsoft.Text = "Ustawienia dla eksportu do Kamsoft"
        '
        'cmb_kam_poleTwBLOZ
        '
        Me.cmb_kam_poleTwBLOZ.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_kam_poleTwBLOZ.FormattingEnabled = True
        Me.cmb_kam_poleTwBLOZ.Location = New System.Drawing.Point(309, 56)
        Me.cmb_kam_poleTwBLOZ.Name = "cmb_kam_poleTwBLOZ"
        Me.cmb_kam_poleTwBLOZ.Size = New System.Drawing.Size(318, 21)
        Me.cmb_kam_poleTwBLOZ.TabIndex = 2
        '
        'lb_kam_poleTw
        '
        Me.lb_kam_poleTw.AutoSize = True
        Me.lb_kam_poleTw.Location = New System.Drawing.Point(10, 59)
        Me.lb_kam_poleTw.Name = "lb_kam_poleTw"
        Me.lb_kam_poleTw.Size = New System.Drawing.Size(198, 13)
        Me.lb_kam_poleTw.TabIndex = 1
        Me.lb_kam_poleTw.Text = "Pole własne towarów z kodem BLOZ-7: "
        '
        'tb_INGFaktoring
        '
        Me.tb_INGFaktoring.Controls.Add(Me.ch_INGMnemonik)
        Me.tb_INGFaktoring.Controls.Add(Me.lk_INGCechaKh)
        Me.tb_INGFaktoring.Controls.Add(Me.tx_INGEmail)
        Me.tb_INGFaktoring.Controls.Add(Me.lb_INGEmail)
        Me.tb_INGFaktoring.Controls.Add(Me.cmb_INGOdbiorcaKh)
        Me.tb_INGFaktoring.Controls.Add(Me.lb_INGFaktorig_Info)
        Me.tb_INGFaktoring.Controls.Add(Me.lb_INGCechaKh)
        Me.tb_INGFaktoring.Controls.Add(Me.lb_INGOdbiorcaKh)
        Me.tb_INGFaktoring.Location = New System.Drawing.Point(4, 22)
        Me.tb_INGFaktoring.Name = "tb_INGFaktoring"
        Me.tb_INGFaktoring.Size = New System.Drawing.Size(985, 375)
        Me.tb_INGFaktoring.TabIndex = 4
        Me.tb_INGFaktoring.Text = "ING Faktoring"
        Me.tb_INGFaktoring.UseVisualStyleBackColor = True
        '
        'ch_INGMnemonik
        '
        Me.ch_INGMnemonik.AutoSize = True
        Me.ch_INGMnemonik.Location = New System.Drawing.Point(30, 158)
        Me.ch_INGMnemonik.Name = "ch_INGMnemonik"
        Me.ch_INGMnemonik.Size = New System.Drawing.Size(353, 17)
        Me.ch_INGMnemonik.TabIndex = 7
        Me.ch_INGMnemonik.Text = "Pomiń mnemonik dokumentu (FS/KFS) przy eksporcie numeru faktury"
        Me.ch_INGMnemonik.UseVisualStyleBackColor = True
        '
        'lk_INGCechaKh
        '
        Me.lk_INGCechaKh.AutoSize = True
        Me.lk_INGCechaKh.LinkColor = System.Drawing.Color.Black
        Me.lk_INGCechaKh.Location = New System.Drawing.Point(214, 95)
        Me.lk_INGCechaKh.Name = "lk_INGCechaKh"
        Me.lk_INGCechaKh.Size = New System.Drawing.Size(78, 13)
        Me.lk_INGCechaKh.TabIndex = 4
        Me.lk_INGCechaKh.TabStop = True
        Me.lk_INGCechaKh.Text = "Wybierz cechę"
        '
        'tx_INGEmail
        '
        Me.tx_INGEmail.Location = New System.Drawing.Point(217, 122)
        Me.tx_INGEmail.Name = "tx_INGEmail"
        Me.tx_INGEmail.Size = New System.Drawing.Size(318, 20)
        Me.tx_INGEmail.TabIndex = 6
        '
        'lb_INGEmail
        '
        Me.lb_INGEmail.AutoSize = True
        Me.lb_INGEmail.Location = New System.Drawing.Point(27, 125)
        Me.lb_INGEmail.Name = "lb_INGEmail"
        Me.lb_INGEmail.Size = New System.Drawing.Size(142, 13)
        Me.lb_INGEmail.TabIndex = 5
        Me.lb_INGEmail.Text = "Adres Email do wysyłki CSV:"
        '
        'cmb_INGOdbiorcaKh
        '
        Me.cmb_INGOdbiorcaKh.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_INGOdbiorcaKh.FormattingEnabled = True
        Me.cmb_INGOdbiorcaKh.Location = New System.Drawing.Point(217, 62)
        Me.cmb_INGOdbiorcaKh.Name = "cmb_INGOdbiorcaKh"
        Me.cmb_INGOdbiorcaKh.Size = New System.Drawing.Size(318, 21)
        Me.cmb_INGOdbiorcaKh.TabIndex = 2
        '
        'lb_INGFaktorig_Info
        '
        Me.lb_INGFaktorig_Info.AutoSize = True
        Me.lb_INGFaktorig_Info.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_INGFaktorig_Info.Location = New System.Drawing.Point(26, 16)
        Me.lb_INGFaktorig_Info.Name = "lb_INGFaktorig_Info"
        Me.lb_INGFaktorig_Info.Size = New System.Drawing.Size(344, 20)
        Me.lb_INGFaktorig_Info.TabIndex = 0
        Me.lb_INGFaktorig_Info.Text = "Ustawienia dla eksportu do ING Faktoring"
        '
        'lb_INGCechaKh
        '
        Me.lb_INGCechaKh.AutoSize = True
        Me.lb_INGCechaKh.Location = New System.Drawing.Point(27, 95)
        Me.lb_INGCechaKh.Name = "lb_INGCechaKh"
        Me.lb_INGCechaKh.Size = New System.Drawing.Size(171, 13)
        Me.lb_INGCechaKh.TabIndex = 3
        Me.lb_INGCechaKh.Text = "Domyślny filtr Ccechy Kontrahenta:"
        '
        'lb_INGOdbiorcaKh
        '
        Me.lb_INGOdbiorcaKh.AutoSize = True
        Me.lb_INGOdbiorcaKh.Location = New System.Drawing.Point(27, 65)
        Me.lb_INGOdbiorcaKh.Name = "lb_INGOdbiorcaKh"
        Me.lb_INGOdbiorcaKh.Size = New System.Drawing.Size(105, 13)
        Me.lb_INGOdbiorcaKh.TabIndex = 1
        Me.lb_INGOdbiorcaKh.Text = "Nr Odbiorcy dla ING:"
        '
        'bt_anuluj
        '
        Me.bt_anuluj.Image = Global.MelreDex.My.Resources.Resources.Delete_16x16
        Me.bt_anuluj.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_anuluj.Location = New System.Drawing.Point(851, 419)
        Me.bt_anuluj.Name = "bt_anuluj"
        Me.bt_anuluj.Size = New System.Drawing.Size(102, 30)
        Me.bt_anuluj.TabIndex = 2
        Me.bt_anuluj.Text = "&Anuluj"
        Me.bt_anuluj.UseVisualStyleBackColor = True
        '
        'bt_zapisz
        '
        Me.bt_zapisz.Image = Global.MelreDex.My.Resources.Resources.Check_16x16
        Me.bt_zapisz.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_zapisz.Location = New System.Drawing.Point(743, 419)
        Me.bt_zapisz.Name = "bt_zapisz"
        Me.bt_zapisz.Size = New System.Drawing.Size(102, 30)
        Me.bt_zapisz.TabIndex = 1
        Me.bt_zapisz.Text = "&Zapisz"
        Me.bt_zapisz.UseVisualStyleBackColor = True
        '
        'fm_konfiguracja
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(993, 461)
        Me.Controls.Add(Me.tbc)
        Me.Controls.Add(Me.bt_anuluj)
        Me.Controls.Add(Me.bt_zapisz)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fm_konfiguracja"
        Me.Text = "Konfiguracja programu"
        Me.tbc.ResumeLayout(False)
        Me.tb_ogolne.ResumeLayout(False)
        Me.tb_ogolne.PerformLayout()
        Me.gr_Formaty.ResumeLayout(False)
        Me.gr_Formaty.PerformLayout()
        Me.tb_intermarche.ResumeLayout(False)
        Me.tb_intermarche.PerformLayout()
        Me.tb_edixml.ResumeLayout(False)
        Me.tb_edixml.PerformLayout()
        Me.tb_kamsoft.ResumeLayout(False)
        Me.tb_kamsoft.PerformLayout()
        Me.tb_INGFaktoring.ResumeLayout(False)
        Me.tb_INGFaktoring.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents bt_zapisz As Button
    Friend WithEvents bt_anuluj As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents lb_katalogExp As Label
    Friend WithEvents cmb_IM_polekh As ComboBox
    Friend WithEvents tx_katalogExp As TextBox
    Friend WithEvents bt_katalog As Button
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents Label3 As Label
    Friend WithEvents tx_IM_kod_dostawcy As TextBox
    Friend WithEvents tbc As TabControl
    Friend WithEvents tb_ogolne As TabPage
    Friend WithEvents tb_intermarche As TabPage
    Friend WithEvents tb_edixml As TabPage
    Friend WithEvents tb_kamsoft As TabPage
    Friend WithEvents lb_WyswietlanieKolumn As Label
    Friend WithEvents ch_KUwagi As CheckBox
    Friend WithEvents ch_KFlaga As CheckBox
    Friend WithEvents ch_KKategoria As CheckBox
    Friend WithEvents ch_KStatusDok As CheckBox
    Friend WithEvents lb_IneterMarche As Label
    Friend WithEvents lb_UstawEDI As Label
    Friend WithEvents cmb_EDI_polekh As ComboBox
    Friend WithEvents tx_EDI_ILNSprzed As TextBox
    Friend WithEvents lb_EDI_polekh As Label
    Friend WithEvents lb_EDI_ILNSprzed As Label
    Friend WithEvents lb_UstawKamsoft As Label
    Friend WithEvents cmb_kam_poleTwBLOZ As ComboBox
    Friend WithEvents lb_kam_poleTw As Label
    Friend WithEvents cmb_DomyslEksp As ComboBox
    Friend WithEvents lb_DomyslEksp As Label
    Friend WithEvents ch_KasujPlikiEmail As CheckBox
    Friend WithEvents cmb_PoleWlasneEmail As ComboBox
    Friend WithEvents lb_PoleWlasneEmail As Label
    Friend WithEvents tx_poleEmail_INFO As TextBox
    Friend WithEvents ch_KamSoft_Transformata As CheckBox
    Friend WithEvents cmb_kam_poleKh As ComboBox
    Friend WithEvents lb_kam_poleKh As Label
    Friend WithEvents ch_oznaczKategoria As CheckBox
    Friend WithEvents ch_oznaczFlaga As CheckBox
    Friend WithEvents cmb_oznaczKategoria As ComboBox
    Friend WithEvents cmb_oznaczFlaga As ComboBox
    Friend WithEvents lk_StworzKategorie As LinkLabel
    Friend WithEvents lk_StworzFlage As LinkLabel
    Friend WithEvents gr_Formaty As GroupBox
    Friend WithEvents ch_formatTarkus As CheckBox
    Friend WithEvents ch_FormatKamsoft As CheckBox
    Friend WithEvents ch_FormatIntermarche As CheckBox
    Friend WithEvents cmb_kam_poleTwKSZSA As ComboBox
    Friend WithEvents lb_kam_poleTwKSZSA As Label
    Friend WithEvents lb_kam_poleKh2 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents tx_kam_poleFi As TextBox
    Friend WithEvents lb_kam_poleFi As Label
    Friend WithEvents lb_Kamsoft_KodySeriiTermin As Label
    Friend WithEvents lk_Kamsoft_KodySeriiTermin As LinkLabel
    Friend WithEvents lk_Kamsoft_RachBank As LinkLabel
    Friend WithEvents lb_Kamsoft_RachBank As Label
    Friend WithEvents ch_FormatINGFaktoring As CheckBox
    Friend WithEvents tb_INGFaktoring As TabPage
    Friend WithEvents lb_INGFaktorig_Info As Label
    Friend WithEvents lb_INGCechaKh As Label
    Friend WithEvents lb_INGOdbiorcaKh As Label
    Friend WithEvents cmb_INGOdbiorcaKh As ComboBox
    Friend WithEvents tx_INGEmail As TextBox
    Friend WithEvents lb_INGEmail As Label
    Friend WithEvents lk_INGCechaKh As LinkLabel
    Friend WithEvents ch_INGMnemonik As CheckBox
End Class
