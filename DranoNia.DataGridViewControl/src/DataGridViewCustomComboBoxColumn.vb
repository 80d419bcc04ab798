''' <summary>
''' Description résumée de DataGridViewCustomComboBoxColumn.
''' </summary>
Public Class DataGridViewCustomComboBoxColumn
    Inherits DataGridViewComboBoxColumn
    ''' <summary>
    ''' Cellule par défaut
    ''' </summary>
    Public Sub New()
        ' The grid copies this template for each new row, so every cell in the column is the
        ' custom combo box cell.
        CellTemplate = New DataGridViewCustomComboBoxCell()
    End Sub
    ''' <summary>
    ''' Cellule personnalisée
    ''' </summary>
    Public Sub New(ByVal template As DataGridViewCustomComboBoxCell)
        CellTemplate = template
    End Sub
End Class
