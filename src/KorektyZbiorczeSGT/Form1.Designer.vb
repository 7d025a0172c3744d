Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelKFSPojDown = New System.Windows.Forms.Panel()
        Me.lb_SumaRabat = New System.Windows.Forms.Label()
        Me.lb_SumaWart = New System.Windows.Forms.Label()
        Me.lb_IloscDok = New System.Windows.Forms.Label()
        Me.lk_ZaznaczDok = New System.Windows.Forms.LinkLabel()
        Me.CMnu_Zaznacz = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ZaznaczWszystkieToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OdznaczWszystkieToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.OdwrocZaznacznieToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.WybierzZaznaczoneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ProgramToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SprawdzenieWykasowanychKorektToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.KonfiguracjaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.WyjscieToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PomocToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InstrukcjaObsługiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.OProgramieToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SS1 = New System.Windows.Forms.StatusStrip()
        Me.lb_status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.pg1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.lb_Demo = New System.Windows.Forms.Label()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.lb_waluta = New System.Windows.Forms.Label()
        Me.lk_Waluta = New System.Windows.Forms.LinkLabel()
        Me.ch_RozliczKorekte = New System.Windows.Forms.CheckBox()
        Me.ch_KorektaGrupyTwarowe = New System.Windows.Forms.CheckBox()
        Me.ch_FakturyZKorektami = New System.Windows.Forms.CheckBox()
        Me.lk_RodzajTowarow = New System.Windows.Forms.LinkLabel()
        Me.lk_RodzajTowarowOpis = New System.Windows.Forms.Label()
        Me.lk_Tw_Poj_Lista = New System.Windows.Forms.LinkLabel()
        Me.lk_Tw_Poj_wybor = New System.Windows.Forms.LinkLabel()
        Me.ch_Tw_Poj_Wersja = New System.Windows.Forms.CheckBox()
        Me.lb_InfoTowary = New System.Windows.Forms.Label()
        Me.lk_Tw_Grupa_Lista = New System.Windows.Forms.LinkLabel()
        Me.lk_Tw_Grupa_Wersja = New System.Windows.Forms.LinkLabel()
        Me.ch_Tw_Grupa_Wersja = New System.Windows.Forms.CheckBox()
        Me.lk_Tw_Cecha_Lista = New System.Windows.Forms.LinkLabel()
        Me.lk_Tw_Cecha_Wersja = New System.Windows.Forms.LinkLabel()
        Me.ch_Tw_Cecha_Wersja = New System.Windows.Forms.CheckBox()
        Me.lb_Okres = New System.Windows.Forms.Label()
        Me.lk_Okres = New System.Windows.Forms.LinkLabel()
        Me.ch_EdytujKorektePoWystawieniu = New System.Windows.Forms.CheckBox()
        Me.lk_MagazynDST = New System.Windows.Forms.LinkLabel()
        Me.lb_MagazynDST = New System.Windows.Forms.Label()
        Me.lb_PowodKorekty = New System.Windows.Forms.Label()
        Me.lk_PowodKorekty = New System.Windows.Forms.LinkLabel()
        Me.lb_UslugaKorekta = New System.Windows.Forms.Label()
        Me.lk_UslugaKorekta = New System.Windows.Forms.LinkLabel()
        Me.lb_MagazynySRC = New System.Windows.Forms.Label()
        Me.lk_MagazynySRC = New System.Windows.Forms.LinkLabel()
        Me.PanelPojedynczyKH = New System.Windows.Forms.Panel()
        Me.tx_Adres = New System.Windows.Forms.TextBox()
        Me.lb_Adres = New System.Windows.Forms.Label()
        Me.lb_symbol = New System.Windows.Forms.Label()
        Me.tx_GTnazwa = New System.Windows.Forms.TextBox()
        Me.lb_GTNazwa = New System.Windows.Forms.Label()
        Me.tx_prc = New System.Windows.Forms.TextBox()
        Me.lb_prc = New System.Windows.Forms.Label()
        Me.PanelZbiorczyKH = New System.Windows.Forms.Panel()
        Me.lk_Kh_Poj_Lista = New System.Windows.Forms.LinkLabel()
        Me.lk_Kh_Grupa_Lista = New System.Windows.Forms.LinkLabel()
        Me.lk_Kh_Poj_wybor = New System.Windows.Forms.LinkLabel()
        Me.ch_Kh_Poj_Wersja = New System.Windows.Forms.CheckBox()
        Me.lk_Kh_Grupa_Wersja = New System.Windows.Forms.LinkLabel()
        Me.ch_Kh_Grupa_Wersja = New System.Windows.Forms.CheckBox()
        Me.lk_Kh_Cecha_Lista = New System.Windows.Forms.LinkLabel()
        Me.lk_Kh_Cecha_Wersja = New System.Windows.Forms.LinkLabel()
        Me.ch_Kh_Cecha_Wersja = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PanelRodzajKorekt = New System.Windows.Forms.Panel()
        Me.ch_KorOdbiorca = New System.Windows.Forms.CheckBox()
        Me.dtk = New System.Windows.Forms.DateTimePicker()
        Me.lb_dtk = New System.Windows.Forms.Label()
        Me.lb_RozneWaluty = New System.Windows.Forms.Label()
        Me.lb_prc_info = New System.Windows.Forms.Label()
        Me.bt_Wystaw = New System.Windows.Forms.Button()
        Me.bt_Wylicz = New System.Windows.Forms.Button()
        Me.rb_KFSWieleKh = New System.Windows.Forms.RadioButton()
        Me.rb_KFSPoj = New System.Windows.Forms.RadioButton()
        Me.dgv_dok = New System.Windows.Forms.DataGridView()
        Me.pic_NowaWersja = New System.Windows.Forms.PictureBox()
        Me.PanelKFSPojDown.SuspendLayout()
        Me.CMnu_Zaznacz.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SS1.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        Me.PanelPojedynczyKH.SuspendLayout()
        Me.PanelZbiorczyKH.SuspendLayout()
        Me.PanelRodzajKorekt.SuspendLayout()
        CType(Me.dgv_dok, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic_NowaWersja, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'PanelKFSPojDown
        '
        Me.PanelKFSPojDown.BackColor = System.Drawing.Color.White
        Me.PanelKFSPojDown.Controls.Add(Me.lb_SumaRabat)
        Me.PanelKFSPojDown.Controls.Add(Me.lb_SumaWart)
        Me.PanelKFSPojDown.Controls.Add(Me.lb_IloscDok)
        Me.PanelKFSPojDown.Controls.Add(Me.lk_ZaznaczDok)
        Me.PanelKFSPojDown.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelKFSPojDown.ForeColor = System.Drawing.Color.Black
        Me.PanelKFSPojDown.Location = New System.Drawing.Point(0, 634)
        Me.PanelKFSPojDown.Name = "PanelKFSPojDown"
        Me.PanelKFSPojDown.Size = New System.Drawing.Size(1007, 25)
        Me.PanelKFSPojDown.TabIndex = 5
        '
        'lb_SumaRabat
        '
        Me.lb_SumaRabat.AutoSize = True
        Me.lb_SumaRabat.Location = New System.Drawing.Point(649, 5)
        Me.lb_SumaRabat.Name = "lb_SumaRabat"
        Me.lb_SumaRabat.Size = New System.Drawing.Size(228, 13)
        Me.lb_SumaRabat.TabIndex = 6
        Me.lb_SumaRabat.Text = "Wartość rabatu zaznaczonych pozycji [PLN]: 0"
        '
        'lb_SumaWart
        '
        Me.lb_SumaWart.AutoSize = True
        Me.lb_SumaWart.Location = New System.Drawing.Point(293, 5)
        Me.lb_SumaWart.Name = "lb_SumaWart"
        Me.lb_SumaWart.Size = New System.Drawing.Size(222, 13)
        Me.lb_SumaWart.TabIndex = 5
        Me.lb_SumaWart.Text = "Wartość netto zaznaczonych pozycji [PLN]: 0"
        '
        'lb_IloscDok
        '
        Me.lb_IloscDok.AutoSize = True
        Me.lb_IloscDok.Location = New System.Drawing.Point(97, 5)
        Me.lb_IloscDok.Name = "lb_IloscDok"
        Me.lb_IloscDok.Size = New System.Drawing.Size(105, 13)
        Me.lb_IloscDok.TabIndex = 4
        Me.lb_IloscDok.Text = "Ilość dokumentów: 0"
        '
        'lk_ZaznaczDok
        '
        Me.lk_ZaznaczDok.AutoSize = True
        Me.lk_ZaznaczDok.LinkColor = System.Drawing.Color.Black
        Me.lk_ZaznaczDok.Location = New System.Drawing.Point(3, 5)
        Me.lk_ZaznaczDok.MaximumSize = New System.Drawing.Size(670, 0)
        Me.lk_ZaznaczDok.Name = "lk_ZaznaczDok"
        Me.lk_ZaznaczDok.Size = New System.Drawing.Size(48, 13)
        Me.lk_ZaznaczDok.TabIndex = 0
        Me.lk_ZaznaczDok.TabStop = True
        Me.lk_ZaznaczDok.Text = "Zaznacz"
        '
        'CMnu_Zaznacz
        '
        Me.CMnu_Zaznacz.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ZaznaczWszystkieToolStripMenuItem, Me.OdznaczWszystkieToolStripMenuItem, Me.ToolStripSeparator2, Me.OdwrocZaznacznieToolStripMenuItem, Me.ToolStripSeparator3, Me.WybierzZaznaczoneToolStripMenuItem})
        Me.CMnu_Zaznacz.Name = "CMnu_Zaznacz"
        Me.CMnu_Zaznacz.Size = New System.Drawing.Size(180, 104)
        '
        'ZaznaczWszystkieToolStripMenuItem
        '
        Me.ZaznaczWszystkieToolStripMenuItem.Name = "ZaznaczWszystkieToolStripMenuItem"
        Me.ZaznaczWszystkieToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.ZaznaczWszystkieToolStripMenuItem.Text = "&Zaznacz Wszystkie"
        '
        'OdznaczWszystkieToolStripMenuItem
        '
        Me.OdznaczWszystkieToolStripMenuItem.Name = "OdznaczWszystkieToolStripMenuItem"
        Me.OdznaczWszystkieToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.OdznaczWszystkieToolStripMenuItem.Text = "&Odznacz Wszystkie"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(176, 6)
        '
        'OdwrocZaznacznieToolStripMenuItem
        '
        Me.OdwrocZaznacznieToolStripMenuItem.Name = "OdwrocZaznacznieToolStripMenuItem"
        Me.OdwrocZaznacznieToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.OdwrocZaznacznieToolStripMenuItem.Text = "Odw&róć zaznacznie"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(176, 6)
        '
        'WybierzZaznaczoneToolStripMenuItem
        '
        Me.WybierzZaznaczoneToolStripMenuItem.Name = "WybierzZaznaczoneToolStripMenuItem"
        Me.WybierzZaznaczoneToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.WybierzZaznaczoneToolStripMenuItem.Text = "Wybierz z&aznaczone"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.BackColor = System.Drawing.SystemColors.Control
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ProgramToolStripMenuItem, Me.PomocToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1007, 24)
        Me.MenuStrip1.TabIndex = 7
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ProgramToolStripMenuItem
        '
        Me.ProgramToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SprawdzenieWykasowanychKorektToolStripMenuItem, Me.ToolStripSeparator4, Me.KonfiguracjaToolStripMenuItem, Me.ToolStripSeparator1, Me.WyjscieToolStripMenuItem})
        Me.ProgramToolStripMenuItem.Name = "ProgramToolStripMenuItem"
        Me.ProgramToolStripMenuItem.Size = New System.Drawing.Size(65, 20)
        Me.ProgramToolStripMenuItem.Text = "&Program"
        '
        'SprawdzenieWykasowanychKorektToolStripMenuItem
        '
        Me.SprawdzenieWykasowanychKorektToolStripMenuItem.Name = "SprawdzenieWykasowanychKorektToolStripMenuItem"
        Me.SprawdzenieWykasowanychKorektToolStripMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.SprawdzenieWykasowanychKorektToolStripMenuItem.Text = "Sprawdzenie w&ykasowanych korekt"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(256, 6)
        '
        'KonfiguracjaToolStripMenuItem
        '
        Me.KonfiguracjaToolStripMenuItem.Image = My.Resources.Resources.Settings_16x16
        Me.KonfiguracjaToolStripMenuItem.Name = "KonfiguracjaToolStripMenuItem"
        Me.KonfiguracjaToolStripMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.KonfiguracjaToolStripMenuItem.Text = "&Konfiguracja"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(256, 6)
        '
        'WyjscieToolStripMenuItem
        '
        Me.WyjscieToolStripMenuItem.Image = My.Resources.Resources.Log_Out_16x16
        Me.WyjscieToolStripMenuItem.Name = "WyjscieToolStripMenuItem"
        Me.WyjscieToolStripMenuItem.Size = New System.Drawing.Size(259, 22)
        Me.WyjscieToolStripMenuItem.Text = "&Wyjście"
        '
        'PomocToolStripMenuItem
        '
        Me.PomocToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InstrukcjaObsługiToolStripMenuItem, Me.ToolStripSeparator5, Me.OProgramieToolStripMenuItem})
        Me.PomocToolStripMenuItem.Name = "PomocToolStripMenuItem"
        Me.PomocToolStripMenuItem.Size = New System.Drawing.Size(57, 20)
        Me.PomocToolStripMenuItem.Text = "P&omoc"
        '
        'InstrukcjaObsługiToolStripMenuItem
        '
        Me.InstrukcjaObsługiToolStripMenuItem.Name = "InstrukcjaObsługiToolStripMenuItem"
        Me.InstrukcjaObsługiToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.InstrukcjaObsługiToolStripMenuItem.Text = "&Instrukcja obsługi"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(164, 6)
        '
        'OProgramieToolStripMenuItem
        '
        Me.OProgramieToolStripMenuItem.Image = My.Resources.Resources.Help_16x16
        Me.OProgramieToolStripMenuItem.Name = "OProgramieToolStripMenuItem"
        Me.OProgramieToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.OProgramieToolStripMenuItem.Text = "O pro&gramie"
        '
        'SS1
        '
        Me.SS1.BackColor = System.Drawing.SystemColors.Control
        Me.SS1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lb_status, Me.pg1})
        Me.SS1.Location = New System.Drawing.Point(0, 659)
        Me.SS1.Name = "SS1"
        Me.SS1.Size = New System.Drawing.Size(1007, 22)
        Me.SS1.TabIndex = 6
        Me.SS1.Text = "StatusStrip1"
        '
        'lb_status
        '
        Me.lb_status.Name = "lb_status"
        Me.lb_status.Size = New System.Drawing.Size(64, 17)
        Me.lb_status.Text = "Zaloguj się"
        '
        'pg1
        '
        Me.pg1.Name = "pg1"
        Me.pg1.Size = New System.Drawing.Size(200, 16)
        Me.pg1.Visible = False
        '
        'lb_Demo
        '
        Me.lb_Demo.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lb_Demo.AutoSize = True
        Me.lb_Demo.BackColor = System.Drawing.SystemColors.Control
        Me.lb_Demo.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_Demo.ForeColor = System.Drawing.Color.OrangeRed
        Me.lb_Demo.Location = New System.Drawing.Point(412, 0)
        Me.lb_Demo.Name = "lb_Demo"
        Me.lb_Demo.Size = New System.Drawing.Size(141, 24)
        Me.lb_Demo.TabIndex = 0
        Me.lb_Demo.Text = "Wersja DEMO"
        '
        'PanelTop
        '
        Me.PanelTop.BackColor = System.Drawing.SystemColors.Control
        Me.PanelTop.Controls.Add(Me.lb_waluta)
        Me.PanelTop.Controls.Add(Me.lk_Waluta)
        Me.PanelTop.Controls.Add(Me.ch_RozliczKorekte)
        Me.PanelTop.Controls.Add(Me.ch_KorektaGrupyTwarowe)
        Me.PanelTop.Controls.Add(Me.ch_FakturyZKorektami)
        Me.PanelTop.Controls.Add(Me.lk_RodzajTowarow)
        Me.PanelTop.Controls.Add(Me.lk_RodzajTowarowOpis)
        Me.PanelTop.Controls.Add(Me.lk_Tw_Poj_Lista)
        Me.PanelTop.Controls.Add(Me.lk_Tw_Poj_wybor)
        Me.PanelTop.Controls.Add(Me.ch_Tw_Poj_Wersja)
        Me.PanelTop.Controls.Add(Me.lb_InfoTowary)
        Me.PanelTop.Controls.Add(Me.lk_Tw_Grupa_Lista)
        Me.PanelTop.Controls.Add(Me.lk_Tw_Grupa_Wersja)
        Me.PanelTop.Controls.Add(Me.ch_Tw_Grupa_Wersja)
        Me.PanelTop.Controls.Add(Me.lk_Tw_Cecha_Lista)
        Me.PanelTop.Controls.Add(Me.lk_Tw_Cecha_Wersja)
        Me.PanelTop.Controls.Add(Me.ch_Tw_Cecha_Wersja)
        Me.PanelTop.Controls.Add(Me.lb_Okres)
        Me.PanelTop.Controls.Add(Me.lk_Okres)
        Me.PanelTop.Controls.Add(Me.ch_EdytujKorektePoWystawieniu)
        Me.PanelTop.Controls.Add(Me.lk_MagazynDST)
        Me.PanelTop.Controls.Add(Me.lb_MagazynDST)
        Me.PanelTop.Controls.Add(Me.lb_PowodKorekty)
        Me.PanelTop.Controls.Add(Me.lk_PowodKorekty)
        Me.PanelTop.Controls.Add(Me.lb_UslugaKorekta)
        Me.PanelTop.Controls.Add(Me.lk_UslugaKorekta)
        Me.PanelTop.Controls.Add(Me.lb_MagazynySRC)
        Me.PanelTop.Controls.Add(Me.lk_MagazynySRC)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 24)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(1007, 175)
        Me.PanelTop.TabIndex = 0
        '
        'lb_waluta
        '
        Me.lb_waluta.AutoSize = True
        Me.lb_waluta.Location = New System.Drawing.Point(8, 72)
        Me.lb_waluta.Name = "lb_waluta"
        Me.lb_waluta.Size = New System.Drawing.Size(100, 13)
        Me.lb_waluta.TabIndex = 6
        Me.lb_waluta.Text = "Waluta dokumentu:"
        '
        'lk_Waluta
        '
        Me.lk_Waluta.AutoSize = True
        Me.lk_Waluta.LinkColor = System.Drawing.Color.Black
        Me.lk_Waluta.Location = New System.Drawing.Point(202, 72)
        Me.lk_Waluta.Name = "lk_Waluta"
        Me.lk_Waluta.Size = New System.Drawing.Size(79, 13)
        Me.lk_Waluta.TabIndex = 7
        Me.lk_Waluta.TabStop = True
        Me.lk_Waluta.Text = "Wybierz walutę"
        '
        'ch_RozliczKorekte
        '
        Me.ch_RozliczKorekte.AutoSize = True
        Me.ch_RozliczKorekte.Location = New System.Drawing.Point(686, 71)
        Me.ch_RozliczKorekte.Name = "ch_RozliczKorekte"
        Me.ch_RozliczKorekte.Size = New System.Drawing.Size(223, 17)
        Me.ch_RozliczKorekte.TabIndex = 15
        Me.ch_RozliczKorekte.Text = "Rozlicz korektę z korygowanymi fakturami"
        Me.ch_RozliczKorekte.UseVisualStyleBackColor = True
        Me.ch_RozliczKorekte.Visible = False
        '
        'ch_KorektaGrupyTwarowe
        '
        Me.ch_KorektaGrupyTwarowe.AutoSize = True
        Me.ch_KorektaGrupyTwarowe.Location = New System.Drawing.Point(465, 71)
        Me.ch_KorektaGrupyTwarowe.Name = "ch_KorektaGrupyTwarowe"
        Me.ch_KorektaGrupyTwarowe.Size = New System.Drawing.Size(204, 17)
        Me.ch_KorektaGrupyTwarowe.TabIndex = 14
        Me.ch_KorektaGrupyTwarowe.Text = "Korekta w rozbicu na grupy towarowe"
        Me.ch_KorektaGrupyTwarowe.UseVisualStyleBackColor = True
        '
        'ch_FakturyZKorektami
        '
        Me.ch_FakturyZKorektami.AutoSize = True
        Me.ch_FakturyZKorektami.Location = New System.Drawing.Point(686, 51)
        Me.ch_FakturyZKorektami.Name = "ch_FakturyZKorektami"
        Me.ch_FakturyZKorektami.Size = New System.Drawing.Size(303, 17)
        Me.ch_FakturyZKorektami.TabIndex = 13
        Me.ch_FakturyZKorektami.Text = "Uwzględnij faktury do których wystawiono korekty zbiorcze"
        Me.ch_FakturyZKorektami.UseVisualStyleBackColor = True
        '
        'lk_RodzajTowarow
        '
        Me.lk_RodzajTowarow.AutoSize = True
        Me.lk_RodzajTowarow.LinkColor = System.Drawing.Color.Black
        Me.lk_RodzajTowarow.Location = New System.Drawing.Point(683, 98)
        Me.lk_RodzajTowarow.MaximumSize = New System.Drawing.Size(316, 13)
        Me.lk_RodzajTowarow.Name = "lk_RodzajTowarow"
        Me.lk_RodzajTowarow.Size = New System.Drawing.Size(176, 13)
        Me.lk_RodzajTowarow.TabIndex = 17
        Me.lk_RodzajTowarow.TabStop = True
        Me.lk_RodzajTowarow.Text = "Wybierz rodzaj Towarów do korekty"
        '
        'lk_RodzajTowarowOpis
        '
        Me.lk_RodzajTowarowOpis.AutoSize = True
        Me.lk_RodzajTowarowOpis.Location = New System.Drawing.Point(462, 98)
        Me.lk_RodzajTowarowOpis.Name = "lk_RodzajTowarowOpis"
        Me.lk_RodzajTowarowOpis.Size = New System.Drawing.Size(215, 13)
        Me.lk_RodzajTowarowOpis.TabIndex = 16
        Me.lk_RodzajTowarowOpis.Text = "Rodzaj towarów/usług branych pod uwagę:"
        '
        'lk_Tw_Poj_Lista
        '
        Me.lk_Tw_Poj_Lista.AutoSize = True
        Me.lk_Tw_Poj_Lista.Enabled = False
        Me.lk_Tw_Poj_Lista.LinkColor = System.Drawing.Color.Black
        Me.lk_Tw_Poj_Lista.Location = New System.Drawing.Point(253, 154)
        Me.lk_Tw_Poj_Lista.MaximumSize = New System.Drawing.Size(695, 0)
        Me.lk_Tw_Poj_Lista.Name = "lk_Tw_Poj_Lista"
        Me.lk_Tw_Poj_Lista.Size = New System.Drawing.Size(139, 13)
        Me.lk_Tw_Poj_Lista.TabIndex = 27
        Me.lk_Tw_Poj_Lista.TabStop = True
        Me.lk_Tw_Poj_Lista.Text = "Lista Tw Pojedyncze towary"
        '
        'lk_Tw_Poj_wybor
        '
        Me.lk_Tw_Poj_wybor.AutoSize = True
        Me.lk_Tw_Poj_wybor.Enabled = False
        Me.lk_Tw_Poj_wybor.LinkColor = System.Drawing.Color.Black
        Me.lk_Tw_Poj_wybor.Location = New System.Drawing.Point(27, 154)
        Me.lk_Tw_Poj_wybor.Name = "lk_Tw_Poj_wybor"
        Me.lk_Tw_Poj_wybor.Size = New System.Drawing.Size(193, 13)
        Me.lk_Tw_Poj_wybor.TabIndex = 26
        Me.lk_Tw_Poj_wybor.TabStop = True
        Me.lk_Tw_Poj_wybor.Text = "Wybierz Wersję Pojedynczych towarów"
        '
        'ch_Tw_Poj_Wersja
        '
        Me.ch_Tw_Poj_Wersja.AutoSize = True
        Me.ch_Tw_Poj_Wersja.Location = New System.Drawing.Point(11, 154)
        Me.ch_Tw_Poj_Wersja.Name = "ch_Tw_Poj_Wersja"
        Me.ch_Tw_Poj_Wersja.Size = New System.Drawing.Size(15, 14)
        Me.ch_Tw_Poj_Wersja.TabIndex = 25
        Me.ch_Tw_Poj_Wersja.UseVisualStyleBackColor = True
        '
        'lb_InfoTowary
        '
        Me.lb_InfoTowary.AutoSize = True
        Me.lb_InfoTowary.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_InfoTowary.Location = New System.Drawing.Point(8, 98)
        Me.lb_InfoTowary.Name = "lb_InfoTowary"
        Me.lb_InfoTowary.Size = New System.Drawing.Size(366, 13)
        Me.lb_InfoTowary.TabIndex = 18
        Me.lb_InfoTowary.Text = "Towary brane pod uwagę (brak zaznaczenia oznacza dowolny):"
        '
        'lk_Tw_Grupa_Lista
        '
        Me.lk_Tw_Grupa_Lista.AutoSize = True
        Me.lk_Tw_Grupa_Lista.Enabled = False
        Me.lk_Tw_Grupa_Lista.LinkColor = System.Drawing.Color.Black
        Me.lk_Tw_Grupa_Lista.Location = New System.Drawing.Point(253, 137)
        Me.lk_Tw_Grupa_Lista.MaximumSize = New System.Drawing.Size(695, 0)
        Me.lk_Tw_Grupa_Lista.Name = "lk_Tw_Grupa_Lista"
        Me.lk_Tw_Grupa_Lista.Size = New System.Drawing.Size(79, 13)
        Me.lk_Tw_Grupa_Lista.TabIndex = 24
        Me.lk_Tw_Grupa_Lista.TabStop = True
        Me.lk_Tw_Grupa_Lista.Text = "Lista Tw Grupa"
        '
        'lk_Tw_Grupa_Wersja
        '
        Me.lk_Tw_Grupa_Wersja.AutoSize = True
        Me.lk_Tw_Grupa_Wersja.Enabled = False
        Me.lk_Tw_Grupa_Wersja.LinkColor = System.Drawing.Color.Black
        Me.lk_Tw_Grupa_Wersja.Location = New System.Drawing.Point(27, 137)
        Me.lk_Tw_Grupa_Wersja.Name = "lk_Tw_Grupa_Wersja"
        Me.lk_Tw_Grupa_Wersja.Size = New System.Drawing.Size(113, 13)
        Me.lk_Tw_Grupa_Wersja.TabIndex = 23
        Me.lk_Tw_Grupa_Wersja.TabStop = True
        Me.lk_Tw_Grupa_Wersja.Text = "Wybierz Wersję Grupa"
        '
        'ch_Tw_Grupa_Wersja
        '
        Me.ch_Tw_Grupa_Wersja.AutoSize = True
        Me.ch_Tw_Grupa_Wersja.Location = New System.Drawing.Point(11, 137)
        Me.ch_Tw_Grupa_Wersja.Name = "ch_Tw_Grupa_Wersja"
        Me.ch_Tw_Grupa_Wersja.Size = New System.Drawing.Size(15, 14)
        Me.ch_Tw_Grupa_Wersja.TabIndex = 22
        Me.ch_Tw_Grupa_Wersja.UseVisualStyleBackColor = True
        '
        'lk_Tw_Cecha_Lista
        '
        Me.lk_Tw_Cecha_Lista.AutoSize = True
        Me.lk_Tw_Cecha_Lista.Enabled = False
        Me.lk_Tw_Cecha_Lista.LinkColor = System.Drawing.Color.Black
        Me.lk_Tw_Cecha_Lista.Location = New System.Drawing.Point(253, 120)
        Me.lk_Tw_Cecha_Lista.MaximumSize = New System.Drawing.Size(695, 0)
        Me.lk_Tw_Cecha_Lista.Name = "lk_Tw_Cecha_Lista"
        Me.lk_Tw_Cecha_Lista.Size = New System.Drawing.Size(81, 13)
        Me.lk_Tw_Cecha_Lista.TabIndex = 21
        Me.lk_Tw_Cecha_Lista.TabStop = True
        Me.lk_Tw_Cecha_Lista.Text = "Lista Tw Cecha"
        '
        'lk_Tw_Cecha_Wersja
        '
        Me.lk_Tw_Cecha_Wersja.AutoSize = True
        Me.lk_Tw_Cecha_Wersja.Enabled = False
        Me.lk_Tw_Cecha_Wersja.LinkColor = System.Drawing.Color.Black
        Me.lk_Tw_Cecha_Wersja.Location = New System.Drawing.Point(27, 120)
        Me.lk_Tw_Cecha_Wersja.Name = "lk_Tw_Cecha_Wersja"
        Me.lk_Tw_Cecha_Wersja.Size = New System.Drawing.Size(115, 13)
        Me.lk_Tw_Cecha_Wersja.TabIndex = 20
        Me.lk_Tw_Cecha_Wersja.TabStop = True
        Me.lk_Tw_Cecha_Wersja.Text = "Wybierz Wersję Cecha"
        '
        'ch_Tw_Cecha_Wersja
        '
        Me.ch_Tw_Cecha_Wersja.AutoSize = True
        Me.ch_Tw_Cecha_Wersja.Location = New System.Drawing.Point(11, 120)
        Me.ch_Tw_Cecha_Wersja.Name = "ch_Tw_Cecha_Wersja"
        Me.ch_Tw_Cecha_Wersja.Size = New System.Drawing.Size(15, 14)
        Me.ch_Tw_Cecha_Wersja.TabIndex = 19
        Me.ch_Tw_Cecha_Wersja.UseVisualStyleBackColor = True
        '
        'lb_Okres
        '
        Me.lb_Okres.AutoSize = True
        Me.lb_Okres.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_Okres.Location = New System.Drawing.Point(8, 51)
        Me.lb_Okres.Name = "lb_Okres"
        Me.lb_Okres.Size = New System.Drawing.Size(170, 13)
        Me.lb_Okres.TabIndex = 4
        Me.lb_Okres.Text = "Okres do wyliczenia korekty:"
        '
        'lk_Okres
        '
        Me.lk_Okres.AutoSize = True
        Me.lk_Okres.LinkColor = System.Drawing.Color.Black
        Me.lk_Okres.Location = New System.Drawing.Point(202, 51)
        Me.lk_Okres.Name = "lk_Okres"
        Me.lk_Okres.Size = New System.Drawing.Size(76, 13)
        Me.lk_Okres.TabIndex = 5
        Me.lk_Okres.TabStop = True
        Me.lk_Okres.Text = "Wybierz Okres"
        '
        'ch_EdytujKorektePoWystawieniu
        '
        Me.ch_EdytujKorektePoWystawieniu.AutoSize = True
        Me.ch_EdytujKorektePoWystawieniu.Location = New System.Drawing.Point(465, 50)
        Me.ch_EdytujKorektePoWystawieniu.Name = "ch_EdytujKorektePoWystawieniu"
        Me.ch_EdytujKorektePoWystawieniu.Size = New System.Drawing.Size(182, 17)
        Me.ch_EdytujKorektePoWystawieniu.TabIndex = 12
        Me.ch_EdytujKorektePoWystawieniu.Text = "Edytuj korektę po jej wystawieniu"
        Me.ch_EdytujKorektePoWystawieniu.UseVisualStyleBackColor = True
        '
        'lk_MagazynDST
        '
        Me.lk_MagazynDST.AutoSize = True
        Me.lk_MagazynDST.LinkColor = System.Drawing.Color.Black
        Me.lk_MagazynDST.Location = New System.Drawing.Point(711, 29)
        Me.lk_MagazynDST.MaximumSize = New System.Drawing.Size(290, 13)
        Me.lk_MagazynDST.Name = "lk_MagazynDST"
        Me.lk_MagazynDST.Size = New System.Drawing.Size(91, 13)
        Me.lk_MagazynDST.TabIndex = 11
        Me.lk_MagazynDST.TabStop = True
        Me.lk_MagazynDST.Text = "Wybierz Magazyn"
        '
        'lb_MagazynDST
        '
        Me.lb_MagazynDST.AutoSize = True
        Me.lb_MagazynDST.Location = New System.Drawing.Point(529, 29)
        Me.lb_MagazynDST.Name = "lb_MagazynDST"
        Me.lb_MagazynDST.Size = New System.Drawing.Size(171, 13)
        Me.lb_MagazynDST.TabIndex = 10
        Me.lb_MagazynDST.Text = "Magazyny do wystawienia korekty:"
        '
        'lb_PowodKorekty
        '
        Me.lb_PowodKorekty.AutoSize = True
        Me.lb_PowodKorekty.Location = New System.Drawing.Point(8, 29)
        Me.lb_PowodKorekty.Name = "lb_PowodKorekty"
        Me.lb_PowodKorekty.Size = New System.Drawing.Size(81, 13)
        Me.lb_PowodKorekty.TabIndex = 2
        Me.lb_PowodKorekty.Text = "Powód korekty:"
        '
        'lk_PowodKorekty
        '
        Me.lk_PowodKorekty.AutoSize = True
        Me.lk_PowodKorekty.LinkColor = System.Drawing.Color.Black
        Me.lk_PowodKorekty.Location = New System.Drawing.Point(202, 29)
        Me.lk_PowodKorekty.Name = "lk_PowodKorekty"
        Me.lk_PowodKorekty.Size = New System.Drawing.Size(134, 13)
        Me.lk_PowodKorekty.TabIndex = 3
        Me.lk_PowodKorekty.TabStop = True
        Me.lk_PowodKorekty.Text = "Wybierz Przyczynę korekty"
        '
        'lb_UslugaKorekta
        '
        Me.lb_UslugaKorekta.AutoSize = True
        Me.lb_UslugaKorekta.Location = New System.Drawing.Point(8, 9)
        Me.lb_UslugaKorekta.Name = "lb_UslugaKorekta"
        Me.lb_UslugaKorekta.Size = New System.Drawing.Size(194, 13)
        Me.lb_UslugaKorekta.TabIndex = 0
        Me.lb_UslugaKorekta.Text = "Usługa używana jako korekta zbiorcza:"
        '
        'lk_UslugaKorekta
        '
        Me.lk_UslugaKorekta.AutoSize = True
        Me.lk_UslugaKorekta.LinkColor = System.Drawing.Color.Black
        Me.lk_UslugaKorekta.Location = New System.Drawing.Point(202, 9)
        Me.lk_UslugaKorekta.Name = "lk_UslugaKorekta"
        Me.lk_UslugaKorekta.Size = New System.Drawing.Size(83, 13)
        Me.lk_UslugaKorekta.TabIndex = 1
        Me.lk_UslugaKorekta.TabStop = True
        Me.lk_UslugaKorekta.Text = "Wybierz Usługę"
        '
        'lb_MagazynySRC
        '
        Me.lb_MagazynySRC.AutoSize = True
        Me.lb_MagazynySRC.Location = New System.Drawing.Point(529, 9)
        Me.lb_MagazynySRC.Name = "lb_MagazynySRC"
        Me.lb_MagazynySRC.Size = New System.Drawing.Size(176, 13)
        Me.lb_MagazynySRC.TabIndex = 8
        Me.lb_MagazynySRC.Text = "Magazyny danych faktur sprzedaży:"
        '
        'lk_MagazynySRC
        '
        Me.lk_MagazynySRC.AutoSize = True
        Me.lk_MagazynySRC.LinkColor = System.Drawing.Color.Black
        Me.lk_MagazynySRC.Location = New System.Drawing.Point(711, 9)
        Me.lk_MagazynySRC.MaximumSize = New System.Drawing.Size(290, 13)
        Me.lk_MagazynySRC.Name = "lk_MagazynySRC"
        Me.lk_MagazynySRC.Size = New System.Drawing.Size(96, 13)
        Me.lk_MagazynySRC.TabIndex = 9
        Me.lk_MagazynySRC.TabStop = True
        Me.lk_MagazynySRC.Text = "Wybierz Magazyny"
        '
        'PanelPojedynczyKH
        '
        Me.PanelPojedynczyKH.BackColor = System.Drawing.SystemColors.Control
        Me.PanelPojedynczyKH.Controls.Add(Me.tx_Adres)
        Me.PanelPojedynczyKH.Controls.Add(Me.lb_Adres)
        Me.PanelPojedynczyKH.Controls.Add(Me.lb_symbol)
        Me.PanelPojedynczyKH.Controls.Add(Me.tx_GTnazwa)
        Me.PanelPojedynczyKH.Controls.Add(Me.lb_GTNazwa)
        Me.PanelPojedynczyKH.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelPojedynczyKH.Location = New System.Drawing.Point(0, 278)
        Me.PanelPojedynczyKH.Name = "PanelPojedynczyKH"
        Me.PanelPojedynczyKH.Size = New System.Drawing.Size(1007, 51)
        Me.PanelPojedynczyKH.TabIndex = 2
        '
        'tx_Adres
        '
        Me.tx_Adres.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tx_Adres.Location = New System.Drawing.Point(118, 31)
        Me.tx_Adres.Name = "tx_Adres"
        Me.tx_Adres.ReadOnly = True
        Me.tx_Adres.Size = New System.Drawing.Size(511, 13)
        Me.tx_Adres.TabIndex = 4
        Me.tx_Adres.Text = "Adres"
        '
        'lb_Adres
        '
        Me.lb_Adres.AutoSize = True
        Me.lb_Adres.Location = New System.Drawing.Point(8, 31)
        Me.lb_Adres.Name = "lb_Adres"
        Me.lb_Adres.Size = New System.Drawing.Size(37, 13)
        Me.lb_Adres.TabIndex = 3
        Me.lb_Adres.Text = "Adres:"
        '
        'lb_symbol
        '
        Me.lb_symbol.AutoSize = True
        Me.lb_symbol.Location = New System.Drawing.Point(649, 9)
        Me.lb_symbol.Name = "lb_symbol"
        Me.lb_symbol.Size = New System.Drawing.Size(65, 13)
        Me.lb_symbol.TabIndex = 2
        Me.lb_symbol.Text = "Symbol firmy"
        Me.lb_symbol.Visible = False
        '
        'tx_GTnazwa
        '
        Me.tx_GTnazwa.Location = New System.Drawing.Point(156, 6)
        Me.tx_GTnazwa.Name = "tx_GTnazwa"
        Me.tx_GTnazwa.Size = New System.Drawing.Size(473, 20)
        Me.tx_GTnazwa.TabIndex = 1
        '
        'lb_GTNazwa
        '
        Me.lb_GTNazwa.AutoSize = True
        Me.lb_GTNazwa.Location = New System.Drawing.Point(8, 9)
        Me.lb_GTNazwa.Name = "lb_GTNazwa"
        Me.lb_GTNazwa.Size = New System.Drawing.Size(146, 13)
        Me.lb_GTNazwa.TabIndex = 0
        Me.lb_GTNazwa.Text = "Nazwa Kontrahenta (płatnik):"
        '
        'tx_prc
        '
        Me.tx_prc.Location = New System.Drawing.Point(657, 9)
        Me.tx_prc.Name = "tx_prc"
        Me.tx_prc.Size = New System.Drawing.Size(72, 20)
        Me.tx_prc.TabIndex = 3
        '
        'lb_prc
        '
        Me.lb_prc.AutoSize = True
        Me.lb_prc.Location = New System.Drawing.Point(462, 12)
        Me.lb_prc.Name = "lb_prc"
        Me.lb_prc.Size = New System.Drawing.Size(186, 13)
        Me.lb_prc.TabIndex = 2
        Me.lb_prc.Text = "Procent korekty od obrotu [%] (0-100):"
        '
        'PanelZbiorczyKH
        '
        Me.PanelZbiorczyKH.BackColor = System.Drawing.SystemColors.Control
        Me.PanelZbiorczyKH.Controls.Add(Me.lk_Kh_Poj_Lista)
        Me.PanelZbiorczyKH.Controls.Add(Me.lk_Kh_Grupa_Lista)
        Me.PanelZbiorczyKH.Controls.Add(Me.lk_Kh_Poj_wybor)
        Me.PanelZbiorczyKH.Controls.Add(Me.ch_Kh_Poj_Wersja)
        Me.PanelZbiorczyKH.Controls.Add(Me.lk_Kh_Grupa_Wersja)
        Me.PanelZbiorczyKH.Controls.Add(Me.ch_Kh_Grupa_Wersja)
        Me.PanelZbiorczyKH.Controls.Add(Me.lk_Kh_Cecha_Lista)
        Me.PanelZbiorczyKH.Controls.Add(Me.lk_Kh_Cecha_Wersja)
        Me.PanelZbiorczyKH.Controls.Add(Me.ch_Kh_Cecha_Wersja)
        Me.PanelZbiorczyKH.Controls.Add(Me.Label1)
        Me.PanelZbiorczyKH.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelZbiorczyKH.Location = New System.Drawing.Point(0, 199)
        Me.PanelZbiorczyKH.Name = "PanelZbiorczyKH"
        Me.PanelZbiorczyKH.Size = New System.Drawing.Size(1007, 79)
        Me.PanelZbiorczyKH.TabIndex = 1
        Me.PanelZbiorczyKH.Visible = False
        '
        'lk_Kh_Poj_Lista
        '
        Me.lk_Kh_Poj_Lista.AutoSize = True
        Me.lk_Kh_Poj_Lista.Enabled = False
        Me.lk_Kh_Poj_Lista.LinkColor = System.Drawing.Color.Black
        Me.lk_Kh_Poj_Lista.Location = New System.Drawing.Point(284, 60)
        Me.lk_Kh_Poj_Lista.MaximumSize = New System.Drawing.Size(695, 0)
        Me.lk_Kh_Poj_Lista.Name = "lk_Kh_Poj_Lista"
        Me.lk_Kh_Poj_Lista.Size = New System.Drawing.Size(130, 13)
        Me.lk_Kh_Poj_Lista.TabIndex = 26
        Me.lk_Kh_Poj_Lista.TabStop = True
        Me.lk_Kh_Poj_Lista.Text = "Lista Kh Pojedyncze Firmy"
        '
        'lk_Kh_Grupa_Lista
        '
        Me.lk_Kh_Grupa_Lista.AutoSize = True
        Me.lk_Kh_Grupa_Lista.Enabled = False
        Me.lk_Kh_Grupa_Lista.LinkColor = System.Drawing.Color.Black
        Me.lk_Kh_Grupa_Lista.Location = New System.Drawing.Point(284, 43)
        Me.lk_Kh_Grupa_Lista.MaximumSize = New System.Drawing.Size(670, 0)
        Me.lk_Kh_Grupa_Lista.Name = "lk_Kh_Grupa_Lista"
        Me.lk_Kh_Grupa_Lista.Size = New System.Drawing.Size(77, 13)
        Me.lk_Kh_Grupa_Lista.TabIndex = 6
        Me.lk_Kh_Grupa_Lista.TabStop = True
        Me.lk_Kh_Grupa_Lista.Text = "Lista Kh Grupa"
        '
        'lk_Kh_Poj_wybor
        '
        Me.lk_Kh_Poj_wybor.AutoSize = True
        Me.lk_Kh_Poj_wybor.Enabled = False
        Me.lk_Kh_Poj_wybor.LinkColor = System.Drawing.Color.Black
        Me.lk_Kh_Poj_wybor.Location = New System.Drawing.Point(27, 60)
        Me.lk_Kh_Poj_wybor.Name = "lk_Kh_Poj_wybor"
        Me.lk_Kh_Poj_wybor.Size = New System.Drawing.Size(219, 13)
        Me.lk_Kh_Poj_wybor.TabIndex = 25
        Me.lk_Kh_Poj_wybor.TabStop = True
        Me.lk_Kh_Poj_wybor.Text = "Wybierz Wersję Pojedynczych Kontrahentów"
        '
        'ch_Kh_Poj_Wersja
        '
        Me.ch_Kh_Poj_Wersja.AutoSize = True
        Me.ch_Kh_Poj_Wersja.Location = New System.Drawing.Point(11, 60)
        Me.ch_Kh_Poj_Wersja.Name = "ch_Kh_Poj_Wersja"
        Me.ch_Kh_Poj_Wersja.Size = New System.Drawing.Size(15, 14)
        Me.ch_Kh_Poj_Wersja.TabIndex = 24
        Me.ch_Kh_Poj_Wersja.UseVisualStyleBackColor = True
        '
        'lk_Kh_Grupa_Wersja
        '
        Me.lk_Kh_Grupa_Wersja.AutoSize = True
        Me.lk_Kh_Grupa_Wersja.Enabled = False
        Me.lk_Kh_Grupa_Wersja.LinkColor = System.Drawing.Color.Black
        Me.lk_Kh_Grupa_Wersja.Location = New System.Drawing.Point(27, 43)
        Me.lk_Kh_Grupa_Wersja.Name = "lk_Kh_Grupa_Wersja"
        Me.lk_Kh_Grupa_Wersja.Size = New System.Drawing.Size(113, 13)
        Me.lk_Kh_Grupa_Wersja.TabIndex = 5
        Me.lk_Kh_Grupa_Wersja.TabStop = True
        Me.lk_Kh_Grupa_Wersja.Text = "Wybierz Wersję Grupa"
        '
        'ch_Kh_Grupa_Wersja
        '
        Me.ch_Kh_Grupa_Wersja.AutoSize = True
        Me.ch_Kh_Grupa_Wersja.Location = New System.Drawing.Point(11, 43)
        Me.ch_Kh_Grupa_Wersja.Name = "ch_Kh_Grupa_Wersja"
        Me.ch_Kh_Grupa_Wersja.Size = New System.Drawing.Size(15, 14)
        Me.ch_Kh_Grupa_Wersja.TabIndex = 4
        Me.ch_Kh_Grupa_Wersja.UseVisualStyleBackColor = True
        '
        'lk_Kh_Cecha_Lista
        '
        Me.lk_Kh_Cecha_Lista.AutoSize = True
        Me.lk_Kh_Cecha_Lista.Enabled = False
        Me.lk_Kh_Cecha_Lista.LinkColor = System.Drawing.Color.Black
        Me.lk_Kh_Cecha_Lista.Location = New System.Drawing.Point(284, 26)
        Me.lk_Kh_Cecha_Lista.MaximumSize = New System.Drawing.Size(670, 0)
        Me.lk_Kh_Cecha_Lista.Name = "lk_Kh_Cecha_Lista"
        Me.lk_Kh_Cecha_Lista.Size = New System.Drawing.Size(79, 13)
        Me.lk_Kh_Cecha_Lista.TabIndex = 3
        Me.lk_Kh_Cecha_Lista.TabStop = True
        Me.lk_Kh_Cecha_Lista.Text = "Lista Kh Cecha"
        '
        'lk_Kh_Cecha_Wersja
        '
        Me.lk_Kh_Cecha_Wersja.AutoSize = True
        Me.lk_Kh_Cecha_Wersja.Enabled = False
        Me.lk_Kh_Cecha_Wersja.LinkColor = System.Drawing.Color.Black
        Me.lk_Kh_Cecha_Wersja.Location = New System.Drawing.Point(27, 26)
        Me.lk_Kh_Cecha_Wersja.Name = "lk_Kh_Cecha_Wersja"
        Me.lk_Kh_Cecha_Wersja.Size = New System.Drawing.Size(115, 13)
        Me.lk_Kh_Cecha_Wersja.TabIndex = 2
        Me.lk_Kh_Cecha_Wersja.TabStop = True
        Me.lk_Kh_Cecha_Wersja.Text = "Wybierz Wersję Cecha"
        '
        'ch_Kh_Cecha_Wersja
        '
        Me.ch_Kh_Cecha_Wersja.AutoSize = True
        Me.ch_Kh_Cecha_Wersja.Location = New System.Drawing.Point(11, 25)
        Me.ch_Kh_Cecha_Wersja.Name = "ch_Kh_Cecha_Wersja"
        Me.ch_Kh_Cecha_Wersja.Size = New System.Drawing.Size(15, 14)
        Me.ch_Kh_Cecha_Wersja.TabIndex = 1
        Me.ch_Kh_Cecha_Wersja.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(354, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Firmy brane pod uwagę (brak zaznaczenia oznacza dowolny):"
        '
        'PanelRodzajKorekt
        '
        Me.PanelRodzajKorekt.BackColor = System.Drawing.SystemColors.Control
        Me.PanelRodzajKorekt.Controls.Add(Me.ch_KorOdbiorca)
        Me.PanelRodzajKorekt.Controls.Add(Me.dtk)
        Me.PanelRodzajKorekt.Controls.Add(Me.lb_dtk)
        Me.PanelRodzajKorekt.Controls.Add(Me.lb_RozneWaluty)
        Me.PanelRodzajKorekt.Controls.Add(Me.lb_prc_info)
        Me.PanelRodzajKorekt.Controls.Add(Me.tx_prc)
        Me.PanelRodzajKorekt.Controls.Add(Me.bt_Wystaw)
        Me.PanelRodzajKorekt.Controls.Add(Me.bt_Wylicz)
        Me.PanelRodzajKorekt.Controls.Add(Me.lb_prc)
        Me.PanelRodzajKorekt.Controls.Add(Me.rb_KFSWieleKh)
        Me.PanelRodzajKorekt.Controls.Add(Me.rb_KFSPoj)
        Me.PanelRodzajKorekt.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelRodzajKorekt.Location = New System.Drawing.Point(0, 329)
        Me.PanelRodzajKorekt.Name = "PanelRodzajKorekt"
        Me.PanelRodzajKorekt.Size = New System.Drawing.Size(1007, 63)
        Me.PanelRodzajKorekt.TabIndex = 3
        '
        'ch_KorOdbiorca
        '
        Me.ch_KorOdbiorca.AutoSize = True
        Me.ch_KorOdbiorca.Enabled = False
        Me.ch_KorOdbiorca.Location = New System.Drawing.Point(455, 41)
        Me.ch_KorOdbiorca.Name = "ch_KorOdbiorca"
        Me.ch_KorOdbiorca.Size = New System.Drawing.Size(258, 17)
        Me.ch_KorOdbiorca.TabIndex = 9
        Me.ch_KorOdbiorca.Text = "Wystaw/Wylicz korekty w podziale na odbiorców"
        Me.ch_KorOdbiorca.UseVisualStyleBackColor = True
        '
        'dtk
        '
        Me.dtk.CustomFormat = "yyyy-MM-dd"
        Me.dtk.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtk.Location = New System.Drawing.Point(333, 9)
        Me.dtk.Name = "dtk"
        Me.dtk.Size = New System.Drawing.Size(99, 20)
        Me.dtk.TabIndex = 1
        '
        'lb_dtk
        '
        Me.lb_dtk.AutoSize = True
        Me.lb_dtk.Location = New System.Drawing.Point(253, 12)
        Me.lb_dtk.Name = "lb_dtk"
        Me.lb_dtk.Size = New System.Drawing.Size(72, 13)
        Me.lb_dtk.TabIndex = 0
        Me.lb_dtk.Text = "Data Korekty:"
        '
        'lb_RozneWaluty
        '
        Me.lb_RozneWaluty.AutoSize = True
        Me.lb_RozneWaluty.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lb_RozneWaluty.ForeColor = System.Drawing.Color.Red
        Me.lb_RozneWaluty.Location = New System.Drawing.Point(722, 38)
        Me.lb_RozneWaluty.Name = "lb_RozneWaluty"
        Me.lb_RozneWaluty.Size = New System.Drawing.Size(276, 18)
        Me.lb_RozneWaluty.TabIndex = 10
        Me.lb_RozneWaluty.Text = "Uwaga różne waluty w wyliczeniach"
        Me.lb_RozneWaluty.Visible = False
        '
        'lb_prc_info
        '
        Me.lb_prc_info.AutoSize = True
        Me.lb_prc_info.ForeColor = System.Drawing.Color.Brown
        Me.lb_prc_info.Location = New System.Drawing.Point(735, 12)
        Me.lb_prc_info.Name = "lb_prc_info"
        Me.lb_prc_info.Size = New System.Drawing.Size(243, 13)
        Me.lb_prc_info.TabIndex = 4
        Me.lb_prc_info.Text = "Wartość przy braku upustu w danych kontrahenta"
        Me.lb_prc_info.Visible = False
        '
        'bt_Wystaw
        '
        Me.bt_Wystaw.Image = My.Resources.Resources.Subiekt_16x16
        Me.bt_Wystaw.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_Wystaw.Location = New System.Drawing.Point(118, 6)
        Me.bt_Wystaw.Name = "bt_Wystaw"
        Me.bt_Wystaw.Size = New System.Drawing.Size(109, 25)
        Me.bt_Wystaw.TabIndex = 6
        Me.bt_Wystaw.Text = "&Wystaw Korektę"
        Me.bt_Wystaw.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.bt_Wystaw.UseVisualStyleBackColor = True
        '
        'bt_Wylicz
        '
        Me.bt_Wylicz.Image = My.Resources.Resources.Refresh_16x16
        Me.bt_Wylicz.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_Wylicz.Location = New System.Drawing.Point(3, 6)
        Me.bt_Wylicz.Name = "bt_Wylicz"
        Me.bt_Wylicz.Size = New System.Drawing.Size(109, 25)
        Me.bt_Wylicz.TabIndex = 5
        Me.bt_Wylicz.Text = "&Wylicz"
        Me.bt_Wylicz.UseVisualStyleBackColor = True
        '
        'rb_KFSWieleKh
        '
        Me.rb_KFSWieleKh.AutoSize = True
        Me.rb_KFSWieleKh.Location = New System.Drawing.Point(241, 40)
        Me.rb_KFSWieleKh.Name = "rb_KFSWieleKh"
        Me.rb_KFSWieleKh.Size = New System.Drawing.Size(174, 17)
        Me.rb_KFSWieleKh.TabIndex = 8
        Me.rb_KFSWieleKh.Text = "Korekta dla wielu kontrahentów"
        Me.rb_KFSWieleKh.UseVisualStyleBackColor = True
        '
        'rb_KFSPoj
        '
        Me.rb_KFSPoj.AutoSize = True
        Me.rb_KFSPoj.Checked = True
        Me.rb_KFSPoj.Location = New System.Drawing.Point(12, 40)
        Me.rb_KFSPoj.Name = "rb_KFSPoj"
        Me.rb_KFSPoj.Size = New System.Drawing.Size(208, 17)
        Me.rb_KFSPoj.TabIndex = 7
        Me.rb_KFSPoj.TabStop = True
        Me.rb_KFSPoj.Text = "Korekta dla pojedynczego kontrahenta"
        Me.rb_KFSPoj.UseVisualStyleBackColor = True
        '
        'dgv_dok
        '
        Me.dgv_dok.AllowUserToAddRows = False
        Me.dgv_dok.AllowUserToDeleteRows = False
        Me.dgv_dok.AllowUserToResizeColumns = False
        Me.dgv_dok.AllowUserToResizeRows = False
        Me.dgv_dok.BackgroundColor = System.Drawing.Color.Azure
        Me.dgv_dok.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgv_dok.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.dgv_dok.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgv_dok.ContextMenuStrip = Me.CMnu_Zaznacz
        Me.dgv_dok.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv_dok.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.dgv_dok.GridColor = System.Drawing.SystemColors.ControlLight
        Me.dgv_dok.Location = New System.Drawing.Point(0, 392)
        Me.dgv_dok.Name = "dgv_dok"
        Me.dgv_dok.ReadOnly = True
        Me.dgv_dok.RowHeadersVisible = False
        Me.dgv_dok.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgv_dok.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv_dok.ShowCellErrors = False
        Me.dgv_dok.ShowEditingIcon = False
        Me.dgv_dok.ShowRowErrors = False
        Me.dgv_dok.Size = New System.Drawing.Size(1007, 242)
        Me.dgv_dok.TabIndex = 8
        '
        'pic_NowaWersja
        '
        Me.pic_NowaWersja.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pic_NowaWersja.Image = My.Resources.Resources.NowaWersjaPlaska_270x25
        Me.pic_NowaWersja.Location = New System.Drawing.Point(725, 0)
        Me.pic_NowaWersja.Name = "pic_NowaWersja"
        Me.pic_NowaWersja.Size = New System.Drawing.Size(270, 25)
        Me.pic_NowaWersja.TabIndex = 9
        Me.pic_NowaWersja.TabStop = False
        Me.pic_NowaWersja.Visible = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Azure
        Me.ClientSize = New System.Drawing.Size(1007, 681)
        Me.Controls.Add(Me.pic_NowaWersja)
        Me.Controls.Add(Me.dgv_dok)
        Me.Controls.Add(Me.PanelKFSPojDown)
        Me.Controls.Add(Me.PanelRodzajKorekt)
        Me.Controls.Add(Me.lb_Demo)
        Me.Controls.Add(Me.SS1)
        Me.Controls.Add(Me.PanelPojedynczyKH)
        Me.Controls.Add(Me.PanelZbiorczyKH)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(1023, 520)
        Me.Name = "Form1"
        Me.Text = "Korekty zbiorcze sprzedaży dla Subiekta GT"
        Me.PanelKFSPojDown.ResumeLayout(False)
        Me.PanelKFSPojDown.PerformLayout()
        Me.CMnu_Zaznacz.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.SS1.ResumeLayout(False)
        Me.SS1.PerformLayout()
        Me.PanelTop.ResumeLayout(False)
        Me.PanelTop.PerformLayout()
        Me.PanelPojedynczyKH.ResumeLayout(False)
        Me.PanelPojedynczyKH.PerformLayout()
        Me.PanelZbiorczyKH.ResumeLayout(False)
        Me.PanelZbiorczyKH.PerformLayout()
        Me.PanelRodzajKorekt.ResumeLayout(False)
        Me.PanelRodzajKorekt.PerformLayout()
        CType(Me.dgv_dok, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic_NowaWersja, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
