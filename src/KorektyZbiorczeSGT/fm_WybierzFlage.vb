''' <summary>
''' Picks one of the free flag numbers. The caller fills dgv.DataSource with columns ID (number)
''' and FLW (image, shown from Form1.FlagaImage). WybranaFlagaId is -1 when cancelled.
''' </summary>
Public Class fm_WybierzFlage
    Inherits Form

    ''' <summary>
    ''' The grid is read-only with one full-row selection; a row counts as chosen only through OK or
    ''' a double click.
    ''' </summary>
    Friend WithEvents dgv As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
                                                    .RowHeadersVisible = False, .MultiSelect = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
                                                    .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Private WithEvents bt_OK As New Button With {.Text = "OK"}
    Private ReadOnly bt_Anuluj As New Button With {.Text = "Anuluj", .DialogResult = DialogResult.Cancel}

    ''' <summary>
    ''' Stays -1 unless OK or a double click happens while a row is current, so Anuluj and Esc leave
    ''' -1.
    ''' </summary>
    Private _WybranaFlagaId As Integer = -1
    Public ReadOnly Property WybranaFlagaId As Integer
        Get
            Return _WybranaFlagaId
        End Get
    End Property

    Public Sub New()
        Text = "Wybierz numer flagi"
        ClientSize = New Size(260, 300)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False : MaximizeBox = False : ShowInTaskbar = False
        Dim pn As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34, .FlowDirection = FlowDirection.RightToLeft}
        pn.Controls.AddRange({bt_Anuluj, bt_OK})
        Controls.Add(dgv) : Controls.Add(pn)
        AcceptButton = bt_OK : CancelButton = bt_Anuluj
    End Sub

    Private kId, kFlw As DataGridViewColumn 'kolumny ID i FLW

    ''' <summary>
    ''' Runs on Load and after every binding. It finds the ID and FLW columns by name, ignoring
    ''' case, and renames their headers.
    ''' </summary>
    Private Sub dgv_DataBindingComplete(sender As Object, e As EventArgs) Handles dgv.DataBindingComplete, Me.Load
        For Each c As DataGridViewColumn In dgv.Columns
            Select Case c.Name.ToUpper
                Case "ID" : kId = c : c.HeaderText = "Numer flagi"
                Case "FLW" : kFlw = c : c.HeaderText = "Flaga"
            End Select
        Next
        ' Kolumna obrazu, gdy siatka nie pokazuje kolumny FLW (pusta kolumna obrazu).
        If kId IsNot Nothing AndAlso kFlw Is Nothing Then
            ' Added only once, because kFlw stays set afterwards; its cells get their images in
            ' dgv_CellFormatting.
            kFlw = New DataGridViewImageColumn With {.Name = "Flaga", .HeaderText = "Flaga"}
            dgv.Columns.Add(kFlw)
        End If
    End Sub

    Private Sub dgv_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgv.CellFormatting
        ' Only data rows of the image column are filled, and only after both columns are known.
        If e.RowIndex < 0 OrElse kId Is Nothing OrElse kFlw Is Nothing OrElse e.ColumnIndex <> kFlw.Index Then Exit Sub
        Dim nr As Integer = CInt(dgv.Rows(e.RowIndex).Cells(kId.Index).Value)
        ' The flag number is the index into Form1.FlagaImage; a number outside that array leaves
        ' the cell value as it is.
        If nr >= 0 AndAlso nr < Form1.FlagaImage.Length Then e.Value = Form1.FlagaImage(nr)
    End Sub

    Private Sub bt_OK_Click(sender As Object, e As EventArgs) Handles bt_OK.Click, dgv.CellDoubleClick
        If dgv.CurrentRow Is Nothing OrElse kId Is Nothing Then Exit Sub
        ' Setting DialogResult closes the modal dialog. Without a current row nothing happens and
        ' the window stays open.
        _WybranaFlagaId = CInt(dgv.CurrentRow.Cells(kId.Index).Value)
        DialogResult = DialogResult.OK
    End Sub
End Class
