''' <summary>
''' Okresy początkowe dla GT_WyborDaty.
''' </summary>
Public Enum enumWyborDatyOkresy
    Ostatnie30Dni
End Enum

''' <summary>
''' The period link: shows DataOd - DataDo (dates without time); clicking opens a small dialog
''' with two DateTimePickers where the user sets any from-to range.
''' </summary>
Public Class GT_WyborDaty
    Private WithEvents lk As LinkLabel
    ''' <summary>
    ''' Both ends are today until Init sets a period.
    ''' </summary>
    Private _DataOd As DateTime = DateTime.Today
    Private _DataDo As DateTime = DateTime.Today

    Public ReadOnly Property DataOd As DateTime
        Get
            Return _DataOd
        End Get
    End Property

    Public ReadOnly Property DataDo As DateTime
        Get
            Return _DataDo
        End Get
    End Property

    Public Function Init(Link As LinkLabel, Okres As enumWyborDatyOkresy) As Boolean
        ' With no link, nothing changes and False is returned.
        If Link Is Nothing Then Return False
        lk = Link
        Select Case Okres
            Case enumWyborDatyOkresy.Ostatnie30Dni
                _DataDo = DateTime.Today
                ' Going back 29 days gives a range of 30 days counting both ends.
                _DataOd = _DataDo.AddDays(-29)
        End Select
        UstawTekst()
        Return True
    End Function

    Private Sub UstawTekst()
        lk.Text = _DataOd.ToString("dd.MM.yyyy") & " - " & _DataDo.ToString("dd.MM.yyyy") & " ▼"
    End Sub

    Private Sub lk_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk.LinkClicked
        Using fm As New Form With {.Text = "Wybierz okres", .FormBorderStyle = FormBorderStyle.FixedToolWindow, .StartPosition = FormStartPosition.Manual,
                                   .ShowInTaskbar = False, .MinimizeBox = False, .MaximizeBox = False, .ClientSize = New Size(250, 105)}
            ' Both pickers start from the current range, so OK with no change keeps it.
            Dim dtOd As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Value = _DataOd, .Location = New Point(40, 10), .Width = 200}
            Dim dtDo As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Value = _DataDo, .Location = New Point(40, 40), .Width = 200}
            Dim btOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(84, 72)}
            Dim btAnuluj As New Button With {.Text = "Anuluj", .DialogResult = DialogResult.Cancel, .Location = New Point(165, 72)}
            fm.Controls.AddRange({New Label With {.Text = "Od:", .Location = New Point(8, 14), .AutoSize = True}, dtOd,
                                  New Label With {.Text = "Do:", .Location = New Point(8, 44), .AutoSize = True}, dtDo, btOk, btAnuluj})
            fm.AcceptButton = btOk : fm.CancelButton = btAnuluj
            ' StartPosition is Manual, so the dialog opens at the link's bottom-left corner, given
            ' in screen coordinates.
            fm.Location = lk.PointToScreen(New Point(0, lk.Height))
            If fm.ShowDialog(lk.FindForm) <> DialogResult.OK Then Exit Sub
            ' Compares dates only. A start later than the end shows an error and keeps the old
            ' range and text.
            If dtOd.Value.Date > dtDo.Value.Date Then
                Wspolne_RALSAZA.blad("~Data początkowa jest późniejsza niż końcowa", Nothing, Nothing, Nothing)
                Exit Sub
            End If
            ' The time of day from the pickers is dropped, so both ends stay plain dates.
            _DataOd = dtOd.Value.Date : _DataDo = dtDo.Value.Date
        End Using
        UstawTekst()
    End Sub
End Class
