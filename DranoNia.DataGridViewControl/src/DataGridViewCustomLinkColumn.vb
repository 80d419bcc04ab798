''' <summary>
''' Description résumée de DataGridViewCustomLinkColumn.
''' </summary>
Public Class DataGridViewCustomLinkColumn
    Inherits DataGridViewLinkColumn
    ''' <summary>
    ''' Cellule par défaut
    ''' </summary>
    Public Sub New()
        ' New rows get copies of this template, so every cell in the column is the custom link
        ' cell.
        CellTemplate = New DataGridViewCustomLinkCell()
    End Sub
    ''' <summary>
    ''' Cellule personnalisée
    ''' </summary>
    Public Sub New(ByVal template As DataGridViewCustomLinkCell)
        CellTemplate = template
    End Sub
End Class
