Imports System.Data.SqlClient

''' <summary>
''' The SQL connection dialog: server, SQL login, password and the database picked from the
''' server's list. Form1.WyborBazy copies the choice into Myconn with UstawSQLDaneBaza.
''' </summary>
Public Class fm_konfiguracja_bazy
    Inherits System.Windows.Forms.Form

    Public Enum ZapiszWybranaBazeEnum
        NieZapisujWybranejBazy = 0
        ZapiszWybranaBaze = 1
    End Enum

    ''' <summary>
    ''' True only when OK was pressed with a database chosen.
    ''' </summary>
    Public fmResult As Boolean = False
    ''' <summary>
    ''' Set by OK, or by Init when a Baza is given; UstawSQLDaneBaza copies it into the connection.
    ''' </summary>
    Public SQLWybranaBaza As String = ""
    ''' <summary>
    ''' Filled only by the COM launcher, which is not part of this program: they keep these values.
    ''' </summary>
    Public com_dll As Boolean = False
    Public com_GTUserID As Integer = -1
    Public com_GTUserNazwiskoImie As String = ""
    Public com_GTUserPasswd As String = ""
    Public com_GTMagId As Integer = -1

    ''' <summary>
    ''' The values as they were at OK; UstawSQLDaneBaza uses these, not the current text boxes.
    ''' </summary>
    Private SQLSerwer As String = ""
    Private SQLLogin As String = ""
    Private SQLHaslo As String = ""
    ''' <summary>
    ''' The list is read again only when the server, login or password changed since.
    ''' </summary>
    Private PobranoDla As String = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Prepares the dialog. A non-empty Baza preselects the database, so the caller may skip the
    ''' dialog; empty Serwer and Login keep "127.0.0.1,1433" and "sa".
    ''' </summary>
    Public Function Init(fm As Form, ProgramNr As Integer, RegProj As String, RegProjXML As String, Tryb As Integer,
                         Serwer As String, Baza As String, Login As String, b As Boolean, Zapisz As ZapiszWybranaBazeEnum) As Boolean
        Me.Text = "Połączenie z bazą danych - " & RegProj
        If Not String.IsNullOrEmpty(Serwer) Then tx_Serwer.Text = Serwer
        If Not String.IsNullOrEmpty(Login) Then tx_Login.Text = Login
        ' A given Baza counts as an accepted choice without showing the dialog. SQLHaslo stays ""
        ' in this case.
        If Not String.IsNullOrEmpty(Baza) Then
            cb_Baza.Text = Baza
            SQLSerwer = tx_Serwer.Text.Trim
            SQLLogin = tx_Login.Text.Trim
            SQLWybranaBaza = Baza
            fmResult = True
        End If
        Return True
    End Function

    ''' <summary>
    ''' An empty Baza leaves InitialCatalog unset, so the login's default database is used. Listing
    ''' the databases and the PobranoDla comparison both use that form.
    ''' </summary>
    Private Function ConnStr(Baza As String) As String
        Dim b As New SqlConnectionStringBuilder
        b.DataSource = tx_Serwer.Text.Trim
        If Not String.IsNullOrEmpty(Baza) Then b.InitialCatalog = Baza
        b.UserID = tx_Login.Text.Trim
        b.Password = tx_Haslo.Text
        ' A 10-second connect timeout keeps a wrong server address from blocking the dialog for
        ' long.
        b.ConnectTimeout = 10
        Return b.ConnectionString
    End Function

    ''' <summary>
    ''' Fills cb_Baza from sys.databases; the name typed so far stays selected when it is listed.
    ''' </summary>
    Private Function PobierzListeBaz(PokazBlad As Boolean) As Boolean
        Dim dt As New DataTable
        ' The typed name is saved before the list is replaced and is restored afterwards.
        Dim wybrana As String = cb_Baza.Text
        lb_Status.Text = "Pobieram listę baz..."
        lb_Status.Refresh()
        Me.Cursor = Cursors.WaitCursor
        Try
            Using c As New SqlConnection(ConnStr(""))
                c.Open()
                Using da As New SqlDataAdapter("SELECT name FROM sys.databases ORDER BY name", c)
                    da.Fill(dt)
                End Using
            End Using
            cb_Baza.Items.Clear()
            For Each r As DataRow In dt.Rows
                cb_Baza.Items.Add(r(0).ToString)
            Next
            ' A listed name is selected; any other name stays as typed, so a database missing from
            ' the list can still be entered.
            If cb_Baza.Items.Contains(wybrana) Then cb_Baza.SelectedItem = wybrana Else cb_Baza.Text = wybrana
            ' Records the server, login and password that this list belongs to.
            PobranoDla = ConnStr("")
            lb_Status.Text = "Liczba baz na serwerze: " & cb_Baza.Items.Count.ToString
            Return True
        Catch ex As Exception
            ' Reset on failure, so the next time the password field is left the list is read
            ' again.
            PobranoDla = Nothing
            lb_Status.Text = "Nie udało się pobrać listy baz."
            If PokazBlad Then Wspolne_RALSAZA.blad("~Błąd połączenia z serwerem SQL " & tx_Serwer.Text, ex, Nothing, Nothing)
            Return False
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    Private Sub bt_PobierzBazy_Click(sender As Object, e As EventArgs) Handles bt_PobierzBazy.Click
        PobierzListeBaz(True)
    End Sub

    Private Sub tx_Haslo_Leave(sender As Object, e As EventArgs) Handles tx_Haslo.Leave
        ' Reads the list quietly when the server, login or password differ from the last
        ' successful read and neither server nor login is blank. On the first leave PobranoDla is
        ' Nothing, so the list is always read.
        If PobranoDla <> ConnStr("") AndAlso tx_Serwer.Text.Trim <> "" AndAlso tx_Login.Text.Trim <> "" Then PobierzListeBaz(False)
    End Sub

    Private Sub bt_OK_Click(sender As Object, e As EventArgs) Handles bt_OK.Click
        ' With no database the dialog stays open and fmResult keeps its value.
        If cb_Baza.Text.Trim = "" Then
            Wspolne_RALSAZA.blad("~Proszę wybrać bazę danych.", Nothing, Nothing, Nothing)
            Exit Sub
        End If
        ' The dialog's values are copied here so they outlive the form.
        SQLSerwer = tx_Serwer.Text.Trim
        SQLLogin = tx_Login.Text.Trim
        SQLHaslo = tx_Haslo.Text
        SQLWybranaBaza = cb_Baza.Text.Trim
        fmResult = True
        ' The caller learns the outcome from fmResult, not from DialogResult.
        Me.Close()
    End Sub

    Private Sub bt_Anuluj_Click(sender As Object, e As EventArgs) Handles bt_Anuluj.Click
        fmResult = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies the chosen server, database, login and password into Myconn with a new, not yet
    ''' opened SqlConnection (UstawSQL opens it).
    ''' </summary>
    Public Sub UstawSQLDaneBaza(Myconn As Wspolne_RALSAZA.StructBazaSQL_NonCOM)
        ' Unlike ConnStr, no ConnectTimeout is set here, so the SqlClient default applies.
        Dim b As New SqlConnectionStringBuilder
        b.DataSource = SQLSerwer
        b.InitialCatalog = SQLWybranaBaza
        b.UserID = SQLLogin
        b.Password = SQLHaslo
        Myconn.server = SQLSerwer
        Myconn.database = SQLWybranaBaza
        Myconn.login = SQLLogin
        Myconn.password = SQLHaslo
        Myconn.SqlConn = New SqlConnection(b.ConnectionString)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lb_Serwer = New System.Windows.Forms.Label()
        Me.tx_Serwer = New System.Windows.Forms.TextBox()
        Me.lb_Login = New System.Windows.Forms.Label()
        Me.tx_Login = New System.Windows.Forms.TextBox()
        Me.lb_Haslo = New System.Windows.Forms.Label()
        Me.tx_Haslo = New System.Windows.Forms.TextBox()
        Me.lb_Baza = New System.Windows.Forms.Label()
        Me.cb_Baza = New System.Windows.Forms.ComboBox()
        Me.bt_PobierzBazy = New System.Windows.Forms.Button()
        Me.lb_Status = New System.Windows.Forms.Label()
        Me.bt_OK = New System.Windows.Forms.Button()
        Me.bt_Anuluj = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lb_Serwer
        '
        Me.lb_Serwer.AutoSize = True
        Me.lb_Serwer.Location = New System.Drawing.Point(12, 15)
        Me.lb_Serwer.Name = "lb_Serwer"
        Me.lb_Serwer.Text = "Serwer SQL:"
        '
        'tx_Serwer
        '
        Me.tx_Serwer.Location = New System.Drawing.Point(110, 12)
        Me.tx_Serwer.Name = "tx_Serwer"
        Me.tx_Serwer.Size = New System.Drawing.Size(260, 20)
        Me.tx_Serwer.TabIndex = 0
        Me.tx_Serwer.Text = "127.0.0.1,1433"
        '
        'lb_Login
        '
        Me.lb_Login.AutoSize = True
        Me.lb_Login.Location = New System.Drawing.Point(12, 41)
        Me.lb_Login.Name = "lb_Login"
        Me.lb_Login.Text = "Użytkownik SQL:"
        '
        'tx_Login
        '
        Me.tx_Login.Location = New System.Drawing.Point(110, 38)
        Me.tx_Login.Name = "tx_Login"
        Me.tx_Login.Size = New System.Drawing.Size(260, 20)
        Me.tx_Login.TabIndex = 1
        Me.tx_Login.Text = "sa"
        '
        'lb_Haslo
        '
        Me.lb_Haslo.AutoSize = True
        Me.lb_Haslo.Location = New System.Drawing.Point(12, 67)
        Me.lb_Haslo.Name = "lb_Haslo"
        Me.lb_Haslo.Text = "Hasło:"
        '
        'tx_Haslo
        '
        Me.tx_Haslo.Location = New System.Drawing.Point(110, 64)
        Me.tx_Haslo.Name = "tx_Haslo"
        Me.tx_Haslo.Size = New System.Drawing.Size(260, 20)
        Me.tx_Haslo.TabIndex = 2
        Me.tx_Haslo.UseSystemPasswordChar = True
        '
        'lb_Baza
        '
        Me.lb_Baza.AutoSize = True
        Me.lb_Baza.Location = New System.Drawing.Point(12, 95)
        Me.lb_Baza.Name = "lb_Baza"
        Me.lb_Baza.Text = "Baza danych:"
        '
        'cb_Baza
        '
        Me.cb_Baza.Location = New System.Drawing.Point(110, 92)
        Me.cb_Baza.Name = "cb_Baza"
        Me.cb_Baza.Size = New System.Drawing.Size(260, 21)
        Me.cb_Baza.TabIndex = 3
        '
        'bt_PobierzBazy
        '
        Me.bt_PobierzBazy.Location = New System.Drawing.Point(110, 119)
        Me.bt_PobierzBazy.Name = "bt_PobierzBazy"
        Me.bt_PobierzBazy.Size = New System.Drawing.Size(130, 25)
        Me.bt_PobierzBazy.TabIndex = 4
        Me.bt_PobierzBazy.Text = "&Pobierz listę baz"
        Me.bt_PobierzBazy.UseVisualStyleBackColor = True
        '
        'lb_Status
        '
        Me.lb_Status.Location = New System.Drawing.Point(12, 150)
        Me.lb_Status.Name = "lb_Status"
        Me.lb_Status.Size = New System.Drawing.Size(358, 18)
        '
        'bt_OK
        '
        Me.bt_OK.Location = New System.Drawing.Point(190, 176)
        Me.bt_OK.Name = "bt_OK"
        Me.bt_OK.Size = New System.Drawing.Size(85, 28)
        Me.bt_OK.TabIndex = 5
        Me.bt_OK.Text = "&OK"
        Me.bt_OK.UseVisualStyleBackColor = True
        '
        'bt_Anuluj
        '
        Me.bt_Anuluj.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bt_Anuluj.Location = New System.Drawing.Point(285, 176)
        Me.bt_Anuluj.Name = "bt_Anuluj"
        Me.bt_Anuluj.Size = New System.Drawing.Size(85, 28)
        Me.bt_Anuluj.TabIndex = 6
        Me.bt_Anuluj.Text = "&Anuluj"
        Me.bt_Anuluj.UseVisualStyleBackColor = True
        '
        'fm_konfiguracja_bazy
        '
        Me.AcceptButton = Me.bt_OK
        Me.CancelButton = Me.bt_Anuluj
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 216)
        Me.Controls.Add(Me.lb_Serwer)
        Me.Controls.Add(Me.tx_Serwer)
        Me.Controls.Add(Me.lb_Login)
        Me.Controls.Add(Me.tx_Login)
        Me.Controls.Add(Me.lb_Haslo)
        Me.Controls.Add(Me.tx_Haslo)
        Me.Controls.Add(Me.lb_Baza)
        Me.Controls.Add(Me.cb_Baza)
        Me.Controls.Add(Me.bt_PobierzBazy)
        Me.Controls.Add(Me.lb_Status)
        Me.Controls.Add(Me.bt_OK)
        Me.Controls.Add(Me.bt_Anuluj)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fm_konfiguracja_bazy"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Połączenie z bazą danych"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses bind to the controls created in
    ''' InitializeComponent.
    ''' </summary>
    Friend WithEvents lb_Serwer As Label
    Friend WithEvents tx_Serwer As TextBox
    Friend WithEvents lb_Login As Label
    Friend WithEvents tx_Login As TextBox
    Friend WithEvents lb_Haslo As Label
    Friend WithEvents tx_Haslo As TextBox
    Friend WithEvents lb_Baza As Label
    Friend WithEvents cb_Baza As ComboBox
    Friend WithEvents bt_PobierzBazy As Button
    Friend WithEvents lb_Status As Label
    Friend WithEvents bt_OK As Button
    Friend WithEvents bt_Anuluj As Button
End Class
