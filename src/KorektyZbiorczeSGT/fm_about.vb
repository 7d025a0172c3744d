''' <summary>
''' The About window: program name, version and licence state.
''' </summary>
Public Class fm_about
    Inherits System.Windows.Forms.Form

    Friend WithEvents lb_Nazwa As Label
    Friend WithEvents lb_Wersja As Label
    Friend WithEvents lb_Licencja As Label
    Friend WithEvents bt_OK As Button

    ''' <summary>
    ''' Name and version are read from Form1 once, when the window is built; the licence text is
    ''' filled in later by init.
    ''' </summary>
    Public Sub New()
        lb_Nazwa = New Label With {.AutoSize = False, .Location = New Point(12, 12), .Size = New Size(420, 40),
            .Font = New Font("Microsoft Sans Serif", 10.0!, FontStyle.Bold), .Text = Form1.Reg_Proj}
        lb_Wersja = New Label With {.AutoSize = False, .Location = New Point(12, 56), .Size = New Size(420, 20),
            .Text = "Wersja: " & Form1.Reg_Proj_Wersja}
        lb_Licencja = New Label With {.AutoSize = False, .Location = New Point(12, 80), .Size = New Size(420, 40)}
        bt_OK = New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(357, 128), .Size = New Size(75, 23)}
        Me.Controls.AddRange(New Control() {lb_Nazwa, lb_Wersja, lb_Licencja, bt_OK})
        Me.AcceptButton = bt_OK
        ' OK is both the accept and the cancel button, so Enter and Esc both close the window.
        Me.CancelButton = bt_OK
        Me.ClientSize = New Size(444, 163)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Name = "fm_about"
        Me.Text = "O programie"
    End Sub

    ''' <summary>
    ''' Fills in the licence state and shows the window, modally when Modalnie.
    ''' </summary>
    Public Sub init(Startowe As Boolean, Modalnie As Boolean)
        ' The licence state is read on each init call, so it shows the current trial end date.
        lb_Licencja.Text = "Licencja: " & RALSAZALicense.StanLicencji()
        If Modalnie Then
            ' ShowDialog blocks until the window closes; Show returns at once.
            Me.ShowDialog()
        Else
            Me.Show()
        End If
    End Sub
End Class
