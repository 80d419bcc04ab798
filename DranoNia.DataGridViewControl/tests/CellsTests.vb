''' <summary>
''' Checks the grid's custom cells and the header borders and Tab handling of DataGridViewEx. Each
''' test builds its own grid and disposes of it. The Tab test runs on a thread of its own, holding a
''' shown form. That thread writes its result and any exception into locals, which the test thread
''' reads only after Join returns.
''' </summary>
Public Class CellsTests

    <Fact>
    Public Sub PasswordCellFormatsItsValueAsTheMask()
        Using grid As New DataGridView()
            Dim column As New DataGridViewCustomPasswordTextBoxColumn()
            grid.Columns.Add(column)
            grid.Rows.Add()
            grid.Rows(0).Cells(0).Value = "secret"

            ' With the column as constructed, each of the six characters of "secret" is shown as
            ' ChrW(9679), so the stored value never appears in FormattedValue.
            Assert.Equal(New String(ChrW(9679), 6), grid.Rows(0).Cells(0).FormattedValue)

            column.UseSystemPasswordChar = False
            ' With UseSystemPasswordChar off, PasswordChar becomes the mask, again once per
            ' character: six # signs.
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
            ' Every input side starts as Single, so the result shows which sides were taken from
            ' it: Right and Bottom stay Single, while Left and Top become None.
            input.All = DataGridViewAdvancedCellBorderStyle.Single

            ' The placeholder is a fresh style that the override fills in. The override shown in
            ' the cells never reads the four Boolean flags.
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
            ' The same call is made before and after IsFooter is set, so any difference between
            ' the two results comes from that flag alone.
            Dim footer As DataGridViewAdvancedBorderStyle = grid.AdjustColumnHeaderBorderStyle(New DataGridViewAdvancedBorderStyle(), New DataGridViewAdvancedBorderStyle(), True, True)

            Assert.Equal(DataGridViewAdvancedCellBorderStyle.Single, main.Bottom)
            Assert.Equal(DataGridViewAdvancedCellBorderStyle.None, main.Top)
            Assert.Equal(DataGridViewAdvancedCellBorderStyle.Single, footer.Top)
            Assert.Equal(DataGridViewAdvancedCellBorderStyle.None, footer.Bottom)
        End Using
    End Sub

    <Fact>
    Public Sub TabInEditOnEnterStopsAtTheLastReadOnlyCell()
        Dim failure As Exception = Nothing
        Dim current As Point = Point.Empty
        ' A Tab that never returns would hang the test run, so it is pressed on a thread of its own.
        Dim worker As New Threading.Thread(Sub()
                                               Try
                                                   Using form As New Form(), grid As New TabGrid()
                                                       grid.Columns.Add("NAME", "Name")
                                                       grid.Columns.Add("CITY", "City")
                                                       grid.Columns.Add("AGE", "Age")
                                                       grid.Columns(1).ReadOnly = True
                                                       grid.Columns(2).ReadOnly = True
                                                       ' Without the new-row line, the one row added below
                                                       ' is the only row, and there is no further row for
                                                       ' Tab to move into.
                                                       grid.AllowUserToAddRows = False
                                                       grid.Rows.Add()
                                                       grid.EditMode = DataGridViewEditMode.EditOnEnter
                                                       form.Controls.Add(grid)
                                                       ' Showing the form gives the grid a handle, so that
                                                       ' CurrentCell and the key are handled as on a
                                                       ' visible grid.
                                                       form.Show()
                                                       grid.CurrentCell = grid.Rows(0).Cells(0)
                                                       grid.PressTab()
                                                       ' CurrentCellAddress is (column, row). The expected
                                                       ' (2, 0) is the AGE cell, the last of the two
                                                       ' read-only columns in the only row.
                                                       current = grid.CurrentCellAddress
                                                   End Using
                                               Catch ex As Exception
                                                   failure = ex
                                               End Try
                                           End Sub)
        ' As a background thread, a worker still stuck inside PressTab does not keep the test
        ' process alive after the assert fails.
        worker.IsBackground = True
        ' Windows Forms controls need a single-threaded apartment, like the one a UI thread runs
        ' in.
        worker.SetApartmentState(Threading.ApartmentState.STA)
        worker.Start()

        ' Join waits at most 10000 ms. A False result means the worker is still inside PressTab.
        Assert.True(worker.Join(10000), "Tab did not return")
        Assert.Null(failure)
        Assert.Equal(New Point(2, 0), current)
    End Sub

    Private Class TabGrid
        Inherits DataGridViewEx

        ''' <summary>
        ''' ProcessDialogKey is protected, so this subclass exposes it to deliver Tab to the grid
        ''' directly.
        ''' </summary>
        Public Sub PressTab()
            ProcessDialogKey(Keys.Tab)
        End Sub
    End Class

End Class
