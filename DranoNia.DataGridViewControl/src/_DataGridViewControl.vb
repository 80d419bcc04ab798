''' <summary>
''' The delete, find, sort, scroll and edit methods of DataGridViewControl.
''' </summary>
Public Interface _DataGridViewControl
    Sub DeleteNonSelectedRows()
    ''' <summary>
    ''' A row of -1 is what the caller gets when no row is given.
    ''' </summary>
    Sub DeleteRow(Optional row As Integer = -1)
    Sub DeleteSelectedRows()
    ''' <summary>
    ''' The result is typed Object, so a caller must test or cast it. The search column and start
    ''' row default to 1.
    ''' </summary>
    Function FindItem(text As String, Optional column As Integer = 1, Optional startRow As Integer = 1, Optional exactMatch As Boolean = False) As Object
    Function FindFirst(sql As String, Optional showOnTop As Boolean = True) As Integer
    ''' <summary>
    ''' The columns are passed as Object, and the order defaults to SORT.AUTO.
    ''' </summary>
    Sub DoSort(columns As Object, Optional sortOrder As DataGridViewControl.SORT = DataGridViewControl.SORT.AUTO)
    Sub DoColumnScroll(index As Object)
    Sub DoEdit(rowIndex As Integer, columnIndex As Object)
End Interface
