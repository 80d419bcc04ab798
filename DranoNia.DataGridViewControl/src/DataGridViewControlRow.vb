' Wraps one DataGridViewRow together with the data record behind it, so callers can read and set
' cell values, checkbox state, colors and font flags by column name or by 1-based column number.
' Every keyed member first resolves its key through GetCellIndex, and -1 means no such column:
' getters then return a neutral default and setters do nothing. Values go to the data record at
' the cell index plus m_offset, while styles go to the grid row's cells, so the record and the row
' must line up column for column. The font members first fill in a missing cell font from the row,
' then from the grid.
Option Explicit On

Imports System.Windows.Forms

Public Class DataGridViewControlRow

    '=========================================================================================
    ' dependencies
    '=========================================================================================

    Private m_currentRow As DataGridViewRow = Nothing
    ''' <summary>
    ''' Used late-bound: whatever is passed in must support a default indexer and, unless it is a
    ''' DataRow, ToArray. Its positions are the cell indexes returned by GetCellIndex plus m_offset.
    ''' </summary>
    Private m_data As Object = Nothing
    Private m_key As String = String.Empty
    ''' <summary>
    ''' 1 for a DataRow of the list's table, whose column 0 is STP_Key; 0 for the row cache's list.
    ''' </summary>
    Private m_offset As Integer = 0


    '=========================================================================================
    ' constructor
    '=========================================================================================

    Public Sub New(currentRow As DataGridViewRow, ByRef currentData As Object, key As String)
        m_currentRow = currentRow
        m_data = currentData
        m_key = key
        ' A DataRow carries an extra leading column, so every cell index is shifted by one to
        ' reach it, and any other container is indexed as is. Example: grid column index 2 reads
        ' item 3 of a DataRow but item 2 of a list.
        m_offset = If(TypeOf currentData Is DataRow, 1, 0)
    End Sub

    Public Sub New(currentRow As DataGridViewRow, ByRef currentData As Object)
        ' Chains with an empty key, so Key reads String.Empty until it is set.
        MyClass.New(currentRow, currentData, String.Empty)
    End Sub


    '=========================================================================================
    ' row level properties
    '=========================================================================================

    Default Public Property BackColor(ByVal vKey As Object) As Integer
        Get
            Try
                ' The row's default color is converted to an OLE integer (0x00BBGGRR), so red
                ' gives 255. If reading the style throws, white's OLE value 16777215 is returned
                ' instead.
                Return ColorTranslator.ToOle(MyClass.m_currentRow.DefaultCellStyle.BackColor)
            Catch ex As Exception
                Return ColorTranslator.ToOle(Color.White)
            End Try
        End Get
        Set(value As Integer)
            Try
                ' FromOle turns the integer back into a Color. Any exception is swallowed, so a
                ' failed write leaves the row's style as it was.
                MyClass.m_currentRow.DefaultCellStyle.BackColor = ColorTranslator.FromOle(value)
            Catch ex As Exception

            End Try
        End Set
    End Property

    Public Property CellBold(ByVal vKey As Object) As Boolean
        Get
            Dim cellFont As DataGridViewControlFont = Nothing
            If Not GetCellIndex(vKey) = -1 Then
                ' A cell without its own font borrows the row's default font, then the grid's, so
                ' DataGridViewControlFont is built from a style that holds one. A getter therefore
                ' writes that font into the cell's style as a side effect.
                If MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font Is Nothing Then
                    MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font = MyClass.m_currentRow.DefaultCellStyle.Font
                End If
                If MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font Is Nothing Then
                    MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font = MyClass.m_currentRow.DataGridView.DefaultCellStyle.Font
                End If
                cellFont = New DataGridViewControlFont(MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style)
                Return cellFont.Bold
            Else
                ' Unknown column names and a numeric key of 0 both resolve to -1 and read as not
                ' bold.
                Return False
            End If
        End Get
        Set(value As Boolean)
            Dim cellFont As DataGridViewControlFont = Nothing
            If Not GetCellIndex(vKey) = -1 Then
                If MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font Is Nothing Then
                    MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font = MyClass.m_currentRow.DefaultCellStyle.Font
                End If
                If MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font Is Nothing Then
                    MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font = MyClass.m_currentRow.DataGridView.DefaultCellStyle.Font
                End If
                ' Replacing the style with a copy of itself gives this cell its own style
                ' instance. The bold change below then does not reach other cells that were
                ' assigned the same style object.
                MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style = New DataGridViewCellStyle(MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style)
                cellFont = New DataGridViewControlFont(MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style)
                cellFont.Bold = value
            End If
        End Set
    End Property

    Public Property CellFontName(ByVal vKey As Object) As String
        Get
            Dim cellFont As DataGridViewControlFont = Nothing
            If Not GetCellIndex(vKey) = -1 Then
                If MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font Is Nothing Then
                    MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font = MyClass.m_currentRow.DefaultCellStyle.Font
                End If
                If MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font Is Nothing Then
                    MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font = MyClass.m_currentRow.DataGridView.DefaultCellStyle.Font
                End If
                cellFont = New DataGridViewControlFont(MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style)
                Return cellFont.Name
            Else
                ' An unresolved key yields an empty name rather than an error.
                Return String.Empty
            End If
        End Get
        Set(value As String)
            Dim cellFont As DataGridViewControlFont = Nothing
            If Not GetCellIndex(vKey) = -1 Then
                If MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font Is Nothing Then
                    MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font = MyClass.m_currentRow.DefaultCellStyle.Font
                End If
                If MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font Is Nothing Then
                    MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font = MyClass.m_currentRow.DataGridView.DefaultCellStyle.Font
                End If
                ' Same copy-then-change step as CellBold, keeping the new font name on this cell
                ' only.
                MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style = New DataGridViewCellStyle(MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style)
                cellFont = New DataGridViewControlFont(MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style)
                cellFont.Name = value
            End If
        End Set
    End Property

    Public Property CellForeColor(ByVal vKey As Object) As Integer
        Get
            If Not GetCellIndex(vKey) = -1 Then
                If MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font Is Nothing Then
                    MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font = MyClass.m_currentRow.DefaultCellStyle.Font
                End If
                If MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font Is Nothing Then
                    MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font = MyClass.m_currentRow.DataGridView.DefaultCellStyle.Font
                End If
                ' Reads the fore color from the cell's own style as an OLE integer. An unresolved
                ' key gives black, which is 0.
                Return ColorTranslator.ToOle(MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.ForeColor)
            Else
                Return ColorTranslator.ToOle(Color.Black)
            End If
        End Get
        Set(value As Integer)
            If Not GetCellIndex(vKey) = -1 Then
                If MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font Is Nothing Then
                    MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font = MyClass.m_currentRow.DefaultCellStyle.Font
                End If
                If MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font Is Nothing Then
                    MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font = MyClass.m_currentRow.DataGridView.DefaultCellStyle.Font
                End If
                MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style = New DataGridViewCellStyle(MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style)
                ' The color is set on the copy made on the line above, so it stays local to this
                ' cell.
                MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.ForeColor = ColorTranslator.FromOle(value)
            End If
        End Set
    End Property

    Public Property CellImage(ByVal vKey As Object) As Integer
        Get
            If Not GetCellIndex(vKey) = -1 Then
                ' The image number lives in the same data slot that CellText reads, so that value
                ' must convert with CInt. A column that is not found returns -1.
                Return CInt(MyClass.Data(GetCellIndex(vKey) + m_offset))
            Else
                Return -1
            End If
        End Get
        Set(value As Integer)
            If Not GetCellIndex(vKey) = -1 Then
                ' Writes the integer into the data record, not into the grid cell, at the same
                ' shifted position.
                MyClass.Data(GetCellIndex(vKey) + m_offset) = value
            End If
        End Set
    End Property

    Public Property CellItalic(ByVal vKey As Object) As Boolean
        Get
            Dim cellFont As DataGridViewControlFont = Nothing
            If Not GetCellIndex(vKey) = -1 Then
                If MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font Is Nothing Then
                    MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font = MyClass.m_currentRow.DefaultCellStyle.Font
                End If
                If MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font Is Nothing Then
                    MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font = MyClass.m_currentRow.DataGridView.DefaultCellStyle.Font
                End If
                cellFont = New DataGridViewControlFont(MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style)
                Return cellFont.Italic
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            Dim cellFont As DataGridViewControlFont = Nothing
            If Not GetCellIndex(vKey) = -1 Then
                If MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font Is Nothing Then
                    MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font = MyClass.m_currentRow.DefaultCellStyle.Font
                End If
                If MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font Is Nothing Then
                    MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font = MyClass.m_currentRow.DataGridView.DefaultCellStyle.Font
                End If
                cellFont = New DataGridViewControlFont(MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style)
                cellFont.Italic = value
            End If
        End Set
    End Property

    Public Property CellStrikeThru(ByVal vKey As Object) As Boolean
        Get
            Dim cellFont As DataGridViewControlFont = Nothing
            If Not GetCellIndex(vKey) = -1 Then
                If MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font Is Nothing Then
                    MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font = MyClass.m_currentRow.DefaultCellStyle.Font
                End If
                If MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font Is Nothing Then
                    MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font = MyClass.m_currentRow.DataGridView.DefaultCellStyle.Font
                End If
                cellFont = New DataGridViewControlFont(MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style)
                Return cellFont.Strikethrough
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            Dim cellFont As DataGridViewControlFont = Nothing
            If Not GetCellIndex(vKey) = -1 Then
                If MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font Is Nothing Then
                    MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font = MyClass.m_currentRow.DefaultCellStyle.Font
                End If
                If MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font Is Nothing Then
                    MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style.Font = MyClass.m_currentRow.DataGridView.DefaultCellStyle.Font
                End If
                cellFont = New DataGridViewControlFont(MyClass.m_currentRow.Cells(GetCellIndex(vKey)).Style)
                cellFont.Strikethrough = value
            End If
        End Set
    End Property

    Public Property CellText(ByVal vKey As Object) As Object
        Get
            If Not GetCellIndex(vKey) = -1 Then
                ' Reads from the data record rather than from the grid cell. GetCellIndex gives
                ' the grid column index, and m_offset shifts it past a DataRow's leading column.
                ' Example: numeric key 1 gives index 0, so a list is read at 0 and a DataRow at 1.
                Return MyClass.Data(GetCellIndex(vKey) + m_offset)
            Else
                ' A missing column reads as an empty string.
                Return String.Empty
            End If
        End Get
        Set(value As Object)
            If Not GetCellIndex(vKey) = -1 Then
                ' The value is stored in the record at the shifted position. The grid cell itself
                ' is not touched here.
                MyClass.Data(GetCellIndex(vKey) + m_offset) = value
            End If
        End Set
    End Property

    Public Property Checked() As Boolean
        Get
            If Not GetCellIndex("STP_Selected") = -1 Then
                ' The checked value is the STP_Selected column's cell, found as CellText finds
                ' it. If the grid has no such column, reads give False and writes are dropped.
                Return CBool(MyClass.Data(GetCellIndex("STP_Selected") + m_offset))
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If Not GetCellIndex("STP_Selected") = -1 Then
                MyClass.Data(GetCellIndex("STP_Selected") + m_offset) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' With no index, the whole collection is returned through ToArray, or a DataRow's ItemArray.
    ''' With an index, it goes straight to m_data's indexer and is not shifted like the cell keys.
    ''' </summary>
    Public Property [Data](Optional index As Object = Nothing) As Object
        Get
            If index Is Nothing Then
                ' m_data is late-bound, so ItemArray or ToArray is resolved at run time. For a
                ' DataRow the ItemArray includes the leading column, so positions in the returned
                ' array match the shifted indexes that CellText and CellImage use.
                Return If(TypeOf MyClass.m_data Is DataRow, MyClass.m_data.ItemArray, MyClass.m_data.ToArray())
            Else
                ' Positions passed here are already shifted by the callers in this class. For
                ' example, CellText passes the cell index plus m_offset.
                Return MyClass.m_data(index)
            End If
        End Get
        Set(value As Object)
            MyClass.m_data(index) = value
        End Set
    End Property

    Public Property ForeColor() As Integer
        Get
            Try
                ' Same OLE conversion as BackColor, but it falls back to black (0) when reading
                ' the row style throws.
                Return ColorTranslator.ToOle(MyClass.m_currentRow.DefaultCellStyle.ForeColor)
            Catch ex As Exception
                Return ColorTranslator.ToOle(Color.Black)
            End Try
        End Get
        Set(value As Integer)
            Try
                ' Applies to the row's default style, so it shows on every cell whose own style
                ' sets no fore color. Failures are swallowed as in BackColor.
                MyClass.m_currentRow.DefaultCellStyle.ForeColor = ColorTranslator.FromOle(value)
            Catch ex As Exception

            End Try
        End Set
    End Property

    Public Property Key() As String
        Get
            Return MyClass.m_key
        End Get
        Set(value As String)
            MyClass.m_key = value
        End Set
    End Property


    ''' <summary>
    ''' Maps a key to a zero-based grid column index. A String is compared with each column's Name
    ''' in column order, the first match wins, and no match gives -1. Any other key is treated as a
    ''' 1-based column number. A Nothing key throws at GetType before either path is taken.
    ''' </summary>
    Private Function GetCellIndex(key As Object) As Integer
        Dim myIndex As Integer = -1
        ' Only a key whose runtime type is exactly String takes the name path. A Char or any
        ' numeric type goes through the subtraction below.
        If key.GetType() Is GetType(String) Then
            For Each currCol As DataGridViewColumn In MyClass.m_currentRow.DataGridView.Columns()
                If currCol.Name = key Then
                    myIndex = currCol.Index()
                    Exit For
                End If
            Next
        Else
            ' Late-bound subtraction turns the 1-based number into a grid index. Key 3 gives 2,
            ' and key 0 gives -1, which every caller treats as not found.
            myIndex = CInt(key - 1)
        End If
        Return myIndex
    End Function

End Class
