''' <summary>
''' One cached row: the values of its fields, by column index, and whether RowLoaded was raised.
''' </summary>
Public Class DataGridViewControlCacheElement
    Public ReadOnly Property Fields As List(Of Object) = New List(Of Object)
    Public Property RowLoadedRaised As Boolean = False
End Class
