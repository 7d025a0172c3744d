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
        Me.gr_og_zapisz = New System.Windows.Forms.GroupBox()
        Me.bt_Ogolne_Zapisz = New System.Windows.Forms.Button()
        Me.bt_Ogolne_Anuluj = New System.Windows.Forms.Button()
        Me.lk_Kh_Cecha_Wersja = New System.Windows.Forms.LinkLabel()
        Me.ch_Kh_Cecha_Wersja = New System.Windows.Forms.CheckBox()
        Me.grKH = New System.Windows.Forms.GroupBox()
        Me.lk_TworzWlasneKhZwrot = New System.Windows.Forms.LinkLabel()
        Me.lk_PoleWlasneKhZwrot = New System.Windows.Forms.LinkLabel()
        Me.lb_PoleWlasneKhZwrot = New System.Windows.Forms.Label()
        Me.lk_Kh_Grupa_Lista = New System.Windows.Forms.LinkLabel()
        Me.lk_Kh_Grupa_Wersja = New System.Windows.Forms.LinkLabel()
        Me.ch_Kh_Grupa_Wersja = New System.Windows.Forms.CheckBox()
        Me.lk_Kh_Cecha_Lista = New System.Windows.Forms.LinkLabel()
        Me.GrTowary = New System.Windows.Forms.GroupBox()
        Me.lk_RodzajTowarow = New System.Windows.Forms.LinkLabel()
        Me.lk_RodzajTowarowOpis = New System.Windows.Forms.Label()
        Me.lk_Tw_Grupa_Lista = New System.Windows.Forms.LinkLabel()
        Me.lk_Tw_Grupa_Wersja = New System.Windows.Forms.LinkLabel()
        Me.ch_Tw_Grupa_Wersja = New System.Windows.Forms.CheckBox()
        Me.lk_Tw_Cecha_Lista = New System.Windows.Forms.LinkLabel()
        Me.lk_Tw_Cecha_Wersja = New System.Windows.Forms.LinkLabel()
        Me.ch_Tw_Cecha_Wersja = New System.Windows.Forms.CheckBox()
        Me.grOgolne = New System.Windows.Forms.GroupBox()
        Me.ch_KorektaWrozbiciuGrupy = New System.Windows.Forms.CheckBox()
        Me.lk_TworzWlasneFS = New System.Windows.Forms.LinkLabel()
        Me.lk_TworzKategorie = New System.Windows.Forms.LinkLabel()
        Me.ch_EdytujKorektePoWystawieniu = New System.Windows.Forms.CheckBox()
        Me.lk_MagazynDST = New System.Windows.Forms.LinkLabel()
        Me.lb_MagazynDST = New System.Windows.Forms.Label()
        Me.lk_TworzPowodKorekty = New System.Windows.Forms.LinkLabel()
        Me.lb_PowodKorekty = New System.Windows.Forms.Label()
        Me.lk_PowodKorekty = New System.Windows.Forms.LinkLabel()
        Me.lk_TworzUslugeKorekty = New System.Windows.Forms.LinkLabel()
        Me.lb_UslugaKorekta = New System.Windows.Forms.Label()
        Me.lk_UslugaKorekta = New System.Windows.Forms.LinkLabel()
        Me.ch_OpisPozycjiZakresDat = New System.Windows.Forms.CheckBox()
        Me.ch_NumeryWuwagach = New System.Windows.Forms.CheckBox()
        Me.lb_MagazynySRC = New System.Windows.Forms.Label()
        Me.lk_MagazynySRC = New System.Windows.Forms.LinkLabel()
        Me.lk_TworzFlageWlasna = New System.Windows.Forms.LinkLabel()
        Me.lk_PoleWlasneFS = New System.Windows.Forms.LinkLabel()
        Me.ch_PoleWlasneFS = New System.Windows.Forms.CheckBox()
        Me.lk_OznaczFlagaWlasna = New System.Windows.Forms.LinkLabel()
        Me.ch_OznaczFlagaWlasna = New System.Windows.Forms.CheckBox()
        Me.lk_OznaczKategoria = New System.Windows.Forms.LinkLabel()
        Me.ch_OznaczKategoria = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.KonfiguracjaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DodajWzorzecWydrukuKorektyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ZapiszToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.gr_og_zapisz.SuspendLayout()
        Me.grKH.SuspendLayout()
        Me.GrTowary.SuspendLayout()
        Me.grOgolne.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'gr_og_zapisz
        '
        Me.gr_og_zapisz.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gr_og_zapisz.Controls.Add(Me.bt_Ogolne_Zapisz)
        Me.gr_og_zapisz.Controls.Add(Me.bt_Ogolne_Anuluj)
        Me.gr_og_zapisz.Location = New System.Drawing.Point(852, 12)
        Me.gr_og_zapisz.Name = "gr_og_zapisz"
        Me.gr_og_zapisz.Size = New System.Drawing.Size(124, 116)
        Me.gr_og_zapisz.TabIndex = 3
        Me.gr_og_zapisz.TabStop = False
        Me.gr_og_zapisz.Text = "Konfiguracja"
        '
        'bt_Ogolne_Zapisz
        '
        Me.bt_Ogolne_Zapisz.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_Ogolne_Zapisz.Image = My.Resources.Resources.Save_16x16
        Me.bt_Ogolne_Zapisz.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_Ogolne_Zapisz.Location = New System.Drawing.Point(11, 24)
        Me.bt_Ogolne_Zapisz.Name = "bt_Ogolne_Zapisz"
        Me.bt_Ogolne_Zapisz.Size = New System.Drawing.Size(103, 32)
        Me.bt_Ogolne_Zapisz.TabIndex = 0
        Me.bt_Ogolne_Zapisz.Text = "&Zapisz"
        Me.bt_Ogolne_Zapisz.UseVisualStyleBackColor = True
        '
        'bt_Ogolne_Anuluj
        '
        Me.bt_Ogolne_Anuluj.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bt_Ogolne_Anuluj.Image = My.Resources.Resources.Cancel_16x161
        Me.bt_Ogolne_Anuluj.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.bt_Ogolne_Anuluj.Location = New System.Drawing.Point(11, 66)
        Me.bt_Ogolne_Anuluj.Name = "bt_Ogolne_Anuluj"
        Me.bt_Ogolne_Anuluj.Size = New System.Drawing.Size(103, 32)
        Me.bt_Ogolne_Anuluj.TabIndex = 1
        Me.bt_Ogolne_Anuluj.Text = "&Anuluj"
        Me.bt_Ogolne_Anuluj.UseVisualStyleBackColor = True
        '
        'lk_Kh_Cecha_Wersja
        '
        Me.lk_Kh_Cecha_Wersja.AutoSize = True
        Me.lk_Kh_Cecha_Wersja.Enabled = False
        Me.lk_Kh_Cecha_Wersja.LinkColor = System.Drawing.Color.Black
        Me.lk_Kh_Cecha_Wersja.Location = New System.Drawing.Point(24, 16)
        Me.lk_Kh_Cecha_Wersja.Name = "lk_Kh_Cecha_Wersja"
        Me.lk_Kh_Cecha_Wersja.Size = New System.Drawing.Size(115, 13)
        Me.lk_Kh_Cecha_Wersja.TabIndex = 1
        Me.lk_Kh_Cecha_Wersja.TabStop = True
        Me.lk_Kh_Cecha_Wersja.Text = "Wybierz Wersję Cecha"
        '
        'ch_Kh_Cecha_Wersja
        '
        Me.ch_Kh_Cecha_Wersja.AutoSize = True
        Me.ch_Kh_Cecha_Wersja.Location = New System.Drawing.Point(8, 16)
        Me.ch_Kh_Cecha_Wersja.Name = "ch_Kh_Cecha_Wersja"
        Me.ch_Kh_Cecha_Wersja.Size = New System.Drawing.Size(15, 14)
        Me.ch_Kh_Cecha_Wersja.TabIndex = 0
        Me.ch_Kh_Cecha_Wersja.UseVisualStyleBackColor = True
        '
        'grKH
        '
        Me.grKH.Controls.Add(Me.lk_TworzWlasneKhZwrot)
        Me.grKH.Controls.Add(Me.lk_PoleWlasneKhZwrot)
        Me.grKH.Controls.Add(Me.lb_PoleWlasneKhZwrot)
        Me.grKH.Controls.Add(Me.lk_Kh_Grupa_Lista)
        Me.grKH.Controls.Add(Me.lk_Kh_Grupa_Wersja)
        Me.grKH.Controls.Add(Me.ch_Kh_Grupa_Wersja)
        Me.grKH.Controls.Add(Me.lk_Kh_Cecha_Lista)
        Me.grKH.Controls.Add(Me.lk_Kh_Cecha_Wersja)
        Me.grKH.Controls.Add(Me.ch_Kh_Cecha_Wersja)
        Me.grKH.Location = New System.Drawing.Point(12, 327)
        Me.grKH.Name = "grKH"
        Me.grKH.Size = New System.Drawing.Size(964, 79)
        Me.grKH.TabIndex = 1
        Me.grKH.TabStop = False
        Me.grKH.Text = "Kontrahenci (Ustawienia domyślne)"
        '
        'lk_TworzWlasneKhZwrot
        '
        Me.lk_TworzWlasneKhZwrot.AutoSize = True
        Me.lk_TworzWlasneKhZwrot.LinkColor = System.Drawing.Color.Black
        Me.lk_TworzWlasneKhZwrot.Location = New System.Drawing.Point(858, 50)
        Me.lk_TworzWlasneKhZwrot.Name = "lk_TworzWlasneKhZwrot"
        Me.lk_TworzWlasneKhZwrot.Size = New System.Drawing.Size(100, 13)
        Me.lk_TworzWlasneKhZwrot.TabIndex = 8
        Me.lk_TworzWlasneKhZwrot.TabStop = True
        Me.lk_TworzWlasneKhZwrot.Text = "Załóż Pole Własne"
        '
        'lk_PoleWlasneKhZwrot
        '
        Me.lk_PoleWlasneKhZwrot.AutoSize = True
        Me.lk_PoleWlasneKhZwrot.LinkColor = System.Drawing.Color.Black
        Me.lk_PoleWlasneKhZwrot.Location = New System.Drawing.Point(281, 50)
        Me.lk_PoleWlasneKhZwrot.Name = "lk_PoleWlasneKhZwrot"
        Me.lk_PoleWlasneKhZwrot.Size = New System.Drawing.Size(110, 13)
        Me.lk_PoleWlasneKhZwrot.TabIndex = 7
        Me.lk_PoleWlasneKhZwrot.TabStop = True
        Me.lk_PoleWlasneKhZwrot.Text = "Wybierz Pole Własne"
        '
        'lb_PoleWlasneKhZwrot
        '
        Me.lb_PoleWlasneKhZwrot.AutoSize = True
        Me.lb_PoleWlasneKhZwrot.Location = New System.Drawing.Point(6, 50)
        Me.lb_PoleWlasneKhZwrot.Name = "lb_PoleWlasneKhZwrot"
        Me.lb_PoleWlasneKhZwrot.Size = New System.Drawing.Size(235, 13)
        Me.lb_PoleWlasneKhZwrot.TabIndex = 6
        Me.lb_PoleWlasneKhZwrot.Text = "Pole własne Kontrahenta zawierające % korekty"
        '
        'lk_Kh_Grupa_Lista
        '
        Me.lk_Kh_Grupa_Lista.AutoSize = True
        Me.lk_Kh_Grupa_Lista.Enabled = False
        Me.lk_Kh_Grupa_Lista.LinkColor = System.Drawing.Color.Black
        Me.lk_Kh_Grupa_Lista.Location = New System.Drawing.Point(281, 33)
        Me.lk_Kh_Grupa_Lista.MaximumSize = New System.Drawing.Size(670, 0)
        Me.lk_Kh_Grupa_Lista.Name = "lk_Kh_Grupa_Lista"
        Me.lk_Kh_Grupa_Lista.Size = New System.Drawing.Size(77, 13)
        Me.lk_Kh_Grupa_Lista.TabIndex = 5
        Me.lk_Kh_Grupa_Lista.TabStop = True
        Me.lk_Kh_Grupa_Lista.Text = "Lista Kh Grupa"
        '
        'lk_Kh_Grupa_Wersja
        '
        Me.lk_Kh_Grupa_Wersja.AutoSize = True
        Me.lk_Kh_Grupa_Wersja.Enabled = False
        Me.lk_Kh_Grupa_Wersja.LinkColor = System.Drawing.Color.Black
        Me.lk_Kh_Grupa_Wersja.Location = New System.Drawing.Point(24, 33)
        Me.lk_Kh_Grupa_Wersja.Name = "lk_Kh_Grupa_Wersja"
        Me.lk_Kh_Grupa_Wersja.Size = New System.Drawing.Size(113, 13)
        Me.lk_Kh_Grupa_Wersja.TabIndex = 4
        Me.lk_Kh_Grupa_Wersja.TabStop = True
        Me.lk_Kh_Grupa_Wersja.Text = "Wybierz Wersję Grupa"
        '
        'ch_Kh_Grupa_Wersja
        '
        Me.ch_Kh_Grupa_Wersja.AutoSize = True
        Me.ch_Kh_Grupa_Wersja.Location = New System.Drawing.Point(8, 33)
        Me.ch_Kh_Grupa_Wersja.Name = "ch_Kh_Grupa_Wersja"
        Me.ch_Kh_Grupa_Wersja.Size = New System.Drawing.Size(15, 14)
        Me.ch_Kh_Grupa_Wersja.TabIndex = 3
        Me.ch_Kh_Grupa_Wersja.UseVisualStyleBackColor = True
        '
        'lk_Kh_Cecha_Lista
        '
        Me.lk_Kh_Cecha_Lista.AutoSize = True
        Me.lk_Kh_Cecha_Lista.Enabled = False
        Me.lk_Kh_Cecha_Lista.LinkColor = System.Drawing.Color.Black
        Me.lk_Kh_Cecha_Lista.Location = New System.Drawing.Point(281, 16)
        Me.lk_Kh_Cecha_Lista.MaximumSize = New System.Drawing.Size(670, 0)
        Me.lk_Kh_Cecha_Lista.Name = "lk_Kh_Cecha_Lista"
        Me.lk_Kh_Cecha_Lista.Size = New System.Drawing.Size(79, 13)
        Me.lk_Kh_Cecha_Lista.TabIndex = 2
        Me.lk_Kh_Cecha_Lista.TabStop = True
        Me.lk_Kh_Cecha_Lista.Text = "Lista Kh Cecha"
        '
        'GrTowary
        '
        Me.GrTowary.Controls.Add(Me.lk_RodzajTowarow)
        Me.GrTowary.Controls.Add(Me.lk_RodzajTowarowOpis)
        Me.GrTowary.Controls.Add(Me.lk_Tw_Grupa_Lista)
        Me.GrTowary.Controls.Add(Me.lk_Tw_Grupa_Wersja)
        Me.GrTowary.Controls.Add(Me.ch_Tw_Grupa_Wersja)
        Me.GrTowary.Controls.Add(Me.lk_Tw_Cecha_Lista)
        Me.GrTowary.Controls.Add(Me.lk_Tw_Cecha_Wersja)
        Me.GrTowary.Controls.Add(Me.ch_Tw_Cecha_Wersja)
        Me.GrTowary.Location = New System.Drawing.Point(12, 422)
        Me.GrTowary.Name = "GrTowary"
        Me.GrTowary.Size = New System.Drawing.Size(964, 79)
        Me.GrTowary.TabIndex = 2
        Me.GrTowary.TabStop = False
        Me.GrTowary.Text = "Towary (Ustawienia domyślne)"
        '
        'lk_RodzajTowarow
        '
        Me.lk_RodzajTowarow.AutoSize = True
        Me.lk_RodzajTowarow.LinkColor = System.Drawing.Color.Black
        Me.lk_RodzajTowarow.Location = New System.Drawing.Point(250, 50)
        Me.lk_RodzajTowarow.Name = "lk_RodzajTowarow"
        Me.lk_RodzajTowarow.Size = New System.Drawing.Size(176, 13)
        Me.lk_RodzajTowarow.TabIndex = 7
        Me.lk_RodzajTowarow.TabStop = True
        Me.lk_RodzajTowarow.Text = "Wybierz rodzaj Towarów do korekty"
        '
        'lk_RodzajTowarowOpis
        '
        Me.lk_RodzajTowarowOpis.AutoSize = True
        Me.lk_RodzajTowarowOpis.Location = New System.Drawing.Point(6, 50)
        Me.lk_RodzajTowarowOpis.Name = "lk_RodzajTowarowOpis"
        Me.lk_RodzajTowarowOpis.Size = New System.Drawing.Size(215, 13)
        Me.lk_RodzajTowarowOpis.TabIndex = 6
        Me.lk_RodzajTowarowOpis.Text = "Rodzaj towarów/usług branych pod uwagę:"
        '
        'lk_Tw_Grupa_Lista
        '
        Me.lk_Tw_Grupa_Lista.AutoSize = True
        Me.lk_Tw_Grupa_Lista.Enabled = False
        Me.lk_Tw_Grupa_Lista.LinkColor = System.Drawing.Color.Black
        Me.lk_Tw_Grupa_Lista.Location = New System.Drawing.Point(250, 33)
        Me.lk_Tw_Grupa_Lista.MaximumSize = New System.Drawing.Size(695, 0)
        Me.lk_Tw_Grupa_Lista.Name = "lk_Tw_Grupa_Lista"
        Me.lk_Tw_Grupa_Lista.Size = New System.Drawing.Size(79, 13)
        Me.lk_Tw_Grupa_Lista.TabIndex = 5
        Me.lk_Tw_Grupa_Lista.TabStop = True
        Me.lk_Tw_Grupa_Lista.Text = "Lista Tw Grupa"
        '
        'lk_Tw_Grupa_Wersja
        '
        Me.lk_Tw_Grupa_Wersja.AutoSize = True
        Me.lk_Tw_Grupa_Wersja.Enabled = False
        Me.lk_Tw_Grupa_Wersja.LinkColor = System.Drawing.Color.Black
        Me.lk_Tw_Grupa_Wersja.Location = New System.Drawing.Point(24, 33)
        Me.lk_Tw_Grupa_Wersja.Name = "lk_Tw_Grupa_Wersja"
        Me.lk_Tw_Grupa_Wersja.Size = New System.Drawing.Size(113, 13)
        Me.lk_Tw_Grupa_Wersja.TabIndex = 4
        Me.lk_Tw_Grupa_Wersja.TabStop = True
        Me.lk_Tw_Grupa_Wersja.Text = "Wybierz Wersję Grupa"
        '
        'ch_Tw_Grupa_Wersja
        '
        Me.ch_Tw_Grupa_Wersja.AutoSize = True
        Me.ch_Tw_Grupa_Wersja.Location = New System.Drawing.Point(8, 33)
        Me.ch_Tw_Grupa_Wersja.Name = "ch_Tw_Grupa_Wersja"
        Me.ch_Tw_Grupa_Wersja.Size = New System.Drawing.Size(15, 14)
        Me.ch_Tw_Grupa_Wersja.TabIndex = 3
        Me.ch_Tw_Grupa_Wersja.UseVisualStyleBackColor = True
        '
        'lk_Tw_Cecha_Lista
        '
        Me.lk_Tw_Cecha_Lista.AutoSize = True
        Me.lk_Tw_Cecha_Lista.Enabled = False
        Me.lk_Tw_Cecha_Lista.LinkColor = System.Drawing.Color.Black
        Me.lk_Tw_Cecha_Lista.Location = New System.Drawing.Point(250, 16)
        Me.lk_Tw_Cecha_Lista.MaximumSize = New System.Drawing.Size(695, 0)
        Me.lk_Tw_Cecha_Lista.Name = "lk_Tw_Cecha_Lista"
        Me.lk_Tw_Cecha_Lista.Size = New System.Drawing.Size(81, 13)
        Me.lk_Tw_Cecha_Lista.TabIndex = 2
        Me.lk_Tw_Cecha_Lista.TabStop = True
        Me.lk_Tw_Cecha_Lista.Text = "Lista Tw Cecha"
        '
        'lk_Tw_Cecha_Wersja
        '
        Me.lk_Tw_Cecha_Wersja.AutoSize = True
        Me.lk_Tw_Cecha_Wersja.Enabled = False
        Me.lk_Tw_Cecha_Wersja.LinkColor = System.Drawing.Color.Black
        Me.lk_Tw_Cecha_Wersja.Location = New System.Drawing.Point(24, 16)
        Me.lk_Tw_Cecha_Wersja.Name = "lk_Tw_Cecha_Wersja"
        Me.lk_Tw_Cecha_Wersja.Size = New System.Drawing.Size(115, 13)
        Me.lk_Tw_Cecha_Wersja.TabIndex = 1
        Me.lk_Tw_Cecha_Wersja.TabStop = True
        Me.lk_Tw_Cecha_Wersja.Text = "Wybierz Wersję Cecha"
        '
        'ch_Tw_Cecha_Wersja
        '
        Me.ch_Tw_Cecha_Wersja.AutoSize = True
        Me.ch_Tw_Cecha_Wersja.Location = New System.Drawing.Point(8, 16)
        Me.ch_Tw_Cecha_Wersja.Name = "ch_Tw_Cecha_Wersja"
        Me.ch_Tw_Cecha_Wersja.Size = New System.Drawing.Size(15, 14)
        Me.ch_Tw_Cecha_Wersja.TabIndex = 0
        Me.ch_Tw_Cecha_Wersja.UseVisualStyleBackColor = True
        '
        'grOgolne
        '
        Me.grOgolne.Controls.Add(Me.ch_KorektaWrozbiciuGrupy)
        Me.grOgolne.Controls.Add(Me.lk_TworzWlasneFS)
        Me.grOgolne.Controls.Add(Me.lk_TworzKategorie)
        Me.grOgolne.Controls.Add(Me.ch_EdytujKorektePoWystawieniu)
        Me.grOgolne.Controls.Add(Me.lk_MagazynDST)
        Me.grOgolne.Controls.Add(Me.lb_MagazynDST)
        Me.grOgolne.Controls.Add(Me.lk_TworzPowodKorekty)
        Me.grOgolne.Controls.Add(Me.lb_PowodKorekty)
        Me.grOgolne.Controls.Add(Me.lk_PowodKorekty)
        Me.grOgolne.Controls.Add(Me.lk_TworzUslugeKorekty)
        Me.grOgolne.Controls.Add(Me.lb_UslugaKorekta)
        Me.grOgolne.Controls.Add(Me.lk_UslugaKorekta)
        Me.grOgolne.Controls.Add(Me.ch_OpisPozycjiZakresDat)
        Me.grOgolne.Controls.Add(Me.ch_NumeryWuwagach)
        Me.grOgolne.Controls.Add(Me.lb_MagazynySRC)
        Me.grOgolne.Controls.Add(Me.lk_MagazynySRC)
        Me.grOgolne.Controls.Add(Me.lk_TworzFlageWlasna)
        Me.grOgolne.Controls.Add(Me.lk_PoleWlasneFS)
        Me.grOgolne.Controls.Add(Me.ch_PoleWlasneFS)
        Me.grOgolne.Controls.Add(Me.lk_OznaczFlagaWlasna)
        Me.grOgolne.Controls.Add(Me.ch_OznaczFlagaWlasna)
        Me.grOgolne.Controls.Add(Me.lk_OznaczKategoria)
        Me.grOgolne.Controls.Add(Me.ch_OznaczKategoria)
        Me.grOgolne.Location = New System.Drawing.Point(12, 36)
        Me.grOgolne.Name = "grOgolne"
        Me.grOgolne.Size = New System.Drawing.Size(834, 285)
        Me.grOgolne.TabIndex = 0
        Me.grOgolne.TabStop = False
        Me.grOgolne.Text = "Opcje Ogólne"
        '
        'ch_KorektaWrozbiciuGrupy
        '
        Me.ch_KorektaWrozbiciuGrupy.AutoSize = True
        Me.ch_KorektaWrozbiciuGrupy.Location = New System.Drawing.Point(9, 258)
        Me.ch_KorektaWrozbiciuGrupy.Name = "ch_KorektaWrozbiciuGrupy"
        Me.ch_KorektaWrozbiciuGrupy.Size = New System.Drawing.Size(237, 17)
        Me.ch_KorektaWrozbiciuGrupy.TabIndex = 22
        Me.ch_KorektaWrozbiciuGrupy.Text = "Tworz korektę w rozbiciu na grupy towarowe"
        Me.ch_KorektaWrozbiciuGrupy.UseVisualStyleBackColor = True
        '
        'lk_TworzWlasneFS
        '
        Me.lk_TworzWlasneFS.AutoSize = True
        Me.lk_TworzWlasneFS.LinkColor = System.Drawing.Color.Black
        Me.lk_TworzWlasneFS.Location = New System.Drawing.Point(728, 167)
        Me.lk_TworzWlasneFS.Name = "lk_TworzWlasneFS"
        Me.lk_TworzWlasneFS.Size = New System.Drawing.Size(100, 13)
        Me.lk_TworzWlasneFS.TabIndex = 18
        Me.lk_TworzWlasneFS.TabStop = True
        Me.lk_TworzWlasneFS.Text = "Załóż Pole Własne"
        '
        'lk_TworzKategorie
        '
        Me.lk_TworzKategorie.AutoSize = True
        Me.lk_TworzKategorie.LinkColor = System.Drawing.Color.Black
        Me.lk_TworzKategorie.Location = New System.Drawing.Point(674, 127)
        Me.lk_TworzKategorie.Name = "lk_TworzKategorie"
        Me.lk_TworzKategorie.Size = New System.Drawing.Size(154, 13)
        Me.lk_TworzKategorie.TabIndex = 12
        Me.lk_TworzKategorie.TabStop = True
        Me.lk_TworzKategorie.Text = "Stworz Kategorię Skorygowany"
        '
        'ch_EdytujKorektePoWystawieniu
        '
        Me.ch_EdytujKorektePoWystawieniu.AutoSize = True
        Me.ch_EdytujKorektePoWystawieniu.Location = New System.Drawing.Point(8, 235)
        Me.ch_EdytujKorektePoWystawieniu.Name = "ch_EdytujKorektePoWystawieniu"
        Me.ch_EdytujKorektePoWystawieniu.Size = New System.Drawing.Size(182, 17)
        Me.ch_EdytujKorektePoWystawieniu.TabIndex = 21
        Me.ch_EdytujKorektePoWystawieniu.Text = "Edytuj korektę po jej wystawieniu"
        Me.ch_EdytujKorektePoWystawieniu.UseVisualStyleBackColor = True
        '
        'lk_MagazynDST
        '
        Me.lk_MagazynDST.AutoSize = True
        Me.lk_MagazynDST.LinkColor = System.Drawing.Color.Black
        Me.lk_MagazynDST.Location = New System.Drawing.Point(250, 93)
        Me.lk_MagazynDST.Name = "lk_MagazynDST"
        Me.lk_MagazynDST.Size = New System.Drawing.Size(91, 13)
        Me.lk_MagazynDST.TabIndex = 9
        Me.lk_MagazynDST.TabStop = True
        Me.lk_MagazynDST.Text = "Wybierz Magazyn"
        '
        'lb_MagazynDST
        '
        Me.lb_MagazynDST.AutoSize = True
        Me.lb_MagazynDST.Location = New System.Drawing.Point(6, 96)
        Me.lb_MagazynDST.Name = "lb_MagazynDST"
        Me.lb_MagazynDST.Size = New System.Drawing.Size(214, 13)
        Me.lb_MagazynDST.TabIndex = 8
        Me.lb_MagazynDST.Text = "Magazyny na którym wystawiane są korekty"
        '
        'lk_TworzPowodKorekty
        '
        Me.lk_TworzPowodKorekty.AutoSize = True
        Me.lk_TworzPowodKorekty.LinkColor = System.Drawing.Color.Black
        Me.lk_TworzPowodKorekty.Location = New System.Drawing.Point(705, 44)
        Me.lk_TworzPowodKorekty.Name = "lk_TworzPowodKorekty"
        Me.lk_TworzPowodKorekty.Size = New System.Drawing.Size(123, 13)
        Me.lk_TworzPowodKorekty.TabIndex = 5
        Me.lk_TworzPowodKorekty.TabStop = True
        Me.lk_TworzPowodKorekty.Text = "Załóż przyczynę korekty"
        '
        'lb_PowodKorekty
        '
        Me.lb_PowodKorekty.AutoSize = True
        Me.lb_PowodKorekty.Location = New System.Drawing.Point(6, 44)
        Me.lb_PowodKorekty.Name = "lb_PowodKorekty"
        Me.lb_PowodKorekty.Size = New System.Drawing.Size(78, 13)
        Me.lb_PowodKorekty.TabIndex = 3
        Me.lb_PowodKorekty.Text = "Powód korekty"
        '
        'lk_PowodKorekty
        '
        Me.lk_PowodKorekty.AutoSize = True
        Me.lk_PowodKorekty.LinkColor = System.Drawing.Color.Black
        Me.lk_PowodKorekty.Location = New System.Drawing.Point(250, 43)
        Me.lk_PowodKorekty.Name = "lk_PowodKorekty"
        Me.lk_PowodKorekty.Size = New System.Drawing.Size(134, 13)
        Me.lk_PowodKorekty.TabIndex = 4
        Me.lk_PowodKorekty.TabStop = True
        Me.lk_PowodKorekty.Text = "Wybierz Przyczynę korekty"
        '
        'lk_TworzUslugeKorekty
        '
        Me.lk_TworzUslugeKorekty.AutoSize = True
        Me.lk_TworzUslugeKorekty.LinkColor = System.Drawing.Color.Black
        Me.lk_TworzUslugeKorekty.Location = New System.Drawing.Point(702, 24)
        Me.lk_TworzUslugeKorekty.Name = "lk_TworzUslugeKorekty"
        Me.lk_TworzUslugeKorekty.Size = New System.Drawing.Size(126, 13)
        Me.lk_TworzUslugeKorekty.TabIndex = 2
        Me.lk_TworzUslugeKorekty.TabStop = True
        Me.lk_TworzUslugeKorekty.Text = "Załóż Usługę do korekty"
        '
        'lb_UslugaKorekta
        '
        Me.lb_UslugaKorekta.AutoSize = True
        Me.lb_UslugaKorekta.Location = New System.Drawing.Point(6, 24)
        Me.lb_UslugaKorekta.Name = "lb_UslugaKorekta"
        Me.lb_UslugaKorekta.Size = New System.Drawing.Size(191, 13)
        Me.lb_UslugaKorekta.TabIndex = 0
        Me.lb_UslugaKorekta.Text = "Usługa używana jako korekta zbiorcza"
        '
        'lk_UslugaKorekta
        '
        Me.lk_UslugaKorekta.AutoSize = True
        Me.lk_UslugaKorekta.LinkColor = System.Drawing.Color.Black
        Me.lk_UslugaKorekta.Location = New System.Drawing.Point(250, 24)
        Me.lk_UslugaKorekta.Name = "lk_UslugaKorekta"
        Me.lk_UslugaKorekta.Size = New System.Drawing.Size(83, 13)
        Me.lk_UslugaKorekta.TabIndex = 1
        Me.lk_UslugaKorekta.TabStop = True
        Me.lk_UslugaKorekta.Text = "Wybierz Usługę"
        '
        'ch_OpisPozycjiZakresDat
        '
        Me.ch_OpisPozycjiZakresDat.AutoSize = True
        Me.ch_OpisPozycjiZakresDat.Location = New System.Drawing.Point(8, 215)
        Me.ch_OpisPozycjiZakresDat.Name = "ch_OpisPozycjiZakresDat"
        Me.ch_OpisPozycjiZakresDat.Size = New System.Drawing.Size(402, 17)
        Me.ch_OpisPozycjiZakresDat.TabIndex = 20
        Me.ch_OpisPozycjiZakresDat.Text = "Dopisz w opisie pozycji korekty faktur okres za jaki jest robiona korekta zbiorcza" &
    ""
        Me.ch_OpisPozycjiZakresDat.UseVisualStyleBackColor = True
        '
        'ch_NumeryWuwagach
        '
        Me.ch_NumeryWuwagach.AutoSize = True
        Me.ch_NumeryWuwagach.Location = New System.Drawing.Point(8, 195)
        Me.ch_NumeryWuwagach.Name = "ch_NumeryWuwagach"
        Me.ch_NumeryWuwagach.Size = New System.Drawing.Size(636, 17)
        Me.ch_NumeryWuwagach.TabIndex = 19
        Me.ch_NumeryWuwagach.Text = "Dopisz w uwagach korekty numery faktur korygowanych (max 500 znaków). Sugerowane " &
    "użycie odpowiedniego wzroca wydruku"
        Me.ch_NumeryWuwagach.UseVisualStyleBackColor = True
        '
        'lb_MagazynySRC
        '
        Me.lb_MagazynySRC.AutoSize = True
        Me.lb_MagazynySRC.Location = New System.Drawing.Point(6, 76)
        Me.lb_MagazynySRC.Name = "lb_MagazynySRC"
        Me.lb_MagazynySRC.Size = New System.Drawing.Size(194, 13)
        Me.lb_MagazynySRC.TabIndex = 6
        Me.lb_MagazynySRC.Text = "Magazyny do liczenia korekt zbiorczych"
        '
        'lk_MagazynySRC
        '
        Me.lk_MagazynySRC.AutoSize = True
        Me.lk_MagazynySRC.LinkColor = System.Drawing.Color.Black
        Me.lk_MagazynySRC.Location = New System.Drawing.Point(250, 76)
        Me.lk_MagazynySRC.MaximumSize = New System.Drawing.Size(570, 0)
        Me.lk_MagazynySRC.Name = "lk_MagazynySRC"
        Me.lk_MagazynySRC.Size = New System.Drawing.Size(96, 13)
        Me.lk_MagazynySRC.TabIndex = 7
        Me.lk_MagazynySRC.TabStop = True
        Me.lk_MagazynySRC.Text = "Wybierz Magazyny"
        '
        'lk_TworzFlageWlasna
        '
        Me.lk_TworzFlageWlasna.AutoSize = True
        Me.lk_TworzFlageWlasna.LinkColor = System.Drawing.Color.Black
        Me.lk_TworzFlageWlasna.Location = New System.Drawing.Point(723, 147)
        Me.lk_TworzFlageWlasna.Name = "lk_TworzFlageWlasna"
        Me.lk_TworzFlageWlasna.Size = New System.Drawing.Size(105, 13)
        Me.lk_TworzFlageWlasna.TabIndex = 15
        Me.lk_TworzFlageWlasna.TabStop = True
        Me.lk_TworzFlageWlasna.Text = "Załóż Flagę Własną"
        '
        'lk_PoleWlasneFS
        '
        Me.lk_PoleWlasneFS.AutoSize = True
        Me.lk_PoleWlasneFS.Enabled = False
        Me.lk_PoleWlasneFS.LinkColor = System.Drawing.Color.Black
        Me.lk_PoleWlasneFS.Location = New System.Drawing.Point(250, 167)
        Me.lk_PoleWlasneFS.Name = "lk_PoleWlasneFS"
        Me.lk_PoleWlasneFS.Size = New System.Drawing.Size(110, 13)
        Me.lk_PoleWlasneFS.TabIndex = 17
        Me.lk_PoleWlasneFS.TabStop = True
        Me.lk_PoleWlasneFS.Text = "Wybierz Pole Własne"
        '
        'ch_PoleWlasneFS
        '
        Me.ch_PoleWlasneFS.AutoSize = True
        Me.ch_PoleWlasneFS.Location = New System.Drawing.Point(8, 166)
        Me.ch_PoleWlasneFS.Name = "ch_PoleWlasneFS"
        Me.ch_PoleWlasneFS.Size = New System.Drawing.Size(234, 17)
        Me.ch_PoleWlasneFS.TabIndex = 16
        Me.ch_PoleWlasneFS.Text = "Zapisz Numer Korekty do pola własnego FS"
        Me.ch_PoleWlasneFS.UseVisualStyleBackColor = True
        '
        'lk_OznaczFlagaWlasna
        '
        Me.lk_OznaczFlagaWlasna.AutoSize = True
        Me.lk_OznaczFlagaWlasna.Enabled = False
        Me.lk_OznaczFlagaWlasna.LinkColor = System.Drawing.Color.Black
        Me.lk_OznaczFlagaWlasna.Location = New System.Drawing.Point(250, 147)
        Me.lk_OznaczFlagaWlasna.Name = "lk_OznaczFlagaWlasna"
        Me.lk_OznaczFlagaWlasna.Size = New System.Drawing.Size(115, 13)
        Me.lk_OznaczFlagaWlasna.TabIndex = 14
        Me.lk_OznaczFlagaWlasna.TabStop = True
        Me.lk_OznaczFlagaWlasna.Text = "Wybierz Flagę Własną"
        '
        'ch_OznaczFlagaWlasna
        '
        Me.ch_OznaczFlagaWlasna.AutoSize = True
        Me.ch_OznaczFlagaWlasna.Location = New System.Drawing.Point(8, 146)
        Me.ch_OznaczFlagaWlasna.Name = "ch_OznaczFlagaWlasna"
        Me.ch_OznaczFlagaWlasna.Size = New System.Drawing.Size(241, 17)
        Me.ch_OznaczFlagaWlasna.TabIndex = 13
        Me.ch_OznaczFlagaWlasna.Text = "Oznacz dokument skorygowany flagą własną"
        Me.ch_OznaczFlagaWlasna.UseVisualStyleBackColor = True
        '
        'lk_OznaczKategoria
        '
        Me.lk_OznaczKategoria.AutoSize = True
        Me.lk_OznaczKategoria.Enabled = False
        Me.lk_OznaczKategoria.LinkColor = System.Drawing.Color.Black
        Me.lk_OznaczKategoria.Location = New System.Drawing.Point(250, 127)
        Me.lk_OznaczKategoria.Name = "lk_OznaczKategoria"
        Me.lk_OznaczKategoria.Size = New System.Drawing.Size(93, 13)
        Me.lk_OznaczKategoria.TabIndex = 11
        Me.lk_OznaczKategoria.TabStop = True
        Me.lk_OznaczKategoria.Text = "Wybierz Kategorię"
        '
        'ch_OznaczKategoria
        '
        Me.ch_OznaczKategoria.AutoSize = True
        Me.ch_OznaczKategoria.Location = New System.Drawing.Point(8, 126)
        Me.ch_OznaczKategoria.Name = "ch_OznaczKategoria"
        Me.ch_OznaczKategoria.Size = New System.Drawing.Size(224, 17)
        Me.ch_OznaczKategoria.TabIndex = 10
        Me.ch_OznaczKategoria.Text = "Oznacz dokument skorygowany kategorią"
        Me.ch_OznaczKategoria.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.KonfiguracjaToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(988, 24)
        Me.MenuStrip1.TabIndex = 4
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'KonfiguracjaToolStripMenuItem
        '
        Me.KonfiguracjaToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DodajWzorzecWydrukuKorektyToolStripMenuItem, Me.ToolStripSeparator1, Me.ZapiszToolStripMenuItem})
        Me.KonfiguracjaToolStripMenuItem.Name = "KonfiguracjaToolStripMenuItem"
        Me.KonfiguracjaToolStripMenuItem.Size = New System.Drawing.Size(86, 20)
        Me.KonfiguracjaToolStripMenuItem.Text = "&Konfiguracja"
        '
        'DodajWzorzecWydrukuKorektyToolStripMenuItem
        '
        Me.DodajWzorzecWydrukuKorektyToolStripMenuItem.Name = "DodajWzorzecWydrukuKorektyToolStripMenuItem"
        Me.DodajWzorzecWydrukuKorektyToolStripMenuItem.Size = New System.Drawing.Size(241, 22)
        Me.DodajWzorzecWydrukuKorektyToolStripMenuItem.Text = "&Dodaj wzorzec wydruku korekty"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(238, 6)
        '
        'ZapiszToolStripMenuItem
        '
        Me.ZapiszToolStripMenuItem.Name = "ZapiszToolStripMenuItem"
        Me.ZapiszToolStripMenuItem.Size = New System.Drawing.Size(241, 22)
        Me.ZapiszToolStripMenuItem.Text = "&Zapisz"
        '
        'fm_konfiguracja
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(988, 515)
        Me.Controls.Add(Me.grOgolne)
        Me.Controls.Add(Me.GrTowary)
        Me.Controls.Add(Me.grKH)
        Me.Controls.Add(Me.gr_og_zapisz)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "fm_konfiguracja"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Konfiguracja programu"
        Me.gr_og_zapisz.ResumeLayout(False)
        Me.grKH.ResumeLayout(False)
        Me.grKH.PerformLayout()
        Me.GrTowary.ResumeLayout(False)
        Me.GrTowary.PerformLayout()
        Me.grOgolne.ResumeLayout(False)
        Me.grOgolne.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents gr_og_zapisz As GroupBox
    Friend WithEvents bt_Ogolne_Zapisz As Button
    Friend WithEvents bt_Ogolne_Anuluj As Button
    Friend WithEvents lk_Kh_Cecha_Wersja As LinkLabel
    Friend WithEvents ch_Kh_Cecha_Wersja As CheckBox
    Friend WithEvents grKH As GroupBox
    Friend WithEvents lk_Kh_Cecha_Lista As LinkLabel
    Friend WithEvents lk_Kh_Grupa_Lista As LinkLabel
    Friend WithEvents lk_Kh_Grupa_Wersja As LinkLabel
    Friend WithEvents ch_Kh_Grupa_Wersja As CheckBox
    Friend WithEvents lk_PoleWlasneKhZwrot As LinkLabel
    Friend WithEvents lb_PoleWlasneKhZwrot As Label
    Friend WithEvents GrTowary As GroupBox
    Friend WithEvents lk_RodzajTowarow As LinkLabel
    Friend WithEvents lk_Tw_Grupa_Lista As LinkLabel
    Friend WithEvents lk_Tw_Grupa_Wersja As LinkLabel
    Friend WithEvents ch_Tw_Grupa_Wersja As CheckBox
    Friend WithEvents lk_Tw_Cecha_Lista As LinkLabel
    Friend WithEvents lk_Tw_Cecha_Wersja As LinkLabel
    Friend WithEvents ch_Tw_Cecha_Wersja As CheckBox
    Friend WithEvents lk_RodzajTowarowOpis As Label
    Friend WithEvents lk_TworzWlasneKhZwrot As LinkLabel
    Friend WithEvents grOgolne As GroupBox
    Friend WithEvents lk_TworzFlageWlasna As LinkLabel
    Friend WithEvents lk_PoleWlasneFS As LinkLabel
    Friend WithEvents ch_PoleWlasneFS As CheckBox
    Friend WithEvents lk_OznaczFlagaWlasna As LinkLabel
    Friend WithEvents ch_OznaczFlagaWlasna As CheckBox
    Friend WithEvents lk_OznaczKategoria As LinkLabel
    Friend WithEvents ch_OznaczKategoria As CheckBox
    Friend WithEvents lb_MagazynySRC As Label
    Friend WithEvents lk_MagazynySRC As LinkLabel
    Friend WithEvents ch_NumeryWuwagach As CheckBox
    Friend WithEvents ch_OpisPozycjiZakresDat As CheckBox
    Friend WithEvents lk_TworzUslugeKorekty As LinkLabel
    Friend WithEvents lb_UslugaKorekta As Label
    Friend WithEvents lk_UslugaKorekta As LinkLabel
    Friend WithEvents lk_MagazynDST As LinkLabel
    Friend WithEvents lb_MagazynDST As Label
    Friend WithEvents lk_TworzPowodKorekty As LinkLabel
    Friend WithEvents lb_PowodKorekty As Label
    Friend WithEvents lk_PowodKorekty As LinkLabel
    Friend WithEvents ch_EdytujKorektePoWystawieniu As CheckBox
    Friend WithEvents lk_TworzKategorie As LinkLabel
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents lk_TworzWlasneFS As LinkLabel
    Friend WithEvents ch_KorektaWrozbiciuGrupy As CheckBox
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents KonfiguracjaToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DodajWzorzecWydrukuKorektyToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ZapiszToolStripMenuItem As ToolStripMenuItem
End Class
