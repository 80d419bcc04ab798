''' <summary>
''' Description résumée de DataGridViewCustomTextBoxColumn.
''' </summary>
Public Class DataGridViewCustomTextBoxColumn
    Inherits DataGridViewTextBoxColumn
    ''' <summary>
    ''' Cellule par défaut
    ''' </summary>
    Public Sub New()
        CellTemplate = New DataGridViewCustomTextBoxCell()
    End Sub
    ''' <summary>
    ''' Cellule personnalisée
    ''' </summary>
    Public Sub New(ByVal template As DataGridViewCustomTextBoxCell)
        CellTemplate = template
    End Sub
End Class
