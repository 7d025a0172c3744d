' Main window of a tool that issues bulk corrections of sales invoices through an accounting
' system's object layer. It holds the version and update constants, the licence object, and shared
' data tables and configuration used by the rest of the program. It also holds the selector
' controls, picked goods and contractor ids, and the state of the contractor search. The handlers
' shown open the about and configuration windows, check the discount percentage when the user
' leaves its box, and reset the screen when single-contractor mode is chosen. Handlers that check
' PrgInit ignore events raised before start-up has finished.
Imports VB = Microsoft.VisualBasic
Imports System.Xml
Imports InsERT
Imports System.Data.SqlClient

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Integer form of the displayed version string below (1.22 becomes 122). It is passed to the
    ''' licence object on the next line.
    ''' </summary>
    Public Const Reg_Proj_Wersja_Int As Integer = 122 'Wersja programu do sprawdzenia aktualizacji automatycznej
    Public Const Reg_Proj_Update_Url As String = "https://updates.example/dane/AktualneWersje/KorektyZbiorcze.xml" 'Aktualizacja do sprawdzenia
    ''' <summary>
    ''' Built when the form is created, using the shared ProgramNumer (50) and MinWersjaUprawenien
    ''' (120). Shared fields are set before any instance exists, so these values are already in
    ''' place here.
    ''' </summary>
    Public LicInfo As New RALSAZALicense(ProgramNumer, MinWersjaUprawenien, Nothing, Nothing, Reg_Proj_Wersja_Int)

    Public Const Reg_Proj As String = "Korekty zbiorcze faktur sprzedaży dla Subiekta GT"
    Public Const Reg_Proj_XML As String = "KFSZbiorczeSGT" 'Wersja XML programu do sprawdzania aktualizacji
    Public Const Reg_Proj_Wersja As String = "1.22 27.02.2022" ' Wyświetlana wersja programu
    Public Const GTWersjaMin As Short = 5700 ' od 5.70.000 nie wchodzi już WZ -> FS (Korekty/Zwroty)
    Public Const TxWersjaMin As String = "1.57" 'do wyświetlenia

    Public Shared Data_Waznosci_Hasla As DateTime
    Public OSF As GT_SferaGT
    ''' <summary>
    ''' Declared without a type, so it is an Object holding a Boolean.
    ''' </summary>
    Friend WersjaDoPisania = False '"Wersja Programu do zapisania w rejestrach w GT (bez wersji beta, alfa itp.)
    Friend Shared konf As Konfiguracja_RALSAZA

    Public NowaWersja As New UpdateProgramVersion("", "", -1)
    Friend Shared strKhCecha, strTwCecha As String 'Nazwy pól kartotekowych dla cechy kh/tw
    Friend Shared strKhGrupa, strTwGrupa, strTwRodzajSplit As String 'Nazwy pól kat dla grup kh/tw, a także do splitowania rodzaju Towaru
    Friend DGVWaluta As String
    Friend DGVRozneWaluty As Boolean
    ''' <summary>
    ''' Okres za jaki wystawiona ma zostać 
    ''' </summary>
    Public GT_Okres As New GT_WyborDaty
    Public LogDB As GTLogDB
    Public LWybraneTw As New List(Of Integer)
    Public LWybraniKh As New List(Of Integer)
    ''' <summary>
    ''' Upper bound 1, so the array has two DataColumn slots.
    ''' </summary>
    Public FirmySort(1) As DataColumn
    Friend cmdD_PrzyczynaKorekty As New ComboMenuBox
    Friend cmbD_GrupaTw As New ComboMenuBox
    Friend cmbD_PojTw As New ComboMenuBox
    Friend cmbD_CechaTw As New ComboMenuBox
    Friend cmbD_GrupaKh As New ComboMenuBox
    Friend cmbD_CechaKh As New ComboMenuBox
    Friend cmbD_PojKh As New ComboMenuBox
    Friend cmbD_Waluta As New ComboMenuBox
    Friend opc_GrupaTw As New Wybor_Opcji
    Friend opc_CechaTw As New Wybor_Opcji
    Friend opc_GrupaKh As New Wybor_Opcji
    Friend opc_CechaKh As New Wybor_Opcji
    Friend opc_RodzajTw As New Wybor_Opcji
    Friend opc_Magazyny As New Wybor_Opcji
    Friend cmbd_MagDst As New GT_WyborMagazynu
    Friend oDok As SuDokument 'utworzenie nowego dokumentu Keeps

    ''' <summary>
    ''' Guard flag so that a method started from a worker thread is not entered again while it is
    ''' still running.
    ''' </summary>
    Friend watektrwa As Boolean = False 'Zmienna określająca, czy z danego wątku została uruchomiona metoda. Zapobiega wielokrotnemu wywołaniu tej metody
    ''' <summary>
    ''' Starts at -1, as do ZnalezionyKhId and the empty symbol and name fields below.
    ''' </summary>
    Public UslTwId As Integer = -1

    ''' <summary>
    ''' rb_KFSPoj_CheckedChanged sets this back to -1 when single-contractor mode is selected, so an
    ''' earlier search result is not carried over.
    ''' </summary>
    Public ZnalezionyKhId As Integer = -1
    Public ZnalezionyKhSymbol As String = ""
    Public ZnalezionyKhNazwa As String = ""

    Friend WithEvents GTIns As New GT_KhInstynkt

    'Wymagane przez Projektanta formularzy systemu Windows.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents rb_KFSWieleKh As RadioButton
    Friend WithEvents rb_KFSPoj As RadioButton
    Friend WithEvents lb_Adres As Label
    Friend WithEvents CMnu_Zaznacz As ContextMenuStrip
    Friend WithEvents ZaznaczWszystkieToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OdznaczWszystkieToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents OdwrocZaznacznieToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents WybierzZaznaczoneToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents tx_Adres As TextBox
    Friend WithEvents lb_prc_info As Label
    Friend WithEvents lb_IloscDok As Label
    Friend WithEvents lb_SumaWart As Label
    Friend WithEvents lb_SumaRabat As Label
    Friend WithEvents ch_RozliczKorekte As CheckBox
    Friend WithEvents lk_Kh_Poj_Lista As LinkLabel
    Friend WithEvents lk_Kh_Poj_wybor As LinkLabel
    Friend WithEvents ch_Kh_Poj_Wersja As CheckBox
    Friend WithEvents lk_Waluta As LinkLabel
    Friend WithEvents lb_waluta As Label
    Friend WithEvents lb_RozneWaluty As Label
    Friend WithEvents lb_dtk As Label
    Friend WithEvents dtk As DateTimePicker
    Friend WithEvents InstrukcjaObsługiToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents pic_NowaWersja As PictureBox
    Friend WithEvents ch_KorOdbiorca As CheckBox
    Friend WithEvents SprawdzenieWykasowanychKorektToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator

    Public Shared ProgramNumer As Byte = 50
    Public Shared MinWersjaUprawenien As Integer = 120
    Public Shared WersjaUprawenien As Integer = 0
    Public Shared demo As Boolean = False
    Public Shared licNazwa As String = "Wersja DEMO"
    Public Shared okNip As String = "111-111-11-11"
    Public Shared Licencja_Numer As Integer = 0
    Public Shared SerwisInsert As Boolean = False
    Public Shared Login_Serwis As String = ""
    Public Shared DemoData As DateTime = CDate("2039/12/31")
    Public Shared Liczba_Stanowisk As Integer = 0
    Public Shared StartowyDir As String = ""
    Public Shared Haslo_Serwis As String = ""
    Public Shared DTFlagiFS As New DataTable
    Public Shared DtKategorie As New DataTable
    Public Shared DtKhCecha As New DataTable
    Public Shared DTKhGrupa As New DataTable
    Public Shared DtTwCecha As New DataTable
    Public Shared DtTwGrupa As New DataTable
    Public Shared DTLog As New DataTable
    Public Shared DTPrzyczynaKorekty As New DataTable
    Public Shared DTObroty As New DataTable
    Public Shared DTVObroty As New DataTable
    Public Shared Myconn As New Wspolne_RALSAZA.StructBazaSQL_NonCOM
    Friend Shared LsPolaFS As New List(Of Wspolne_RALSAZA.PolaWlasne)
    Friend Shared LSPolaKH As New List(Of Wspolne_RALSAZA.PolaWlasne)
    ''' <summary>
    ''' Stays False during start-up. Until it is set, rb_KFSPoj_CheckedChanged returns at once, so
    ''' changes made while the form is being filled do no work.
    ''' </summary>
    Friend Shared PrgInit As Boolean = False
    Friend Shared ComRun As Boolean = False
    ''' <summary>
    ''' In VB the bound is the last index, so this array has 101 slots, 0 to 100.
    ''' </summary>
    Public Shared FlagaImage(100) As Bitmap

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub OProgramieToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OProgramieToolStripMenuItem.Click
        Dim fm As New fm_about
        fm.init(False, True)
        ' fm.init is expected to do all the work with the window. Once it returns, the window is
        ' closed and disposed here.
        fm.Close()
        fm.Dispose()
    End Sub
    Private Sub KonfiguracjaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles KonfiguracjaToolStripMenuItem.Click
        Dim fm As New fm_konfiguracja
        ' ShowDialog is modal, so UruchomPonownie is only read after the user has finished with
        ' the configuration window.
        fm.ShowDialog(Me)
        fm.Close()
        If fm.UruchomPonownie Then
            blad("Zmiany dokonane w konfiguracji wymagają ponownego uruchomienia programu." & NewLine(1) & "Program zostanie zamknięty. Prosze uruchomić ponownie.", Nothing, Nothing, Nothing)
            ' If the object layer was opened, it is shut down through OSF. Otherwise only the
            ' direct SQL connection is closed.
            If OSF IsNot Nothing Then
                OSF.ZamknijSfera(True)
            Else
                ZamknijSQL(Form1.Myconn.SqlConn)
            End If
            ' DoEvents lets pending window messages run before End stops the process. In this
            ' branch, fm.Dispose further down is never reached.
            Application.DoEvents()
            End
        End If
        fm.Dispose()
    End Sub

    ''' <summary>
    ''' Although the name says TextChanged, this handles Leave, so the check runs once each time
    ''' focus leaves the box and not on every key press.
    ''' </summary>
    Private Sub tx_prc_TextChanged(sender As Object, e As EventArgs) Handles tx_prc.Leave
        Dim prc As Decimal = -1
        ' Dots become commas and "%" is removed before parsing with the current culture. For
        ' example, "12.5%" becomes "12,5", which gives 12.5 under a comma-decimal culture. Blank
        ' or unparsable text goes to the error tooltip, and focus is not forced back.
        If Not String.IsNullOrEmpty(tx_prc.Text.Trim) AndAlso Decimal.TryParse(tx_prc.Text.Replace(".", ",").Replace("%", ""), prc) Then
            ' Both ends are inclusive, so 0 and 100 are accepted. Out-of-range values keep the
            ' user in the box through Focus().
            If prc < 0 Or prc > 100 Then
                TipShowUni(tx_prc, ToolTip1, "Procent musi być w zakresie 0-100%", True, 1.5D)
                tx_prc.Focus()
            Else
                ' The value is written back with three decimals, so 7 is shown as "7,000" or
                ' "7.000" depending on the culture.
                tx_prc.Text = prc.ToString("0.000")
            End If
        Else
            TipShowUni(tx_prc, ToolTip1, "Błędnie podany procent", True, 1.5D)
        End If
    End Sub

    Private Sub rb_KFSPoj_CheckedChanged(sender As Object, e As EventArgs) Handles rb_KFSPoj.CheckedChanged
        If Not PrgInit Then Exit Sub
        ' Only the radio button that becomes checked resets the screen. The CheckedChanged event
        ' fired when it is unchecked is ignored.
        If rb_KFSPoj.Checked Then
            ZnalezionyKhId = -1
            PanelPojedynczyKH.Visible = True
            ' The edit-after-issue option is taken from the saved configuration. The recipient
            ' option is cleared and disabled in single mode.
            ch_EdytujKorektePoWystawieniu.Checked = konf.VBool3
            ch_KorOdbiorca.Checked = False
            ch_KorOdbiorca.Enabled = False
            PanelZbiorczyKH.Visible = False
            bt_Wystaw.Text = "&Wystaw Korektę"
            lb_prc_info.Visible = False
            tx_GTnazwa.Text = ""
            tx_Adres.Text = ""
            lb_symbol.Text = ""
            ' Both turnover tables are emptied before the grid is set up and the totals are
            ' recalculated, so the grid and totals do not show rows from the previous mode.
            DTVObroty.Rows.Clear()
            DTObroty.Rows.Clear()
            UstawDGV(True)
            PrzeliczNettoRabat()
        End If
    End Sub
End Class
