Imports System.Data.SqlClient

''' <summary>
''' Picks the Subiekt GT user (active rows of pd_Uzytkownik) and takes the password. The password
''' is not checked here: Sfera checks it when it starts.
''' </summary>
Public Class GT_Login
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The chosen uz_Id; below 0 when the window was cancelled.
    ''' </summary>
    Public fmResult As Integer = -1
    ''' <summary>
    ''' Active users in identifier order. cb_Uzytkownik's items are built from these rows in the
    ''' same order, which lets bt_OK_Click read the row by SelectedIndex.
    ''' </summary>
    Private DtUzytkownicy As New DataTable
    ''' <summary>
    ''' Held from the OK click until UstawUzytkownikGT passes it on; it stays empty when the window
    ''' is cancelled.
    ''' </summary>
    Private Haslo As String = ""
    Private NazwiskoImie As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Reads the users; False when they cannot be read or there is none. UzId (or, when it is
    ''' below 0, the login Identyfikator) preselects a user.
    ''' </summary>
    Public Function Init(conn As SqlConnection, RegProjXML As String, b As Boolean, UzId As Integer, Identyfikator As String) As Boolean
        If Not Wspolne_RALSAZA.sql_Select(conn, True, DtUzytkownicy, "SELECT uz_Id, uz_Identyfikator, uz_Nazwisko, uz_Imie FROM dbo.pd_Uzytkownik WHERE uz_Aktywny=1 ORDER BY uz_Identyfikator", "Błąd odczytu użytkowników Subiekta GT", Nothing, 1500, Nothing) Then Return False
        If DtUzytkownicy.Rows.Count = 0 Then
            Wspolne_RALSAZA.blad("~Brak aktywnych użytkowników Subiekta GT w bazie danych.", Nothing, Nothing, Nothing)
            Return False
        End If
        ' The items follow the rows of DtUzytkownicy, so SelectedIndex is the row number.
        cb_Uzytkownik.Items.Clear()
        For Each r As DataRow In DtUzytkownicy.Rows
            cb_Uzytkownik.Items.Add(r("uz_Identyfikator").ToString & " - " & (r("uz_Nazwisko").ToString & " " & r("uz_Imie").ToString).Trim)
        Next
        cb_Uzytkownik.SelectedIndex = 0
        ' With no match, the first user stays selected. An UzId of 0 or more matches uz_Id only; a
        ' negative one compares identifiers ignoring case, and then an empty Identyfikator matches
        ' nothing. If several rows match, the last one stays selected.
        For i As Integer = 0 To DtUzytkownicy.Rows.Count - 1
            If (UzId >= 0 AndAlso CInt(DtUzytkownicy.Rows(i)("uz_Id")) = UzId) OrElse
               (UzId < 0 AndAlso Not String.IsNullOrEmpty(Identyfikator) AndAlso String.Compare(DtUzytkownicy.Rows(i)("uz_Identyfikator").ToString, Identyfikator, True) = 0) Then
                cb_Uzytkownik.SelectedIndex = i
            End If
        Next
        Return True
    End Function

    Private Sub GT_Login_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' A user is already preselected, so typing starts in the password box.
        tx_Haslo.Focus()
    End Sub

    Private Sub bt_OK_Click(sender As Object, e As EventArgs) Handles bt_OK.Click
        If cb_Uzytkownik.SelectedIndex < 0 Then Exit Sub
        Dim r As DataRow = DtUzytkownicy.Rows(cb_Uzytkownik.SelectedIndex)
        fmResult = CInt(r("uz_Id"))
        NazwiskoImie = (r("uz_Nazwisko").ToString & " " & r("uz_Imie").ToString).Trim
        ' A user with no surname and first name is named by identifier instead.
        If NazwiskoImie = "" Then NazwiskoImie = r("uz_Identyfikator").ToString
        Haslo = tx_Haslo.Text
        Me.Close()
    End Sub

    Private Sub bt_Anuluj_Click(sender As Object, e As EventArgs) Handles bt_Anuluj.Click
        ' Also reached by Esc, because bt_Anuluj is the form's CancelButton.
        fmResult = -1
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies the chosen user and the password typed into Myconn.
    ''' </summary>
    Public Sub UstawUzytkownikGT(Myconn As Wspolne_RALSAZA.StructBazaSQL_NonCOM)
        ' Meant to be called after the window closes; after a cancel it copies -1 and an empty
        ' name and password.
        Myconn.GTUserId = fmResult
        Myconn.GTUserNazwiskoImie = NazwiskoImie
        UstawGTUserHaslo(Haslo, Myconn, True)
    End Sub

    Public Shared Sub UstawGTUserHaslo(GTHaslo As String, Myconn As Wspolne_RALSAZA.StructBazaSQL_NonCOM, b As Boolean)
        ' A Nothing password is stored as an empty string.
        Myconn.GTUserHaslo = If(GTHaslo, "")
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lb_Uzytkownik = New System.Windows.Forms.Label()
        Me.cb_Uzytkownik = New System.Windows.Forms.ComboBox()
        Me.lb_Haslo = New System.Windows.Forms.Label()
        Me.tx_Haslo = New System.Windows.Forms.TextBox()
        Me.bt_OK = New System.Windows.Forms.Button()
        Me.bt_Anuluj = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lb_Uzytkownik
        '
        Me.lb_Uzytkownik.AutoSize = True
        Me.lb_Uzytkownik.Location = New System.Drawing.Point(12, 15)
        Me.lb_Uzytkownik.Name = "lb_Uzytkownik"
        Me.lb_Uzytkownik.Text = "Użytkownik:"
        '
        'cb_Uzytkownik
        '
        Me.cb_Uzytkownik.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_Uzytkownik.Location = New System.Drawing.Point(90, 12)
        Me.cb_Uzytkownik.Name = "cb_Uzytkownik"
        Me.cb_Uzytkownik.Size = New System.Drawing.Size(250, 21)
        Me.cb_Uzytkownik.TabIndex = 0
        '
        'lb_Haslo
        '
        Me.lb_Haslo.AutoSize = True
        Me.lb_Haslo.Location = New System.Drawing.Point(12, 44)
        Me.lb_Haslo.Name = "lb_Haslo"
        Me.lb_Haslo.Text = "Hasło:"
        '
        'tx_Haslo
        '
        Me.tx_Haslo.Location = New System.Drawing.Point(90, 41)
        Me.tx_Haslo.Name = "tx_Haslo"
        Me.tx_Haslo.Size = New System.Drawing.Size(250, 20)
        Me.tx_Haslo.TabIndex = 1
        Me.tx_Haslo.UseSystemPasswordChar = True
        '
        'bt_OK
        '
        Me.bt_OK.Location = New System.Drawing.Point(160, 75)
        Me.bt_OK.Name = "bt_OK"
        Me.bt_OK.Size = New System.Drawing.Size(85, 28)
        Me.bt_OK.TabIndex = 2
        Me.bt_OK.Text = "&Zaloguj"
        Me.bt_OK.UseVisualStyleBackColor = True
        '
        'bt_Anuluj
        '
        Me.bt_Anuluj.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bt_Anuluj.Location = New System.Drawing.Point(255, 75)
        Me.bt_Anuluj.Name = "bt_Anuluj"
        Me.bt_Anuluj.Size = New System.Drawing.Size(85, 28)
        Me.bt_Anuluj.TabIndex = 3
        Me.bt_Anuluj.Text = "&Anuluj"
        Me.bt_Anuluj.UseVisualStyleBackColor = True
        '
        'GT_Login
        '
        Me.AcceptButton = Me.bt_OK
        Me.CancelButton = Me.bt_Anuluj
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(354, 115)
        Me.Controls.Add(Me.lb_Uzytkownik)
        Me.Controls.Add(Me.cb_Uzytkownik)
        Me.Controls.Add(Me.lb_Haslo)
        Me.Controls.Add(Me.tx_Haslo)
        Me.Controls.Add(Me.bt_OK)
        Me.Controls.Add(Me.bt_Anuluj)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GT_Login"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Logowanie do Subiekta GT"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents lb_Uzytkownik As Label
    Friend WithEvents cb_Uzytkownik As ComboBox
    Friend WithEvents lb_Haslo As Label
    Friend WithEvents tx_Haslo As TextBox
    Friend WithEvents bt_OK As Button
    Friend WithEvents bt_Anuluj As Button
End Class
