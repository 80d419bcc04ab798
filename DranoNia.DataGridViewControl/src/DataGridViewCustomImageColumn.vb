''' <summary>
''' Description résumée de DataGridViewCustomImageColumn.
''' </summary>
Public Class DataGridViewCustomImageColumn
    Inherits DataGridViewImageColumn
    ''' <summary>
    ''' Cellule par défaut
    ''' </summary>
    Public Sub New()
        ' New rows get copies of this template, so every cell in the column is the custom image
        ' cell.
        Me.CellTemplate = New DataGridViewCustomImageCell()
    End Sub
    ''' <summary>
    ''' Cellule personnalisée
    ''' </summary>
    Public Sub New(ByVal template As DataGridViewCustomImageCell)
        Me.CellTemplate = template
    End Sub
End Class
