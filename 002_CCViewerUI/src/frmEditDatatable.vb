''' <summary>
''' Shows a DataTable in a bound grid, so edits go straight into the caller's table, and both OK and
''' Cancel simply close. On first show the grid width minus 65 is split evenly across columns, e.g.
''' 465 wide with 4 columns gives 100 each. Grid data errors appear as a message box.
''' </summary>
Public Class frmEditDatatable

	Private mTable As DataTable

	Public Property Table As DataTable
		Get
			Return mTable
		End Get
		Set(value As DataTable)
			mTable = value
			dataGrid.DataSource = mTable
		End Set
	End Property

	Private Sub btCancel_Click(sender As Object, e As EventArgs) Handles btCancel.Click
		Me.Close()
	End Sub

	Private Sub btOK_Click(sender As Object, e As EventArgs) Handles btOK.Click
		Me.Close()
	End Sub

	Private Sub frmEditDatatable_Shown(sender As Object, e As EventArgs) Handles Me.Shown
		For Each col As DataGridViewColumn In dataGrid.Columns
			col.Width = CInt((dataGrid.Width - 65) / dataGrid.Columns.Count)
		Next
	End Sub

	Private Sub dataGrid_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dataGrid.DataError
		MessageBox.Show(e.Exception.Message)
	End Sub
End Class
