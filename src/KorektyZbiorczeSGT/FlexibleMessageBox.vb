Namespace JR.Utils.GUI.Forms

    ''' <summary>
    ''' A message box for longer texts with simple marks: "&lt;c&gt;" centres the text, "&lt;b&gt;" ...
    ''' "&lt;/b&gt;" is bold, "&lt;cr&gt;" is a new line. Returns the button pressed like MessageBox.Show.
    ''' </summary>
    Public Class FlexibleMessageBox

        ''' <summary>
        ''' No title, no icon, a single OK button.
        ''' </summary>
        Public Shared Function Show(Tekst As String) As DialogResult
            Return Show(Tekst, "", MessageBoxButtons.OK, MessageBoxIcon.None)
        End Function

        Public Shared Function Show(Tekst As String, Tytul As String, Przyciski As MessageBoxButtons, Ikona As MessageBoxIcon,
                                    Optional DomyslnyPrzycisk As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As DialogResult
            Dim Rtb As New RichTextBox With {.ReadOnly = True, .BorderStyle = BorderStyle.None, .BackColor = SystemColors.Control,
                .ScrollBars = RichTextBoxScrollBars.Vertical, .TabStop = False, .Font = New Font("Microsoft Sans Serif", 9.0!)}
            Dim Pogrubiona As New Font(Rtb.Font, FontStyle.Bold)
            ' Mono stosuje czcionkę zaznaczenia dopiero gdy kontrolka ma już swoje okno
            Dim Uchwyt As IntPtr = Rtb.Handle
            ' "<c>" anywhere centres the whole text; it is removed before splitting.
            Dim Srodek As Boolean = Tekst.Contains("<c>")
            Dim Czysty As New Text.StringBuilder
            Dim Bold As Boolean = False

            ' Tekst dzielony na znacznikach; każdy kawałek dopisywany z własną czcionką
            For Each Kawalek As String In Text.RegularExpressions.Regex.Split(Tekst.Replace("<c>", ""), "(<b>|</b>|<cr>)")
                Select Case Kawalek
                    ' Bold carries over until "</b>", so an unclosed "<b>" makes the rest of the
                    ' text bold.
                    Case "<b>" : Bold = True
                    Case "</b>" : Bold = False
                    Case "<cr>"
                        Rtb.AppendText(Environment.NewLine)
                        Czysty.AppendLine()
                    Case Else
                        Dim Poczatek As Integer = Rtb.TextLength
                        Rtb.AppendText(Kawalek)
                        ' Each piece gets its font right after it is appended, so earlier pieces
                        ' keep theirs.
                        Rtb.Select(Poczatek, Rtb.TextLength - Poczatek)
                        Rtb.SelectionFont = If(Bold, Pogrubiona, Rtb.Font)
                        ' Czysty collects the text without markers, for measuring the window size.
                        Czysty.Append(Kawalek)
                End Select
            Next
            If Srodek Then
                Rtb.SelectAll()
                Rtb.SelectionAlignment = HorizontalAlignment.Center
            End If
            ' Clears the selection left by the loop so no text shows highlighted.
            Rtb.Select(0, 0)

            ' Rozmiar okna według tekstu (miara czcionką pogrubioną), w granicach ekranu
            Dim Ekran As Rectangle = Screen.PrimaryScreen.WorkingArea
            Dim Miara As Size = TextRenderer.MeasureText(Czysty.ToString(), Pogrubiona)
            ' Width is measurement + 30, at least 300, at most two thirds of the screen, e.g.
            ' measured 200 gives 300; height is capped the same way and longer text scrolls.
            Dim Szer As Integer = Math.Min(Math.Max(Miara.Width + 30, 300), Ekran.Width * 2 \ 3)
            Dim Wys As Integer = Math.Min(Miara.Height + 20, Ekran.Height * 2 \ 3)

            Dim Fm As New Form With {.Text = Tytul, .FormBorderStyle = FormBorderStyle.FixedDialog, .MaximizeBox = False, .MinimizeBox = False,
                .ShowInTaskbar = False, .StartPosition = FormStartPosition.CenterScreen, .TopMost = True}
            Dim Lewy As Integer = 12
            Dim Obraz As Icon = Nothing
            ' Error, Warning and Information share their values with Hand/Stop, Exclamation and
            ' Asterisk, so those match too; None shows no picture.
            Select Case Ikona
                Case MessageBoxIcon.Question : Obraz = SystemIcons.Question
                Case MessageBoxIcon.Error : Obraz = SystemIcons.Error
                Case MessageBoxIcon.Warning : Obraz = SystemIcons.Warning
                Case MessageBoxIcon.Information : Obraz = SystemIcons.Information
            End Select
            If Obraz IsNot Nothing Then
                Fm.Controls.Add(New PictureBox With {.Image = Obraz.ToBitmap(), .SizeMode = PictureBoxSizeMode.AutoSize, .Location = New Point(12, 12)})
                ' The text moves right to leave room for the 32 px icon placed at x = 12.
                Lewy = 56
            End If
            Rtb.Location = New Point(Lewy, 12)
            Rtb.Size = New Size(Szer, Wys)
            Fm.Controls.Add(Rtb)

            Dim Opisy As String()
            Dim Wyniki As DialogResult()
            Select Case Przyciski
                Case MessageBoxButtons.OKCancel
                    Opisy = {"OK", "Anuluj"} : Wyniki = {DialogResult.OK, DialogResult.Cancel}
                Case MessageBoxButtons.YesNo
                    Opisy = {"Tak", "Nie"} : Wyniki = {DialogResult.Yes, DialogResult.No}
                Case MessageBoxButtons.YesNoCancel
                    Opisy = {"Tak", "Nie", "Anuluj"} : Wyniki = {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
                Case MessageBoxButtons.RetryCancel
                    Opisy = {"Ponów", "Anuluj"} : Wyniki = {DialogResult.Retry, DialogResult.Cancel}
                Case MessageBoxButtons.AbortRetryIgnore
                    Opisy = {"Przerwij", "Ponów", "Ignoruj"} : Wyniki = {DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore}
                Case Else
                    Opisy = {"OK"} : Wyniki = {DialogResult.OK}
            End Select
            ' Button1/2/3 are 0, 256 and 512, so this gives 0, 1 or 2, clamped to the last button,
            ' e.g. Button3 with YesNo gives 1.
            Dim Domyslny As Integer = Math.Min(CInt(DomyslnyPrzycisk) \ 256, Opisy.Length - 1)
            Dim Szerokosc As Integer = Lewy + Szer + 12
            ' Buttons sit 12 px below the taller of the text box and the 32 px icon.
            Dim Gora As Integer = 12 + Math.Max(Wys, If(Obraz IsNot Nothing, 32, 0)) + 12
            For i As Integer = 0 To Opisy.Length - 1
                Dim Bt As New Button With {.Text = Opisy(i), .DialogResult = Wyniki(i), .Size = New Size(80, 25),
                    .Location = New Point(Szerokosc - 12 - (Opisy.Length - i) * 86 + 6, Gora)}
                Fm.Controls.Add(Bt)
                ' Both statements after Then run only for the default button.
                If i = Domyslny Then Fm.AcceptButton = Bt : Fm.ActiveControl = Bt
                ' Esc maps to the Cancel button, or to the only button; YesNo and AbortRetryIgnore
                ' get none.
                If Wyniki(i) = DialogResult.Cancel OrElse Opisy.Length = 1 Then Fm.CancelButton = Bt
            Next
            ' Leaves 25 px for the buttons and a 12 px bottom margin.
            Fm.ClientSize = New Size(Szerokosc, Gora + 25 + 12)

            Dim Wynik As DialogResult = Fm.ShowDialog()
            ' The result is read before Dispose, so disposing the form does not affect the
            ' returned value.
            Fm.Dispose()
            Return Wynik
        End Function
    End Class
End Namespace
