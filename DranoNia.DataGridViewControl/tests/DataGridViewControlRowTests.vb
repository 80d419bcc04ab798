''' <summary>
''' Checks DataGridViewControlRow over a plain list of values and over a DataTable row that carries
''' a key column, including its per-cell font and color setters. MakeGrid gives a grid with NAME and
''' CITY columns and one row.
''' </summary>
Public Class DataGridViewControlRowTests

    Private Shared Function MakeGrid() As DataGridView
        Dim grid As New DataGridView()
        grid.Columns.Add("NAME", "Name")
        grid.Columns.Add("CITY", "City")
        grid.Rows.Add()
        Return grid
    End Function

    <Fact>
    Public Sub CellTextReadsAndWritesTheDataByNameOrNumber()
        Using grid As DataGridView = MakeGrid()
            Dim data As New List(Of Object) From {"Ann", "Rome"}
            Dim row As New DataGridViewControlRow(grid.Rows(0), data)

            Assert.Equal("Rome", row.CellText("CITY"))
            ' Column numbers count from 1, so 1 is NAME and reads "Ann".
            Assert.Equal("Ann", row.CellText(1))
            ' An unknown column name reads as an empty string. Writing to one changes nothing, as
            ' the assert on the data below shows.
            Assert.Equal(String.Empty, row.CellText("ZIP"))

            row.CellText("CITY") = "Oslo"
            row.CellText("ZIP") = "ignored"
            Assert.Equal({"Ann", "Oslo"}, data)
        End Using
    End Sub

    <Fact>
    Public Sub CellTextAndCheckedSkipTheKeyOfAListTableRow()
        Using grid As New DataGridView(), table As New DataTable()
            ' The grid has no STP_Key column, while the table row starts with one.
            grid.Columns.Add("STP_Selected", "")
            grid.Columns.Add("NAME", "Name")
            grid.Rows.Add()
            table.Columns.Add("STP_Key")
            table.Columns.Add("STP_Selected", GetType(Boolean))
            table.Columns.Add("NAME")
            table.Rows.Add("K1", True, "Ann")
            Dim row As New DataGridViewControlRow(grid.Rows(0), table.Rows(0), "K1")

            Assert.Equal("Ann", row.CellText("NAME"))
            ' Number 1 is the grid's first column, STP_Selected, and gives True, not "K1": numbers
            ' follow the grid's columns and pass over the table's key.
            Assert.Equal(True, row.CellText(1))
            Assert.True(row.Checked)
            ' Data() returns the whole row, key included.
            Assert.Equal({"K1", True, "Ann"}, row.Data())

            ' Number 2 writes NAME, table item 2. Checked writes STP_Selected.
            row.CellText(2) = "Bea"
            row.Checked = False
            Assert.Equal({"K1", False, "Bea"}, table.Rows(0).ItemArray)
        End Using
    End Sub

    <Fact>
    Public Sub CellStylesReachTheCell()
        Using grid As DataGridView = MakeGrid()
            Dim row As New DataGridViewControlRow(grid.Rows(0), New List(Of Object) From {"Ann", "Rome"})
            Dim otherFamily As String = FontFamily.GenericMonospace.Name

            row.CellBold("NAME") = True
            row.CellFontName(2) = otherFamily
            ' &HFF puts 255 in the lowest byte and 0 in the two above it, and the cell shows it as
            ' Color.Red.
            row.CellForeColor("CITY") = &HFF

            Assert.True(grid.Rows(0).Cells(0).Style.Font.Bold)
            ' Bold set on NAME stays on that cell alone.
            Assert.False(grid.Rows(0).Cells(1).Style.Font.Bold)
            Assert.Equal(otherFamily, grid.Rows(0).Cells(1).Style.Font.Name)
            Assert.Equal(otherFamily, row.CellFontName("CITY"))
            ' As with CellText, an unknown column gives an empty string.
            Assert.Equal(String.Empty, row.CellFontName("ZIP"))
            Assert.Equal(Color.Red.ToArgb(), grid.Rows(0).Cells(1).Style.ForeColor.ToArgb())
        End Using
    End Sub

End Class
