Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Mono's DataGridView makes no column for a Byte() data column when it generates the columns of
    ''' a bound table (.NET makes an image column), so UstawDGV would find no "flw" column. The missing
    ''' columns are added here as image columns; under .NET nothing is missing and nothing is added.
    ''' </summary>
    Private Sub dgv_dok_DataSourceChanged(sender As Object, e As EventArgs) Handles dgv_dok.DataSourceChanged
        Dim DT As DataTable = TryCast(dgv_dok.DataSource, DataTable)
        If DT Is Nothing Then Exit Sub
        For Each col As DataColumn In DT.Columns
            If col.DataType Is GetType(Byte()) AndAlso dgv_dok.Columns(col.ColumnName) Is Nothing Then
                dgv_dok.Columns.Add(New DataGridViewImageColumn With {.Name = col.ColumnName, .DataPropertyName = col.ColumnName})
            End If
        Next
    End Sub
End Class
