Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Mono's DataGridView makes no column for a Byte() data column when it generates the columns of
    ''' a bound table (.NET makes an image column), so UstawDGV would find no "flw" column. The missing
    ''' columns are added here as image columns, at the place of their data column once the grid has
    ''' made the others (the click handler takes column 0 as "Zaznacz"); a column added so at an
    ''' earlier binding outlives the others, so it is put back at its place. Under .NET nothing is
    ''' missing and nothing is added.
    ''' </summary>
    Private Sub dgv_dok_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgv_dok.DataBindingComplete
        Dim DT As DataTable = TryCast(dgv_dok.DataSource, DataTable)
        If DT Is Nothing Then Exit Sub
        For Each col As DataColumn In DT.Columns
            If col.DataType Is GetType(Byte()) AndAlso (dgv_dok.Columns(col.ColumnName) Is Nothing OrElse dgv_dok.Columns(col.ColumnName).Index <> col.Ordinal) Then
                If dgv_dok.Columns(col.ColumnName) IsNot Nothing Then dgv_dok.Columns.Remove(col.ColumnName)
                dgv_dok.Columns.Insert(Math.Min(col.Ordinal, dgv_dok.Columns.Count), New DataGridViewImageColumn With {.Name = col.ColumnName, .DataPropertyName = col.ColumnName})
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mono scales a control's size with the font but not its MaximumSize, so these links (13 px high at
    ''' the designer's 6 x 13 font) stay lower than their text and show and take no click. Scaled here as
    ''' .NET does; under .NET nothing changes.
    ''' </summary>
    Private Sub Form1_LoadMono(sender As Object, e As EventArgs) Handles MyBase.Load
        If Type.GetType("Mono.Runtime") Is Nothing Then Exit Sub
        For Each l As LinkLabel In {lk_MagazynySRC, lk_MagazynDST, lk_RodzajTowarow}
            l.MaximumSize = New Size(CInt(l.MaximumSize.Width * CurrentAutoScaleDimensions.Width / 6), CInt(l.MaximumSize.Height * CurrentAutoScaleDimensions.Height / 13))
        Next
    End Sub

    ''' <summary>
    ''' Mono's image cell turns a DBNull value into an image through ImageConverter, which throws while
    ''' the grid paints (a row without a flag in "flw"), and draws its "missing image" for Nothing. Here
    ''' it becomes an empty image, so nothing shows, as under .NET.
    ''' </summary>
    Private Shared ReadOnly BrakObrazka As New Bitmap(1, 1)
    Private Sub dgv_dok_CellFormattingNull(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgv_dok.CellFormatting
        If e.ColumnIndex >= 0 AndAlso TypeOf dgv_dok.Columns(e.ColumnIndex) Is DataGridViewImageColumn AndAlso IsDBNull(e.Value) Then
            e.Value = BrakObrazka
            e.FormattingApplied = True
        End If
    End Sub
End Class
