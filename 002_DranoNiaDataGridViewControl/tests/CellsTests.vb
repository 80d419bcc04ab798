Public Class CellsTests

    <Fact>
    Public Sub PasswordCellFormatsItsValueAsTheMask()
        Using grid As New DataGridView()
            Dim column As New DataGridViewCustomPasswordTextBoxColumn()
            grid.Columns.Add(column)
            grid.Rows.Add()
            grid.Rows(0).Cells(0).Value = "secret"

            Assert.Equal(New String(ChrW(9679), 6), grid.Rows(0).Cells(0).FormattedValue)

            column.UseSystemPasswordChar = False
            column.PasswordChar = "#"c
            Assert.Equal("######", grid.Rows(0).Cells(0).FormattedValue)
        End Using
    End Sub

    <Fact>
    Public Sub CustomCellsKeepOnlyRightAndBottomBorders()
        Dim cells As DataGridViewCell() = {New DataGridViewCustomCheckBoxCell(), New DataGridViewCustomComboBoxCell(),
                                           New DataGridViewCustomImageCell(), New DataGridViewCustomLinkCell()}
        For Each cell As DataGridViewCell In cells
            Dim input As New DataGridViewAdvancedBorderStyle()
            input.All = DataGridViewAdvancedCellBorderStyle.Single

            Dim result As DataGridViewAdvancedBorderStyle = cell.AdjustCellBorderStyle(input, New DataGridViewAdvancedBorderStyle(), True, True, True, True)

            Assert.Equal(DataGridViewAdvancedCellBorderStyle.None, result.Left)
            Assert.Equal(DataGridViewAdvancedCellBorderStyle.None, result.Top)
            Assert.Equal(DataGridViewAdvancedCellBorderStyle.Single, result.Right)
            Assert.Equal(DataGridViewAdvancedCellBorderStyle.Single, result.Bottom)
        Next
    End Sub

    <Fact>
    Public Sub FooterHeaderHasItsLineOnTopAndTheMainHeaderAtTheBottom()
        Using grid As New DataGridViewEx()
            Dim main As DataGridViewAdvancedBorderStyle = grid.AdjustColumnHeaderBorderStyle(New DataGridViewAdvancedBorderStyle(), New DataGridViewAdvancedBorderStyle(), True, True)
            grid.IsFooter = True
            Dim footer As DataGridViewAdvancedBorderStyle = grid.AdjustColumnHeaderBorderStyle(New DataGridViewAdvancedBorderStyle(), New DataGridViewAdvancedBorderStyle(), True, True)

            Assert.Equal(DataGridViewAdvancedCellBorderStyle.Single, main.Bottom)
            Assert.Equal(DataGridViewAdvancedCellBorderStyle.None, main.Top)
            Assert.Equal(DataGridViewAdvancedCellBorderStyle.Single, footer.Top)
            Assert.Equal(DataGridViewAdvancedCellBorderStyle.None, footer.Bottom)
        End Using
    End Sub

End Class
