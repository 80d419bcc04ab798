''' <summary>
''' The cell of DataGridViewCustomComboBoxColumn.
''' </summary>
Public Class DataGridViewCustomComboBoxCell
    Inherits DataGridViewComboBoxCell

    ''' <summary>
    ''' Only the right and bottom borders are kept from the grid's input, as in
    ''' DataGridViewCustomTextBoxCell.
    ''' </summary>
    Public Overrides Function AdjustCellBorderStyle(ByVal dataGridViewAdvancedBorderStyleInput As DataGridViewAdvancedBorderStyle, ByVal dataGridViewAdvancedBorderStylePlaceholder As DataGridViewAdvancedBorderStyle, ByVal singleVerticalBorderAdded As Boolean, ByVal singleHorizontalBorderAdded As Boolean, ByVal isFirstDisplayedColumn As Boolean, ByVal isFirstDisplayedRow As Boolean) As DataGridViewAdvancedBorderStyle
        dataGridViewAdvancedBorderStylePlaceholder.All = DataGridViewAdvancedCellBorderStyle.None
        dataGridViewAdvancedBorderStylePlaceholder.Right = dataGridViewAdvancedBorderStyleInput.Right
        dataGridViewAdvancedBorderStylePlaceholder.Bottom = dataGridViewAdvancedBorderStyleInput.Bottom
        Return dataGridViewAdvancedBorderStylePlaceholder
    End Function
End Class
