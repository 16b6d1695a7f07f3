''' <summary>
''' A double-click on a data row, or Enter in the grid, puts the current row's key into
''' ComboBoxPrenos and then closes the lookup. Prebaraj picks the key column: 4 reads vrabKluc, and
''' any other value reads nacKluc. Both must therefore be set before the form is used.
''' </summary>
Public Class frmPrikazSifrarnik

    Private Sub DataGridView1_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
        If e.RowIndex >= 0 Then Call Odberi()
    End Sub
    Private Sub DataGridView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGridView1.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            Call Odberi()
        End If
    End Sub
    ' The chosen row's key goes into the combo box that F2 was pressed in.
    Private Sub Odberi()
        If Prebaraj = 4 Then
            ComboBoxPrenos.SelectedValue = DataGridView1.CurrentRow.Cells("vrabKluc").Value
        Else
            ComboBoxPrenos.SelectedValue = DataGridView1.CurrentRow.Cells("nacKluc").Value
        End If
        Me.Close()
    End Sub

End Class
