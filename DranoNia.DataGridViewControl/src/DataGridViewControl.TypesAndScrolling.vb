' Keeps the main grid, the footer grid and two separate scrollbars in step, and declares the event
' signatures and option enums the control uses. When the grid scrolls, its handler copies the new
' position into the scrollbar and the footer. When a scrollbar moves, its handler pushes the value
' back into the grids. On vertical scrolls the row cache is cut down to the rows on screen.
' Deletes started in the grid are cancelled and done through DeleteRow or DeleteSelectedRows, and
' when the handle goes away a hidden control releases its COM recordset.
Imports System.Collections.Generic
Imports System.Windows.Forms

Partial Public Class DataGridViewControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' These delegates fix the signatures of the control's events; a ByRef parameter such as
    ''' Cancel, ToolTip or Item lets a handler hand a value back to the code that raised the event.
    ''' </summary>
    Public Delegate Sub AfterAddNewEventHandler()
    Public Delegate Sub AfterCellClickEventHandler(ByVal Row As Integer, ByVal Col As Integer, ByVal Button As Short, ByVal Shift As Short)
    Public Delegate Sub AfterCellEditEventHandler(ByRef Row As Integer, ByRef Col As Integer, ByVal Text As String)
    Public Delegate Sub AfterColumnDragDropEventHandler(ByVal Col As Integer, ByVal NewPos As Integer)
    Public Delegate Sub AfterDeleteEventHandler()
    Public Delegate Sub AfterSortEventHandler()
    Public Delegate Sub AfterUpdateEventHandler(ByVal Row As Integer, ByVal Col As Integer, ByVal Text As String)
    Public Delegate Sub BeforeDeleteEventHandler(ByVal Row As Integer, ByRef Cancel As Boolean)
    Public Delegate Sub CancelAddNewEventHandler()
    Public Delegate Sub CellClickEventHandler(ByVal Row As Integer, ByVal Col As Integer, ByVal Button As Short, ByVal Shift As Short)
    Public Delegate Sub CellDblClickEventHandler(ByVal Row As Integer, ByVal Col As Integer)
    Public Delegate Sub ClickEventHandler(ByRef Button As Short, ByRef Shift As Short)
    Public Delegate Sub ColumnClickEventHandler(ByVal Col As Integer, ByVal Button As Short)
    Public Delegate Sub ColumnDblClickEventHandler(ByVal Col As Integer)
    Public Delegate Sub ColumnResizedEventHandler(ByVal Col As Integer, ByVal Width As Integer)
    Public Delegate Sub DblClickEventHandler()
    Public Delegate Sub DeleteProgressEventHandler(ByVal Row As Integer, ByVal Rows As Integer, ByRef Cancel As Boolean)
    Public Delegate Sub ErrorAddNewEventHandler(ByVal [Error] As Integer, ByVal Description As String)
    Public Delegate Sub ErrorCopyRowEventHandler(ByVal Row As Integer, ByVal [Error] As Integer, ByVal Description As String)
    Public Delegate Sub ErrorDeleteEventHandler(ByVal Row As Integer, ByVal [Error] As Integer, ByVal Description As String)
    Public Delegate Sub ErrorEditEventHandler(ByVal Col As Integer, ByVal Text As String, ByVal [Error] As Integer)
    Public Delegate Sub ErrorSortEventHandler(ByVal Col As Integer, ByVal [Error] As Integer, ByVal Description As String)
    Public Delegate Sub ErrorUpdateEventHandler(ByVal Row As Integer, ByVal Col As Integer, ByVal Text As String, ByVal [Error] As Integer, ByVal Description As String)
    Public Delegate Sub KeyDownEventHandler(ByVal KeyCode As Integer, ByVal Control As Boolean, ByVal Alt As Boolean, ByVal Shift As Boolean)
    Public Delegate Sub KeyUpEventHandler(ByVal KeyCode As Integer, ByVal Control As Boolean, ByVal Alt As Boolean, ByVal Shift As Boolean)
    Public Delegate Sub MouseMoveEventHandler(ByRef Button As Short, ByRef Shift As Short, ByRef x As Single, ByRef y As Single)
    Public Delegate Sub OLEDragDropEventHandler(ByRef Data As DataGridViewControlDataObject, ByRef Effect As Integer, ByRef Button As Short, ByRef Shift As Short, ByRef x As Single, ByRef Y As Single)
    Public Delegate Sub OnCheckBoxChangeEventHandler(ByVal Row As Integer, ByVal NewState As Boolean, ByRef Cancel As Boolean)
    Public Delegate Sub OnMouseMoveEventHandler(ByVal Row As Integer, ByVal Col As Integer, ByVal Button As Short, ByVal Shift As Short, ByRef ToolTip As String)
    Public Delegate Sub OnScrollBarMoveEventHandler(ByVal ScrollBar As Integer, ByVal Row As Integer, ByVal Desc As Integer, ByRef ToolTip As String)
    Public Delegate Sub RowChangeEventHandler(ByVal Row As Integer)
    Public Delegate Sub RowLoadedEventHandler(ByVal Row As Integer, ByRef Item As DataGridViewControlRow)
    Public Delegate Sub ScrollEventHandler(ByVal ScrollBar As Integer)
    Public Delegate Sub StartAddNewEventHandler()
    Public Delegate Sub StartColumnSizingEventHandler(ByVal Col As Integer, ByRef Cancel As Boolean)

    Public Enum CHECKBOX As Integer
        STANDARD = 0
        MODERN = 1
        XP = 2
    End Enum

    ''' <summary>
    ''' BOTH equals VLINE Or HLINE, since 1 Or 2 = 3; SB follows the same numbering, with AUTO at 4
    ''' lying outside those bits.
    ''' </summary>
    Public Enum GRID As Integer
        NONE = 0
        VLINE = 1
        HLINE = 2
        BOTH = 3
    End Enum

    Public Enum Mode As Integer
        Recordset = 0
        List = 1
        RandomAccess = 2
    End Enum

    Public Enum RecordsetType As Integer
        Unknown = 0
        ADODB = 1
        DAO = 2
    End Enum

    Public Enum SB As Integer
        NONE = 0
        VERTICAL = 1
        HORIZONTAL = 2
        BOTH = 3
        AUTO = 4
    End Enum

    Public Enum SORT As Integer
        NONE = 0
        ASC = 1
        DESC = 2
        AUTO = 3
    End Enum

    ''' <summary>
    ''' Scroll is raised with 0 for a horizontal move and 1 for a vertical one, and OnScrollBarMove
    ''' uses 1 for vertical as well; every event here is held back while m_blockEvents is set.
    ''' </summary>
    Private Sub dgvMain_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles dgvMain.Scroll
        Try
            If (e.ScrollOrientation = System.Windows.Forms.ScrollOrientation.HorizontalScroll) Then
                sbHorizontal.ScrollBar.Value = e.NewValue
                ' The footer's offset is copied from the main grid, so its columns stay lined up
                ' under the main grid's columns.
                Me.dgvFooter.HorizontalScrollingOffset = Me.dgvMain.HorizontalScrollingOffset
                If Not Me.m_blockEvents Then RaiseEvent Scroll(0)
            ElseIf (e.ScrollOrientation = System.Windows.Forms.ScrollOrientation.VerticalScroll) Then
                ' Walking the keys from last to first means a removal only shifts indexes that
                ' have already been visited. Only keys inside the displayed range are kept: with
                ' row 10 first on screen and 5 rows displayed, counting partly shown ones, keys 10
                ' to 14 stay and all others are dropped.
                For index = m_rowCache.Keys.Count - 1 To 0 Step -1
                    If (m_rowCache.Keys(index) < dgvMain.FirstDisplayedScrollingRowIndex) Or (m_rowCache.Keys(index) > dgvMain.FirstDisplayedScrollingRowIndex + dgvMain.DisplayedRowCount(True) - 1) Then
                        m_rowCache.Remove(m_rowCache.Keys(index))
                    End If
                Next
                ' The vertical scrollbar's value is a row index, the same unit that
                ' VerticalScrollbar_Scroll reads back.
                sbVertical.ScrollBar.Value = e.NewValue
                ' This fires only while the left mouse button is held, which is the case when the
                ' bar is being dragged. Row is passed 1-based, so first displayed index 9 becomes
                ' 10. Desc is 0 when the value grew (scrolling down) and 1 otherwise.
                If (System.Windows.Input.Mouse.LeftButton = System.Windows.Input.MouseButtonState.Pressed) Then If Not Me.m_blockEvents Then RaiseEvent OnScrollBarMove(1, dgvMain.FirstDisplayedScrollingRowIndex + 1, If(e.NewValue - e.OldValue > 0, 0, 1), String.Empty)
                If Not Me.m_blockEvents Then RaiseEvent Scroll(1)
            End If
        Catch ex As Exception
            ' Errors are logged instead of being let out of the grid's event handler.
            Me.m_logger.Error(ex)
        End Try
    End Sub

    Private Sub dgvMain_UserDeletingRow(ByVal sender As Object, ByVal e As DataGridViewRowCancelEventArgs) Handles dgvMain.UserDeletingRow
        Try
            ' The grid raises this once per selected row, in the order of SelectedRows, and moves
            ' past the row of each cancelled call. The call for the first selected row deletes
            ' them all, so the grid has none left to go on to; a later call, left only when the
            ' host cancelled, deletes nothing. DeleteRow takes a 1-based row number.
            If e.Row Is dgvMain.SelectedRows(0) Then
                If dgvMain.SelectedRows.Count > 1 Then DeleteSelectedRows() Else DeleteRow(e.Row.Index + 1)
            End If
            ' Cancelling stops the grid from removing the row itself, so removal is left to
            ' DeleteRow, also when it throws.
            e.Cancel = True
        Catch ex As Exception
            Me.m_logger.Error(ex)
            e.Cancel = True
        End Try
    End Sub

    ''' <summary>
    ''' The scrollbar value is used directly as a pixel offset for both grids, which mirrors
    ''' dgvMain_Scroll writing the grid's e.NewValue into this bar. The Double value is rounded to
    ''' an Integer when it is assigned.
    ''' </summary>
    Private Sub HorizontalScrollbar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Controls.Primitives.ScrollEventArgs)
        Try
            Me.dgvMain.HorizontalScrollingOffset = e.NewValue
            Me.dgvFooter.HorizontalScrollingOffset = e.NewValue
        Catch ex As Exception
            Me.m_logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The recordset is closed and released only when the control is not visible; while it is
    ''' visible the reference is kept.
    ''' </summary>
    Protected Overrides Sub OnHandleDestroyed(e As System.EventArgs)
        Try
            If (Me.m_recordset IsNot Nothing) Then
                If (Me.Visible = False) Then
                    Try
                        ' A failure to close is ignored, so the COM reference is still released
                        ' and the field cleared.
                        Me.m_recordset.Close()
                    Catch ex As Exception
                    End Try
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(Me.m_recordset)
                    Me.m_recordset = Nothing
                End If
            End If
        Catch ex As Exception
            Me.m_logger.Error(ex)
        Finally
            ' The forced collection and the wait for finalizers run in Finally, so they happen
            ' even when releasing fails. The base handler is always called last.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            MyBase.OnHandleDestroyed(e)
        End Try
    End Sub

    Private Sub VerticalScrollbar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Controls.Primitives.ScrollEventArgs)
        Try
            ' Values at or beyond RowCount are skipped, because the grid rejects a first displayed
            ' row index outside its rows. Otherwise the value is rounded with CInt, so 12.4 shows
            ' index 12 at the top.
            If (e.NewValue < dgvMain.RowCount) Then dgvMain.FirstDisplayedScrollingRowIndex = CInt(e.NewValue)
        Catch ex As Exception
            Me.m_logger.Error(ex)
        End Try
    End Sub

End Class
