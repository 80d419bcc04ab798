''' <summary>
''' Description résumée de DataGridViewCustomCheckBoxColumn.
''' </summary>
Public Class DataGridViewCustomCheckBoxColumn
    Inherits DataGridViewCheckBoxColumn
    ''' <summary>
    ''' Cellule par défaut
    ''' </summary>
    Public Sub New()
        ' The grid copies this template for each new row, so every cell in the column is the
        ' custom check box cell.
        Me.CellTemplate = New DataGridViewCustomCheckBoxCell()
    End Sub
    ''' <summary>
    ''' Cellule personnalisée
    ''' </summary>
    Public Sub New(ByVal template As DataGridViewCustomCheckBoxCell)
        Me.CellTemplate = template
    End Sub

End Class
