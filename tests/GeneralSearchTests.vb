''' <summary>
''' Checks that DbHandle.GeneralSearch moves a bound control to the row whose named column holds the
''' given value. For a DataGridView this is the current cell, and for a ListBox it is the selected
''' index. The table's second row is all DBNull, so the search must pass over null fields. In the
''' grid, the current column (1) is expected to stay while the row changes. The controls sit on a
''' shown form, so that they get a binding context and their rows.
''' </summary>
Public Class GeneralSearchTests
    Private ReadOnly Handle As New DbHandle
    Private ReadOnly Table As New DataTable

    Public Sub New()
        Table.Columns.Add("ID", GetType(Integer))
        Table.Columns.Add("Name", GetType(String))
        Table.Rows.Add(1, "甲")
        Table.Rows.Add(DBNull.Value, DBNull.Value)
        Table.Rows.Add(3, "丙")
        Table.Rows.Add(4, "丁")
    End Sub

    <Fact>
    Public Sub FindsTheRecordInAGrid()
        Using Form As New Form, Grid As New DataGridView
            Form.Controls.Add(Grid)
            Grid.DataSource = New DataView(Table)
            Form.Show()
            Grid.CurrentCell = Grid.Rows(0).Cells(1)
            Handle.GeneralSearch(3, "ID", Grid)
            Assert.Equal(2, Grid.CurrentCell.RowIndex)
            Assert.Equal(1, Grid.CurrentCell.ColumnIndex)
            Handle.GeneralSearch("丁", "Name", Grid)
            Assert.Equal(3, Grid.CurrentCell.RowIndex)
        End Using
    End Sub

    <Fact>
    Public Sub FindsTheRecordInAList()
        Using Form As New Form, List As New ListBox
            Form.Controls.Add(List)
            List.DataSource = Table
            List.DisplayMember = "Name"
            Form.Show()
            Handle.GeneralSearch(4, "ID", List)
            Assert.Equal(3, List.SelectedIndex)
            Handle.GeneralSearch("丙", "Name", List)
            Assert.Equal(2, List.SelectedIndex)
        End Using
    End Sub
End Class
