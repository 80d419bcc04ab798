Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports DranoNia.Logging

''' <summary>
''' Extends the grid so empty space below the rows can be painted as filler rows with grid lines,
''' lets the column header be styled as a footer, skips read-only cells on Tab in EditOnEnter mode,
''' and keeps Left/Right from moving the current cell in that mode.
''' </summary>
Public Class DataGridViewEx
    Inherits DataGridView


    ''' <summary>
    ''' Read only by PaintBackground; the setter does not repaint, so a change shows on the next
    ''' paint of the grid.
    ''' </summary>
    Private m_gridLinesShowAlways As Boolean = False
    ''' <summary>GridLines always showed (no dependence of items in grid)
    ''' </summary>
    Public Property GridLinesShowAlways() As Boolean
        Set(value As Boolean)
            m_gridLinesShowAlways = value
        End Set
        Get
            Return m_gridLinesShowAlways
        End Get
    End Property

    Private m_isFooter As Boolean = False
    ''' <summary>
    ''' The setter calls Refresh so the header line moves at once; the flag is read by
    ''' AdjustColumnHeaderBorderStyle and PaintBackground.
    ''' </summary>
    Public Property IsFooter As Boolean
        Set(value As Boolean)
            m_isFooter = value
            Refresh()
        End Set
        Get
            Return m_isFooter
        End Get
    End Property


    ''' <summary>
    ''' Conctructor
    ''' </summary>
    Public Sub New()
        ' With UserPaint, AllPaintingInWmPaint and Opaque the background is not erased separately,
        ' so PaintBackground is relied on to cover the client area; DoubleBuffer draws off-screen
        ' to limit flicker.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.Opaque Or ControlStyles.DoubleBuffer, True)
    End Sub
    
    ''' <summary>
    ''' The input style is ignored: every header cell gets a right border plus one horizontal line,
    ''' on top in footer mode and on the bottom otherwise. The placeholder is changed in place and
    ''' returned.
    ''' </summary>
    Public Overrides Function AdjustColumnHeaderBorderStyle(dataGridViewAdvancedBorderStyleInput As DataGridViewAdvancedBorderStyle, dataGridViewAdvancedBorderStylePlaceholder As DataGridViewAdvancedBorderStyle, isFirstDisplayedColumn As Boolean, isLastVisibleColumn As Boolean) As DataGridViewAdvancedBorderStyle
        dataGridViewAdvancedBorderStylePlaceholder.All = DataGridViewAdvancedCellBorderStyle.None
        dataGridViewAdvancedBorderStylePlaceholder.Right = DataGridViewAdvancedCellBorderStyle.Single
        If m_isFooter Then
            dataGridViewAdvancedBorderStylePlaceholder.Top = DataGridViewAdvancedCellBorderStyle.Single
        Else
            dataGridViewAdvancedBorderStylePlaceholder.Bottom = DataGridViewAdvancedCellBorderStyle.Single
        End If

        Return dataGridViewAdvancedBorderStylePlaceholder
    End Function


    ''' <summary>
    ''' GridLinesShowAlways Implementation
    ''' </summary>
    Protected Overrides Sub PaintBackground(graphics As System.Drawing.Graphics, clipBounds As System.Drawing.Rectangle, gridBounds As System.Drawing.Rectangle)
        Dim rect As New Rectangle
        Dim i As Integer = 0
        Dim iWidth As Integer = 0
        Dim iTop As Integer = 0

        Try
            ' The base background is painted first, so everything below is drawn over it.
            MyBase.PaintBackground(graphics, clipBounds, gridBounds)

            If m_gridLinesShowAlways Then

                ' paint Header bottom border
                If ColumnHeadersVisible And Columns.Count > 0 Then
                    ' The header band starts at the origin and spans the full control width,
                    ' whatever the horizontal scroll position.
                    rect = New Rectangle(0, 0, Width, ColumnHeadersHeight)

                    ' Header background
                    graphics.FillRectangle(New SolidBrush(ColumnHeadersDefaultCellStyle.BackColor), rect)
                    graphics.DrawLine(New Pen(GridColor, 1), rect.X + Width, rect.Y, rect.X + Width, rect.Y + rect.Height)
                    If m_isFooter Then
                        graphics.DrawLine(New Pen(GridColor, 1), rect.X, rect.Y, rect.X + Width, rect.Y)
                    Else
                        ' The line is drawn at Height - 1 so it stays inside the header band
                        ' rather than on the first row.
                        graphics.DrawLine(New Pen(GridColor, 1), rect.X, rect.Y + rect.Height - 1, rect.X + Width, rect.Y + rect.Height - 1)
                    End If

                    ' iTop holds the y coordinate where the next band starts.
                    iTop += ColumnHeadersHeight
                End If


                ' this will offset with borders fix (when CellBorderStyle is Single)
                If (CellBorderStyle = DataGridViewCellBorderStyle.Single) Or (CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal) Then iTop -= 1

                ' only rows with content
                If Rows.Count > 0 AndAlso FirstDisplayedCell IsNot Nothing Then
                    Dim iFrom As Integer = FirstDisplayedCell.RowIndex
                    ' Clamped to the last row index. The range includes one row past
                    ' DisplayedRowCount when one exists. Example: first displayed row 10, 5
                    ' displayed, 12 rows gives 15 > 11, so iTo = 11.
                    Dim iTo As Integer = If(FirstDisplayedCell.RowIndex + DisplayedRowCount(True) > Rows.Count - 1, Rows.Count - 1, FirstDisplayedCell.RowIndex + DisplayedRowCount(True))

                    For i = iFrom To iTo
                        ' Each row band uses that row's own height and the full control width,
                        ' with no horizontal scroll offset.
                        rect = New Rectangle(0, iTop, Width, Rows(i).Height)

                        'Background
                        If Rows(i).Selected Then
                            'Background - selected row
                            graphics.FillRectangle(New SolidBrush(DefaultCellStyle.SelectionBackColor), rect)
                        Else
                            'background - unselected row
                            If i Mod 2 = 0 Then
                                'Odd rows
                                graphics.FillRectangle(New SolidBrush(RowsDefaultCellStyle.BackColor), rect)
                            Else
                                'Even rows
                                graphics.FillRectangle(New SolidBrush(AlternatingRowsDefaultCellStyle.BackColor), rect)
                            End If
                        End If

                        'borders
                        Select Case CellBorderStyle
                            Case DataGridViewCellBorderStyle.Single
                                graphics.DrawRectangle(New Pen(GridColor, 1), rect)

                            Case DataGridViewCellBorderStyle.SingleHorizontal
                                graphics.DrawLine(New Pen(GridColor, 1), rect.X, rect.Y, rect.X + Width, rect.Y)
                                graphics.DrawLine(New Pen(GridColor, 1), rect.X, rect.Y + rect.Height, rect.X + Width, rect.Y + rect.Height)

                            Case DataGridViewCellBorderStyle.SingleVertical
                                graphics.DrawLine(New Pen(GridColor, 1), rect.X, rect.Y, rect.X, rect.Y + rect.Height)
                                graphics.DrawLine(New Pen(GridColor, 1), rect.X + Width, rect.Y, rect.X + Width, rect.Y + rect.Height)

                            Case Else
                        End Select
                        ' The next band starts at this row's bottom edge.
                        iTop = rect.Y + rect.Height
                    Next
                End If

                ' Filler rows continue the parity from Rows.Count, so the colour alternation
                ' carries on past the last real row. For example, with 3 rows (indices 0 to 2) the
                ' first filler uses index 3 and the alternating colour.
                i = Rows.Count
                ' Filler bands of RowTemplate.Height are added until the bottom of the control is
                ' reached.
                While iTop < Height
                    ' Column lines start at minus the horizontal scroll offset so they line up
                    ' with scrolled columns. Example: offset 30 and columns 100 wide: the first
                    ' column starts at -30 and is skipped, and the second draws lines at 70 and
                    ' 170.
                    iWidth = -HorizontalScrollingOffset
                    rect = New Rectangle(0, iTop, Width, RowTemplate.Height)

                    If i Mod 2 = 0 Then
                        'Odd row
                        'Background
                        graphics.FillRectangle(New SolidBrush(RowsDefaultCellStyle.BackColor), rect)
                    Else
                        'Even row
                        'Background
                        graphics.FillRectangle(New SolidBrush(AlternatingRowsDefaultCellStyle.BackColor), rect)
                    End If

                    If (CellBorderStyle = DataGridViewCellBorderStyle.Single) Or (CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal) Then
                        graphics.DrawLine(New Pen(GridColor, 1), 0, iTop, 0 + Width, iTop)
                        graphics.DrawLine(New Pen(GridColor, 1), 0, iTop + rect.Height, 0 + Width, iTop + rect.Height)
                    End If

                    If (CellBorderStyle = DataGridViewCellBorderStyle.Single) Or (CellBorderStyle = DataGridViewCellBorderStyle.SingleVertical) Then
                        ' Hidden columns add no width, so later lines shift left to match the
                        ' visible columns.
                        For Each col As DataGridViewColumn In Me.Columns
                            If col.Visible Then
                                If iWidth >= 0 Then
                                    graphics.DrawLine(New Pen(GridColor, 1), iWidth, iTop, iWidth, iTop + rect.Height)
                                    graphics.DrawLine(New Pen(GridColor, 1), iWidth + col.Width, iTop, iWidth + col.Width, iTop + rect.Height)
                                End If
                                iWidth += col.Width
                            End If
                        Next
                    End If

                    iTop += RowTemplate.Height
                    i += 1
                End While
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Fix tabkey select read only cell
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        Dim ret As Boolean = False
        Try
            ' Only a plain Tab counts here; Shift+Tab carries a modifier, so keyData differs and
            ' falls through to base handling.
            If EditMode = DataGridViewEditMode.EditOnEnter AndAlso keyData = Keys.Tab Then
                ' In the last column the key goes to the base handler, which leaves the grid
                ' normally.
                If CurrentCell IsNot Nothing AndAlso CurrentCell.ColumnIndex + 1 <> Columns.Count Then
                    Dim lastCell As DataGridViewCell = Nothing
                    ' One tab is taken first; the loop then repeats it while the cell landed on is
                    ' read-only.
                    ret = ProcessTabKey(Keys.Tab)
                    ' Stops when a tab no longer moves the current cell, as after the last cell.
                    While (EditMode = DataGridViewEditMode.EditOnEnter) AndAlso CurrentCell.ReadOnly AndAlso CurrentCell IsNot lastCell
                        ' Compared by reference on the next pass, so a cell that did not change
                        ' ends the loop even if it is read-only.
                        lastCell = CurrentCell
                        ret = ProcessTabKey(Keys.Tab)
                    End While
                    ' Returns the result of the last ProcessTabKey call.
                    Return ret
                End If
            End If

            Return MyBase.ProcessDialogKey(keyData)
        Catch ex As Exception
            ' Any failure during the custom tab handling falls back to standard key processing.
            Return MyBase.ProcessDialogKey(keyData)
        End Try

    End Function

    ''' <summary>
    ''' Fix arrow keys in EditMode = DataGridViewEditMode.EditOnEnter
    ''' </summary>
    Protected Overrides Function ProcessDataGridViewKey(e As KeyEventArgs) As Boolean
        If EditMode = DataGridViewEditMode.EditOnEnter Then
            ' Returning True reports Left and Right as handled, so the grid does not use them to
            ' move to another cell while in EditOnEnter mode.
            If e.KeyCode = Keys.Left Or e.KeyCode = Keys.Right Then
                Return True

            End If
        End If

        ' All other keys, and all keys in other edit modes, get the standard grid handling.
        Return MyBase.ProcessDataGridViewKey(e)

    End Function

End Class
