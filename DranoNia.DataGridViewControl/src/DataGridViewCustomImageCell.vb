''' <summary>
''' The cell of DataGridViewCustomImageColumn.
''' </summary>
Public Class DataGridViewCustomImageCell
    Inherits DataGridViewImageCell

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
