Imports DranoNia.Logging

Partial Public Class DataGridViewControl
    Inherits UserControl


#Region "Methods"

    ''' --------------------------------------------------------------
    ''' <summary>
    ''' Manually resizes the DataGridViewControl.
    ''' </summary>
    ''' <param name="width">The width in twips (Optional).</param>
    ''' <param name="height">The height in twips (Optional).</param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------
    Public Sub Resize(Optional ByVal width As Integer = -1, Optional ByVal height As Integer = -1)
        Try
            ' Sizes are in twips (1440 per inch) and are converted for this control; -1 keeps the
            ' current pixel size. UpdateBounds records the new size without moving the control.
            Me.UpdateBounds(Left, Top, If(width <> -1, GlobalFunctions.TwipsToPixel(width, Me), MyBase.Width), If(height <> -1, GlobalFunctions.TwipsToPixel(height, Me), MyBase.Height))
            ' SetBounds applies one pixel more in each direction than UpdateBounds recorded. Only
            ' Size is specified, so the 0, 0 location is ignored.
            Me.SetBounds(0, 0, (If(width <> -1, GlobalFunctions.TwipsToPixel(width, Me), MyBase.Width)) + 1, If(height <> -1, GlobalFunctions.TwipsToPixel(height, Me), MyBase.Height) + 1, BoundsSpecified.Size)
        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    ''' --------------------------------------------------------------
    ''' <summary>
    ''' Copies the selected row, and if there is a recordset, does the database copy.
    ''' </summary>
    ''' <returns>True for success, False otherwise.</returns>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------
    Public Function RowCopy(Optional ByVal rowIndex As Integer = -1) As Boolean
        Dim oRecordsetFields As Object = Nothing
        Dim oRecordsetField As Object = Nothing
        Dim newRowValues As List(Of Object) = Nothing
        Dim dttRow As DataRow = Nothing

        Try
            ''If we're already in new row mode
            If m_newRowMode Then
                ' Returns False without an event while a new row is still pending.
                Return False
            End If

            ''If this is an ADODB recordset that doesn't use a server-side cursor
            If Me.m_dataMode = Mode.Recordset AndAlso Me.m_recordsetType = RecordsetType.ADODB AndAlso m_recordset.CursorLocation <> ADODB.CursorLocationEnum.adUseServer Then
                Return False
            End If

            ''Get the rowIndex
            If rowIndex = -1 Then
                ' Without an explicit index the current row is copied. With no current row the
                ' call returns False and raises nothing.
                If Not Me.dgvMain.CurrentRow Is Nothing Then
                    rowIndex = Me.dgvMain.CurrentRow.Index
                Else
                    Return False
                End If
            End If


            ''We create a list of objects (cell.value) and add the row values to the list.
            newRowValues = New List(Of Object)

            ' An out-of-range rowIndex throws here and is reported through ErrorCopyRow.
            For Each objCell As DataGridViewCell In Me.dgvMain.Rows(rowIndex).Cells
                newRowValues.Add(objCell.Value)
            Next

            ''If we use a recordset.
            If Me.m_dataMode = Mode.Recordset Then

                ''We add the new row to the recordset.
                m_recordset.AddNew()
                ''We call update.
                m_recordset.Update()

                ''If DAO, we move to the new record and edit it.
                If Me.m_recordsetType = RecordsetType.DAO Then
                    ' After a DAO Update the current record does not move to the inserted one.
                    ' LastModified is the bookmark of that record, and Edit is required before its
                    ' fields can be assigned. ADODB leaves the new record current after Update and
                    ' takes assignments directly.
                    Me.m_recordset.Bookmark = Me.m_recordset.LastModified
                    Me.m_recordset.Edit()
                End If

                ''We iterate through all the fields and update their value
                oRecordsetFields = m_recordset.Fields

                ' Field i receives grid cell i, so field order must match column order.
                For i As Integer = 0 To (oRecordsetFields.Count - 1)
                    oRecordsetField = oRecordsetFields(i)
                    Try
                        ' A field that rejects its value, or has no matching cell, is skipped
                        ' silently and keeps what the insert gave it.
                        oRecordsetField.Value = newRowValues(i)

                    Catch ex As Exception

                    End Try
                    ' Each field is released as soon as it is used and set to Nothing so the
                    ' Finally block does not release it twice.
                    If Not (oRecordsetField Is Nothing) Then Runtime.InteropServices.Marshal.ReleaseComObject(oRecordsetField) : oRecordsetField = Nothing
                Next

                ''We call update.
                m_recordset.Update()

            Else

                ''We add a new row
                dttRow = Me.DataTable.NewRow()

                ''We always generate the STP_KEY w/ an empty value so it can be generated in ACCESS during the insert process (Autonumber)
                dttRow("STP_Key") = String.Empty

                For j As Integer = 0 To newRowValues.Count - 1
                    ' Grid cell j goes to table column j+1, so the table needs one column more
                    ' than the grid has cells. An extra cell throws and is reported through
                    ' ErrorCopyRow.
                    dttRow.Item(j + 1) = newRowValues(j)
                Next

                ''We add the row
                Me.DataTable.Rows.Add(dttRow)

                ''We accept changes
                Me.DataTable.AcceptChanges()

            End If

            ''We add the row in the grid.
            rowIndex = Me.dgvMain.Rows.Add()

            ''We adjust scrollbars without resetting their values
            Me.UpdateScrollbars(False)

            ''We set the current cell to the first editable cell
            SelectNextEditableCell(rowIndex, 0)

            Return True

        Catch ex As Exception
            m_logger.Error(ex)
            ' The row number sent is 1-based.
            If Not m_blockEvents Then RaiseEvent ErrorCopyRow(rowIndex + 1, ex.HResult, ex.Message)
            Return False
        Finally
            ' Releases the fields collection, and any field still held when the loop is left by an
            ' exception.
            If Not (oRecordsetField Is Nothing) Then Runtime.InteropServices.Marshal.ReleaseComObject(oRecordsetField) : oRecordsetField = Nothing
            If Not (oRecordsetFields Is Nothing) Then Runtime.InteropServices.Marshal.ReleaseComObject(oRecordsetFields) : oRecordsetFields = Nothing
        End Try
    End Function

    ''' --------------------------------------------------------------
    ''' <summary>
    ''' Refreshes (i.e. InvalidateRow) the selected row.
    ''' </summary>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------
    Public Sub RowRefresh(Optional ByVal rowIndex As Integer = -1)
        Try
            ''Get the current row if we don't provide the rowIndex
            If rowIndex = -1 Then
                If Not Me.dgvMain.CurrentRow Is Nothing Then
                    rowIndex = Me.dgvMain.CurrentRow.Index
                Else
                    Exit Sub
                End If
            End If

            ' The row is read again from its data, not from the row cache.
            Me.m_rowCache.Remove(rowIndex)
            Me.dgvMain.InvalidateRow(rowIndex)

        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    ''' --------------------------------------------------------------
    ''' <summary>
    ''' Saves the columns' width and ordering in the Registry or a INI file.
    ''' </summary>
    ''' <param name="appName">Application name.</param>
    ''' <param name="section">Section name.</param>
    ''' <param name="key">Key name.</param>
    ''' <param name="iniFile">The optional Ini File.  Save the values at this path instead of the Registry.</param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------
    Public Sub SaveColumnWidth(ByVal appName As String, ByVal section As String, ByVal key As String, Optional ByVal iniFile As String = "")
        Dim strSetting As String = String.Empty

        Try
            For Each oColumn As DataGridViewColumn In Me.dgvMain.Columns
                ' Each column adds its width in twips, 1 or 0 for visibility, and its DisplayIndex,
                ' e.g. "1500;1;0|". Every entry, the last included, ends with "|". DisplayIndex is
                ' the display order, which ReadColumnWidth restores as Position. With no columns an
                ' empty string is saved.
                strSetting &= GlobalFunctions.PixelToTwips(oColumn.Width, Me) & ";" & If(oColumn.Visible, "1", "0") & ";" & oColumn.DisplayIndex & "|"
            Next

            If String.IsNullOrEmpty(iniFile) Then
                ' SaveSetting writes under the Visual Basic program-settings registry key of the
                ' current user.
                SaveSetting(appName, section, key, strSetting)
            Else
                GlobalFunctions.SaveSettingIni(iniFile, section, key, strSetting)

            End If

        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    ''' --------------------------------------------------------------
    ''' <summary>
    ''' Selects all the rows.
    ''' </summary>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------
    Public Sub SelectAll()
        Try
            Me.dgvMain.SelectAll()

        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    ''' --------------------------------------------------------------
    ''' <summary>
    ''' Selects the next visible and editable cell.
    ''' </summary>
    ''' <param name="rowIndex">The row.</param>
    ''' <param name="columnIndex">The column.</param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------
    Private Sub SelectNextEditableCell(ByVal rowIndex As Integer, ByVal columnIndex As Integer)
        Try
            ''Check for invalid values
            If rowIndex < 0 Or rowIndex >= dgvMain.Rows.Count Or columnIndex < 0 Or columnIndex >= dgvMain.Columns.Count Then
                Exit Sub
            End If

            ' Only cells from columnIndex rightward in the same row are tried. A cell qualifies
            ' when it is visible with nonzero size; ReadOnly is not checked. If none qualifies,
            ' nothing is selected.
            For i As Integer = columnIndex To dgvMain.Columns.Count - 1
                If Me.dgvMain.Rows(rowIndex).Cells(i).Visible AndAlso Me.dgvMain.Rows(rowIndex).Cells(i).Size.Width > 0 AndAlso Me.dgvMain.Rows(rowIndex).Cells(i).Size.Height > 0 Then
                    Me.dgvMain.Select()
                    Me.dgvMain.CurrentCell = Me.dgvMain.Rows(rowIndex).Cells(i)
                    Me.dgvMain.CurrentCell.Selected = True
                    If Me.dgvMain.CurrentCell.Displayed = False Then
                        ' When the cell is off screen, its row is scrolled to the top.
                        Me.dgvMain.FirstDisplayedScrollingRowIndex = rowIndex
                    End If
                    Exit For
                End If
            Next i

        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    ''' --------------------------------------------------------------
    ''' <summary>
    ''' Sends a key or keys to the control.
    ''' </summary>
    ''' <param name="keyCode">KeyDown event key code.</param>
    ''' <param name="shift">KeyDown event shift value.</param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------
    Public Sub SendKeys(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim strKey As String = String.Empty

        Try
            ''Exclude some keys
            If keyCode = Keys.ShiftKey Or keyCode = Keys.ControlKey Or keyCode = Keys.Menu Then
                Exit Sub
            End If

            ''Send key strokes
            If (shift And 4) <> 0 Then strKey &= "%"
            If (shift And 2) <> 0 Then strKey &= "^"
            If (shift And 1) <> 0 Then strKey &= "+"

            strKey &= GlobalFunctions.VisualBasicKeyCodeToString(keyCode)
            ' SendWait sends to whichever window has focus and waits until the keys are processed;
            ' it does not target this control.
            System.Windows.Forms.SendKeys.SendWait(strKey)

        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    ''' --------------------------------------------------------------
    ''' <summary>
    ''' Sorts the database by the selected columns.
    ''' </summary>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------
    Private Sub SortDatabase()
        Dim oRecordsetDAO As Microsoft.Office.Interop.Access.Dao.Recordset = Nothing
        Dim fieldNamesSortExpression As String = String.Empty

        Try
            fieldNamesSortExpression = Me.GetFieldNamesSortExpression()

            ''If Recordset, we sort the Recordset.
            If Me.m_dataMode = Mode.Recordset Then
                ' With no recordset there is nothing to sort, and no error is raised.
                If m_recordset Is Nothing Then Exit Sub
                m_recordset.Sort = fieldNamesSortExpression
                If Me.m_recordsetType = RecordsetType.DAO Then
                    oRecordsetDAO = m_recordset ' needed to cast the DAO Recordset as Recordset is already an ADODB instance
                    ' A DAO Sort takes effect only on a recordset opened from this one afterwards.
                    ' A sorted copy is therefore opened and replaces m_recordset, and the old
                    ' object stays in oRecordsetDAO to be closed and released in Finally.
                    m_recordset = m_recordset.OpenRecordset()
                    ' MoveLast then MoveFirst makes DAO read every record so RecordCount is
                    ' complete, and leaves the copy on its first record.
                    m_recordset.MoveLast()
                    m_recordset.MoveFirst()
                    ' Sorting the copy too keeps the order for any recordset later opened from it.
                    m_recordset.Sort = fieldNamesSortExpression
                End If
            ElseIf Me.m_dataMode = Mode.List Then
                Me.DataTable.DefaultView.Sort = fieldNamesSortExpression
                ' ToTable returns a new table in sorted order, which replaces DataTable; setting
                ' the view's Sort alone leaves the table's row order unchanged.
                Me.DataTable = Me.DataTable.DefaultView.ToTable()
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not oRecordsetDAO Is Nothing Then
                ' A failing Close is ignored so the COM reference is still released.
                Try
                    oRecordsetDAO.Close()
                Catch ''do nothing
                End Try
                Runtime.InteropServices.Marshal.ReleaseComObject(oRecordsetDAO)
                oRecordsetDAO = Nothing
            End If
        End Try

    End Sub

    ''' --------------------------------------------------------------
    ''' <summary>
    ''' Updates (i.e. EndEdit) the current row.
    ''' </summary>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------
    Public Sub UpdateRow()
        Try
            ' When no cell is being edited there is nothing to commit.
            If Not Me.dgvMain.IsCurrentCellInEditMode Then Exit Sub
            Me.dgvMain.EndEdit()

        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    ''' --------------------------------------------------------------
    ''' <summary>
    ''' Updates the scrollbars' minimum, maximum, and large change values, visibility, etc.
    ''' </summary>
    ''' <param name="resetScrollbarValues"></param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------
    Private Sub UpdateScrollbars(ByVal resetScrollbarValues As Boolean)
        Dim iTotalHeight As Integer = 0
        Dim iPreviousValueH As Integer = 0
        Dim iPreviousValueV As Integer = 0

        Try
            ' Layout stays suspended across both passes and is resumed in Finally, even when a
            ' step throws.
            Me.tlpMain.SuspendLayout()
            Me.pScrollPanel.SuspendLayout()
            Me.dgvMain.SuspendLayout()

            ''Get previous values
            iPreviousValueH = Me.sbHorizontal.ScrollBar.Value
            iPreviousValueV = Me.sbVertical.ScrollBar.Value

            ''Reset everything to ZERO first (for performance and to make sure that NO values are out of bound when setting them afterwards)
            Me.sbVertical.ScrollBar.Visibility = System.Windows.Visibility.Collapsed
            Me.sbVertical.UpdateLayout()
            Me.sbHorizontal.ScrollBar.Visibility = System.Windows.Visibility.Collapsed
            Me.sbHorizontal.UpdateLayout()
            Me.pScrollPanel.Size = New System.Drawing.Size(0, 0)
            ' The grid's own scrollbars are switched on for the first pass so its first child
            ' scrollbar, used for the horizontal range, reports values for the full column width.
            ' They are switched off again before visibility is set.
            Me.dgvMain.ScrollBars = System.Windows.Forms.ScrollBars.Both

            ''Vertical scrollbar
            If dgvMain.RowCount = 0 Then
                Me.sbVertical.ScrollBar.Minimum = 0
                Me.sbVertical.ScrollBar.Maximum = 0
                Me.sbVertical.ScrollBar.LargeChange = 0
                Me.sbVertical.ScrollBar.SmallChange = 0
            Else
                Me.sbVertical.ScrollBar.Minimum = 0
                ' Maximum is the highest first-row index. For example, 50 rows with 20 fully shown
                ' give Maximum 30 and a viewport of 20.
                Me.sbVertical.ScrollBar.Maximum = dgvMain.RowCount - dgvMain.DisplayedRowCount(False)
                Me.sbVertical.ScrollBar.Track.ViewportSize = dgvMain.DisplayedRowCount(False)
                Me.sbVertical.ScrollBar.LargeChange = 10
                Me.sbVertical.ScrollBar.SmallChange = 1
            End If

            ''Horizontal scrollbar
            If dgvMain.Columns.Count = 0 Then
                Me.sbHorizontal.ScrollBar.Minimum = 0
                Me.sbHorizontal.ScrollBar.Maximum = 0
                Me.sbHorizontal.ScrollBar.LargeChange = 0
                Me.sbHorizontal.ScrollBar.SmallChange = 0
            Else
                Me.sbHorizontal.ScrollBar.Minimum = 0
                ' The inner range becomes a first-pixel offset: an inner Maximum of 999 and a
                ' 400-pixel grid give 600. SmallChange is scaled by 100.
                Me.sbHorizontal.ScrollBar.Maximum = CType(Me.dgvMain.Controls(0), ScrollBar).Maximum + 1 - dgvMain.Width
                Me.sbHorizontal.ScrollBar.Track.ViewportSize = dgvMain.Width - 1
                Me.sbHorizontal.ScrollBar.LargeChange = CType(Me.dgvMain.Controls(0), ScrollBar).LargeChange
                Me.sbHorizontal.ScrollBar.SmallChange = CType(Me.dgvMain.Controls(0), ScrollBar).SmallChange * 100
            End If

            ''Display vertical scrollbar if value is greater than zero
            If Me.sbVertical.ScrollBar.Maximum > 0 Then
                Me.sbVertical.ScrollBar.Visibility = System.Windows.Visibility.Visible
            Else
                Me.sbVertical.ScrollBar.Visibility = System.Windows.Visibility.Collapsed
            End If
            Me.sbVertical.UpdateLayout()

            ''Display horizontal scrollbar if value is greater than zero
            If Me.sbHorizontal.ScrollBar.Maximum > 0 Then
                Me.sbHorizontal.ScrollBar.Visibility = System.Windows.Visibility.Visible
            Else
                Me.sbHorizontal.ScrollBar.Visibility = System.Windows.Visibility.Collapsed
            End If
            Me.sbHorizontal.UpdateLayout()

            If dgvMain.RowCount = 0 Then
                Me.sbVertical.ScrollBar.Minimum = 0
                Me.sbVertical.ScrollBar.Maximum = 0
                Me.sbVertical.ScrollBar.LargeChange = 0
                Me.sbVertical.ScrollBar.SmallChange = 0
            Else
                Me.sbVertical.ScrollBar.Minimum = 0
                ''Reset maximum and viewport size before recalculating them
                Me.sbVertical.ScrollBar.Maximum = 0
                Me.sbVertical.ScrollBar.Track.ViewportSize = 0

                ''We need the first displayed row to calc the correct ViewPort size
                If Not Me.dgvMain.FirstDisplayedCell Is Nothing Then
                    If Me.ColumnHeadersVisible Then
                        iTotalHeight += Me.ColumnHeight
                    End If
                    ' The viewport counts whole rows, from the first displayed row, that fit in
                    ' the grid together with the header. For example, a 22-pixel header and
                    ' 22-pixel rows against a 201-pixel limit fit 8 rows (198) but not the 9th
                    ' (220), so 100 rows give Maximum 92.
                    For i As Integer = Me.dgvMain.FirstDisplayedCell.RowIndex To Me.dgvMain.Rows.Count - 1
                        iTotalHeight += Me.dgvMain.Rows(i).Height
                        If iTotalHeight <= Me.dgvMain.Height + 1 - If(Me.ehVerticalScrollbar.Width <= 1, Me.sbVertical.ActualWidth, 0) Then
                            Me.sbVertical.ScrollBar.Track.ViewportSize += 1
                        Else
                            Exit For
                        End If
                    Next i
                End If

                Me.sbVertical.ScrollBar.Maximum = dgvMain.RowCount - Me.sbVertical.ScrollBar.Track.ViewportSize
                Me.sbVertical.ScrollBar.LargeChange = 10
                Me.sbVertical.ScrollBar.SmallChange = 1

            End If

            If dgvMain.Columns.Count = 0 Then
                Me.sbHorizontal.ScrollBar.Minimum = 0
                Me.sbHorizontal.ScrollBar.Maximum = 0
                Me.sbHorizontal.ScrollBar.LargeChange = 0
                Me.sbHorizontal.ScrollBar.SmallChange = 0
            Else
                Me.sbHorizontal.ScrollBar.Minimum = 0
                Me.sbHorizontal.ScrollBar.Maximum = CType(Me.dgvMain.Controls(0), ScrollBar).Maximum + 1 - (dgvMain.Width - If(Me.ehVerticalScrollbar.Width <= 1, Me.sbVertical.ActualWidth, 0))
                Me.sbHorizontal.ScrollBar.Track.ViewportSize = (dgvMain.Width - 1) - If(Me.ehVerticalScrollbar.Width <= 1, Me.sbVertical.ActualWidth, 0)
                Me.sbHorizontal.ScrollBar.LargeChange = CType(Me.dgvMain.Controls(0), ScrollBar).LargeChange
                Me.sbHorizontal.ScrollBar.SmallChange = CType(Me.dgvMain.Controls(0), ScrollBar).SmallChange * 100
            End If
            ' From here on only the WPF bars remain; the grid's own scrollbars stay hidden.
            Me.dgvMain.ScrollBars = System.Windows.Forms.ScrollBars.None

            ''Set visibilty for both scrollbars
            Select Case m_scrollBars
                Case SB.AUTO
                    ' AUTO shows a bar only when there is something to scroll. BOTH, HORIZONTAL
                    ' and VERTICAL force bars visible even with an empty range.
                    Me.sbVertical.ScrollBar.Visibility = If(Me.sbVertical.ScrollBar.Maximum > 0 And Me.dgvMain.RowCount > 0, System.Windows.Visibility.Visible, System.Windows.Visibility.Collapsed)
                    Me.sbHorizontal.ScrollBar.Visibility = If(Me.sbHorizontal.ScrollBar.Maximum > 0 And Me.dgvMain.Columns.Count > 0, System.Windows.Visibility.Visible, System.Windows.Visibility.Collapsed)

                Case SB.BOTH
                    Me.sbVertical.ScrollBar.Visibility = System.Windows.Visibility.Visible
                    Me.sbHorizontal.ScrollBar.Visibility = System.Windows.Visibility.Visible

                Case SB.HORIZONTAL
                    Me.sbVertical.ScrollBar.Visibility = System.Windows.Visibility.Collapsed
                    Me.sbHorizontal.ScrollBar.Visibility = System.Windows.Visibility.Visible

                Case SB.NONE
                    Me.sbVertical.ScrollBar.Visibility = System.Windows.Visibility.Collapsed
                    Me.sbHorizontal.ScrollBar.Visibility = System.Windows.Visibility.Collapsed

                Case SB.VERTICAL
                    Me.sbVertical.ScrollBar.Visibility = System.Windows.Visibility.Visible
                    Me.sbHorizontal.ScrollBar.Visibility = System.Windows.Visibility.Collapsed
            End Select

            ''Reset or restore the scrollbar values
            If resetScrollbarValues = True Then
                ''Set the value to zero
                Me.sbVertical.ScrollBar.Value = 0
                Me.sbHorizontal.ScrollBar.Value = 0
            Else
                ''Reset previous scroll values (and call scroll event to force a refresh)
                Me.sbVertical.ScrollBar.Value = iPreviousValueV
                ' WPF raises Scroll only for user input, not when Value is set in code, so the
                ' handler is called directly to move the grid to the restored position. Value is
                ' clamped to the new Minimum and Maximum, so after rows are removed the grid lands
                ' on the last valid position.
                Me.VerticalScrollbar_Scroll(Me.sbVertical.ScrollBar, New System.Windows.Controls.Primitives.ScrollEventArgs(System.Windows.Controls.Primitives.ScrollEventType.First, Me.sbVertical.ScrollBar.Value))
                Me.sbHorizontal.ScrollBar.Value = iPreviousValueH
                Me.HorizontalScrollbar_Scroll(Me.sbHorizontal.ScrollBar, New System.Windows.Controls.Primitives.ScrollEventArgs(System.Windows.Controls.Primitives.ScrollEventType.First, Me.sbHorizontal.ScrollBar.Value))
            End If

        Catch ex As Exception
            m_logger.Error(ex)
        Finally
            Me.pScrollPanel.ResumeLayout()
            Me.dgvMain.ResumeLayout()
            Me.tlpMain.ResumeLayout()
        End Try
    End Sub

    ''' --------------------------------------------------------------
    ''' <summary>
    ''' Sets the column header's sort symbol.
    ''' </summary>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------
    Private Sub UpdateSortSymbols()
        Try
            For Each oColumn As DataGridViewColumn In dgvMain.Columns
                ''Skip column if not sortable
                If oColumn.SortMode = DataGridViewColumnSortMode.NotSortable Then
                    Continue For
                End If

                If Me.m_showSortSymbols Then
                    ' An empty or missing Tag clears the glyph. A Tag other than "ASC" or "DESC"
                    ' leaves the current glyph as it is.
                    If String.IsNullOrEmpty(CType(oColumn.HeaderCell.Tag, String)) Then
                        oColumn.HeaderCell.SortGlyphDirection = System.Windows.Forms.SortOrder.None
                    ElseIf oColumn.HeaderCell.Tag = "ASC" Then
                        oColumn.HeaderCell.SortGlyphDirection = System.Windows.Forms.SortOrder.Ascending
                    ElseIf oColumn.HeaderCell.Tag = "DESC" Then
                        oColumn.HeaderCell.SortGlyphDirection = System.Windows.Forms.SortOrder.Descending
                    End If
                Else
                    ' With symbols turned off, every sortable column is cleared regardless of its
                    ' Tag.
                    oColumn.HeaderCell.SortGlyphDirection = System.Windows.Forms.SortOrder.None
                End If
            Next

        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

#End Region


#Region "Event Handlers"

    ''' --------------------------------------------------------------
    ''' <summary>
    ''' Implements the default DBGrid behavior when canceling the current edit.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------
    Private Sub dgvMain_CancelRowEdit(ByVal sender As Object, ByVal e As QuestionEventArgs) Handles dgvMain.CancelRowEdit
        Try
            ' A pending new row is discarded before the cancel is answered.
            If m_newRowMode Then
                Me.AbortAddNew()
            End If

            e.Response = True

        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    ''' --------------------------------------------------------------
    ''' <summary>
    ''' Occurs when a cell has been edited.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------
    Private Sub dgvMain_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvMain.CellEndEdit
        Dim iRow As Integer = -1
        Dim iCol As Integer = -1
        Dim strNewValue As String = String.Empty

        Try
            ''If not new row mode, send new value to the user
            If Not m_newRowMode Then
                ' Row and column are 1-based for the event, and DBNull is sent as an empty string.
                ' Edits made in new row mode raise nothing.
                iRow = dgvMain.CurrentCell.RowIndex + 1
                iCol = dgvMain.CurrentCell.ColumnIndex + 1

                ''New value
                If Not IsDBNull(dgvMain.CurrentCell.Value) Then
                    strNewValue = CType(dgvMain.CurrentCell.Value, String)
                End If

                ''Send event
                If Not m_blockEvents Then
                    RaiseEvent AfterCellEdit(iRow, iCol, strNewValue)
                End If

                ''Restore current cell if we change row or column
                iRow -= 1
                iCol -= 1
                ' A handler that moved the current cell is overridden: the edited cell becomes
                ' current again and reopens for editing.
                If iRow <> dgvMain.CurrentCell.RowIndex Or iCol <> dgvMain.CurrentCell.ColumnIndex Then
                    Me.dgvMain.CurrentCell = dgvMain.Rows(iRow).Cells(iCol)
                    Me.dgvMain.BeginEdit(True)
                End If
            End If

        Catch ex As Exception
            m_logger.Error(ex)
            ' The column is 1-based; strNewValue is empty if the failure came before it was read.
            If Not m_blockEvents Then RaiseEvent ErrorEdit(e.ColumnIndex + 1, strNewValue, ex.HResult)
        End Try
    End Sub

    ''' --------------------------------------------------------------
    ''' <summary>
    ''' Occurs when a cell has been clicked.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------
    Private Sub dgvMain_CellMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles dgvMain.CellMouseClick
        Try
            ''Exclude click on column header
            If e.RowIndex = -1 Then Exit Sub

            ''Row has to be set to the clicked row if we right click
            If e.Button = MouseButtons.Right AndAlso Not dgvMain.SelectedRows.Contains(dgvMain.Rows(e.RowIndex)) Then
                ' A right click outside the current selection moves Row, which is 1-based, to the
                ' clicked row. A right click inside a multi-row selection keeps that selection.
                Me.Row = (e.RowIndex + 1)
            End If

            ''Raise event
            If Not m_blockEvents Then
                ' Buttons and modifier keys are passed as VBA-style codes; header clicks never
                ' reach this point.
                RaiseEvent CellClick(e.RowIndex + 1, e.ColumnIndex + 1, GlobalFunctions.MouseButtonsToVBA(e.Button), GlobalFunctions.ShiftButtonsToVBA())
            End If

        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    ''' --------------------------------------------------------------
    ''' <summary>
    ''' Occurs when a cell has been double clicked.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------
    Private Sub dgvMain_CellMouseDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles dgvMain.CellMouseDoubleClick
        Try
            ' Double clicks on the header raise nothing.
            If e.RowIndex = -1 Then Exit Sub
            If Not m_blockEvents Then RaiseEvent CellDblClick(e.RowIndex + 1, e.ColumnIndex + 1)

        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    ''' --------------------------------------------------------------
    ''' <summary>
    ''' Occurs when a cell mouse down (for start editing).
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------
    Private Sub dgvMain_CellMouseDown(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles dgvMain.CellMouseDown
        Try
            m_mouseDown = True

        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

#End Region


End Class
