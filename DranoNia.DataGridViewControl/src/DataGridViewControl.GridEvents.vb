' Forwards events from the inner grid dgvMain as the control's own public events, turning
' zero-based row and column indexes into one-based ones and mouse and shift states into
' GlobalFunctions codes. Every public event is held back while m_blockEvents is set, and most
' handlers log exceptions through m_logger instead of letting them reach the grid. Cell values use
' virtual mode: CellValueNeeded reads m_rowCache, filling it through LoadRowInCache, and
' CellValuePushed writes edits to the ADODB or DAO recordset or to DataTable, then copies them
' into the cache. The footer grid dgvFooter follows the main grid's column order and width, and
' m_newRowMode ties KeyDown's AddNew, RowDirtyStateNeeded and RowValidated into one add-row
' sequence.
Option Explicit On
Option Infer Off

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports DranoNia
Imports System.Windows.Forms.Integration
Imports System.Security.Permissions

Partial Public Class DataGridViewControl
    Inherits UserControl

#Region "Objects Events"
    Private Sub dgvMain_CellMouseUp(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvMain.CellMouseUp
        Try
            ' Clearing m_mouseDown here ends the drag window that ColumnWidthChanged checks, so
            ' later width changes are no longer treated as user sizing.
            m_mouseDown = False

            If e.RowIndex = -1 Then
                ' on sort sur le clic sur l'entête de colonne
            Else
                ' With check boxes on, a click in the STP_Selected column flips the cell's Boolean
                ' value here, and the click also makes that cell the current cell.
                If CheckBoxes AndAlso e.ColumnIndex = Columns("STP_Selected").Index Then
                    dgvMain.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Not CBool(dgvMain.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                    dgvMain.CurrentCell = dgvMain.Rows(e.RowIndex).Cells(e.ColumnIndex)
                End If

                ' Indexes are shifted to one-based, so a click on row 0, column 4 is raised as
                ' AfterCellClick(1, 5, ...).
                If Not m_blockEvents Then RaiseEvent AfterCellClick(e.RowIndex + 1, e.ColumnIndex + 1, GlobalFunctions.MouseButtonsToVBA(e.Button), GlobalFunctions.ShiftButtonsToVBA)
            End If
        Catch ex As Exception
            m_logger.Error(ex)

        End Try
    End Sub
    Private Sub dgvMain_CellValueNeeded(sender As Object, ByVal e As DataGridViewCellValueEventArgs) Handles dgvMain.CellValueNeeded
        Try
            ' Columns past the known column list get no value.
            If e.ColumnIndex > m_columns.Count Then
                Exit Sub
            Else
                'obtenir les données
                If m_rowCache.ContainsKey(e.RowIndex) = False OrElse m_rowCache(e.RowIndex).Fields.Count = 0 Then

                    ' A row is loaded when it has no cache entry or an empty field list; if
                    ' loading fails, the cell is shown empty.
                    If Not LoadRowInCache(e.RowIndex) Then
                        e.Value = Nothing
                        Exit Sub
                    Else
                        ' Move the record cursor to the indicated position. 
                        Select Case m_dataMode
                            Case Mode.Recordset
                                ' ADODB positions are one-based and DAO positions zero-based, so
                                ' grid row 4 moves the cursor to 5 for ADODB and to 4 for DAO.
                                Select Case m_recordsetType
                                    Case RecordsetType.ADODB
                                        m_recordset.AbsolutePosition = e.RowIndex + 1
                                    Case RecordsetType.DAO
                                        m_recordset.AbsolutePosition = e.RowIndex
                                End Select
                        End Select
                    End If
                End If

                ' CellValueNeeded fires once per cell, so the RowLoadedRaised flag, checked and
                ' set under m_eventLock, limits RowLoaded to one raise per cached row.
                SyncLock m_eventLock

                    If m_rowCache(e.RowIndex).RowLoadedRaised = False Then
                        Try

                            ' RowLoaded is raised only in recordset mode; in other modes the flag
                            ' is just set to True.
                            Select Case m_dataMode
                                Case Mode.Recordset
                                    If m_blockEvents = False Then
                                        RaiseEvent RowLoaded(e.RowIndex + 1, New DataGridViewControlRow(dgvMain.Rows(e.RowIndex), m_rowCache(e.RowIndex).Fields))
                                    End If
                            End Select
                            m_rowCache(e.RowIndex).RowLoadedRaised = True
                        Catch ex As Exception
                            ' If RowLoaded or the row wrapper throws, the flag goes back to False,
                            ' so the next cell request for that row tries again.
                            m_rowCache(e.RowIndex).RowLoadedRaised = False
                        End Try

                    End If
                End SyncLock

                Try
                    ' Image columns store a one-based icon number, so a field value of 3 shows
                    ' m_icons(2); a non-numeric value leaves the cell without a value.
                    If m_columns(e.ColumnIndex).ColType = DataGridViewControlColumn.TYPE.IMAGE Then

                        If IsNumeric(m_rowCache(e.RowIndex).Fields(e.ColumnIndex)) Then
                            e.Value = m_icons(CInt(m_rowCache(e.RowIndex).Fields(e.ColumnIndex) - 1))
                        End If
                    Else
                        ' Errors in this lookup, such as a column index beyond the cached fields,
                        ' are dropped without logging.
                        e.Value = m_rowCache(e.RowIndex).Fields(e.ColumnIndex)
                    End If
                Catch ex As Exception

                End Try

            End If
        Catch ex As Exception
            m_logger.Error(ex)

        End Try
    End Sub
    Private Sub dgvMain_CellValuePushed(sender As Object, e As DataGridViewCellValueEventArgs) Handles dgvMain.CellValuePushed
        ' _cancel is set only by an OnCheckBoxChange handler; while it is True, the cache update
        ' and AfterUpdate are skipped.
        Dim _cancel As Boolean = False

        Dim field As Object = Nothing, fields As Object = Nothing
        Dim _val As String = String.Empty, _valNew As Boolean = False
        Try
            'récupérer la valeur pour affecter le champ
            If Not IsDBNull(e.Value) Then
                ' _val keeps the text form of the pushed value for AfterUpdate and ErrorUpdate; a
                ' DBNull value leaves it as an empty string.
                _val = e.Value.ToString
            End If

            Select Case m_dataMode
                Case Mode.Recordset
                    fields = m_recordset.Fields
                    ' A column past the last recordset field is never written back.
                    If e.ColumnIndex >= fields.Count Then Exit Sub

                    ' Grid column N is written to recordset field N. Both COM references are
                    ' released in the Finally block.
                    field = fields(e.ColumnIndex)

                    Select Case m_recordsetType
                        Case RecordsetType.ADODB
                            ' Rows at or past RecordCount, such as a grid row not yet in the
                            ' recordset, are not written back.
                            If m_recordset.RecordCount <= e.RowIndex Then Exit Sub

                            m_recordset.AbsolutePosition = e.RowIndex + 1
                            field.Value = e.Value

                        Case RecordsetType.DAO
                            If m_recordset.RecordCount <= e.RowIndex Then Exit Sub

                            ' DAO needs Edit before the assignment and Update after it to commit
                            ' the change; for ADODB the assignment alone is done.
                            m_recordset.AbsolutePosition = e.RowIndex
                            m_recordset.Edit()
                            field.Value = e.Value
                            m_recordset.Update()
                        Case Else
                            Exit Sub
                    End Select
                Case Else

                    ' In table mode, STP_Selected changes go through OnCheckBoxChange, which can
                    ' set _cancel; e.Value is then replaced by its Boolean form before it is
                    ' stored.
                    If CheckBoxes AndAlso e.ColumnIndex = Columns("STP_Selected").Index Then
                        _valNew = CBool(e.Value)
                        If Not m_blockEvents Then RaiseEvent OnCheckBoxChange(e.RowIndex + 1, CBool(e.Value), _cancel)
                        e.Value = _valNew
                        If Not _cancel Then
                            DataTable.Rows(e.RowIndex).Item("STP_Selected") = e.Value
                        End If
                    Else
                        ' Other columns are offset by one, so grid column 0 writes DataTable
                        ' column 1.
                        DataTable.Rows(e.RowIndex).Item(e.ColumnIndex + 1) = e.Value
                    End If
            End Select
            If Not _cancel Then
                ' Only rows already in the cache are updated, so the next CellValueNeeded returns
                ' the new value without reloading.
                If m_rowCache.ContainsKey(e.RowIndex) Then
                    m_rowCache(e.RowIndex).Fields(e.ColumnIndex) = e.Value
                End If
                'mettre à jour la table interne
                If m_newRowMode = False Then
                    ' AfterUpdate is held back while a new row is being added.
                    If Not m_blockEvents Then RaiseEvent AfterUpdate(e.RowIndex + 1, e.ColumnIndex + 1, _val)
                End If
            End If

        Catch ex As Exception
            m_logger.Error(ex)
            If m_newRowMode = False Then
                ' Write failures are reported with the exception's HResult and message, except in
                ' new-row mode.
                If Not m_blockEvents Then RaiseEvent ErrorUpdate(e.RowIndex + 1, e.ColumnIndex + 1, _val, ex.HResult, ex.Message)
            End If

        Finally
            If field IsNot Nothing Then

                System.Runtime.InteropServices.Marshal.ReleaseComObject(field)
                field = Nothing
            End If
            If fields IsNot Nothing Then

                System.Runtime.InteropServices.Marshal.ReleaseComObject(fields)
                fields = Nothing
            End If
        End Try
    End Sub
    Private Sub dgvMain_ColumnDisplayIndexChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles dgvMain.ColumnDisplayIndexChanged
        Try
            ' The footer column at the same index takes the new display position; indexes the
            ' footer does not have are skipped.
            If e.Column.Index < dgvFooter.Columns.Count Then
                dgvFooter.Columns(e.Column.Index).DisplayIndex = e.Column.DisplayIndex
            End If
            ' Moves of hidden columns still reorder the footer but are not reported.
            If e.Column.Visible Then
                'avertir de l'événement
                If Not m_blockEvents Then RaiseEvent AfterColumnDragDrop(e.Column.Index + 1, e.Column.DisplayIndex + 1)
            End If
        Catch ex As Exception
            m_logger.Error(ex)

        End Try
    End Sub
    Private Sub dgvMain_ColumnHeaderMouseClick(sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles dgvMain.ColumnHeaderMouseClick
        Try
            'trier
            If m_autoSort Then
                ' When sorting by several columns is off, the Tag of every other header cell is
                ' cleared before DoSort, so only the clicked column keeps its header tag.
                If m_autoSortMultipleColumns = False Then
                    For _i As Integer = 0 To dgvMain.Columns.Count - 1
                        If _i <> e.ColumnIndex Then
                            dgvMain.Columns(_i).HeaderCell.Tag = String.Empty
                        End If
                    Next
                End If

                DoSort(e.ColumnIndex + 1, SORT.AUTO)
            End If

            ' ColumnClick is raised whether or not auto sort is on.
            If Not m_blockEvents Then RaiseEvent ColumnClick(e.ColumnIndex + 1, GlobalFunctions.MouseButtonsToVBA(e.Button))
        Catch ex As Exception
            m_logger.Error(ex)

        End Try
    End Sub
    Private Sub dgvMain_ColumnHeaderMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvMain.ColumnHeaderMouseDoubleClick
        Try
            If Not m_blockEvents Then RaiseEvent ColumnDblClick(e.ColumnIndex + 1)
        Catch ex As Exception
            m_logger.Error(ex)

        End Try
    End Sub
    Private Sub dgvMain_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles dgvMain.ColumnWidthChanged
        Dim _cancel As Boolean = False
        Try
            ' Width changes count only while m_mouseDown is set and columns exist, so widths
            ' changed in code are ignored.
            If m_columns.Count = 0 OrElse m_mouseDown = False Then
            Else
                'avertir de l'événement
                If m_columns(e.Column.Index).Width <> GlobalFunctions.PixelToTwips(e.Column.Width, Me) Then

                    ' A StartColumnSizing handler can cancel the resize; the Else branch then
                    ' restores the pixel width from the stored twips.
                    If Not m_blockEvents Then RaiseEvent StartColumnSizing(e.Column.Index + 1, _cancel)
                    If Not _cancel Then
                        m_columns(e.Column.Index).Width = GlobalFunctions.PixelToTwips(e.Column.Width, Me)
                        ' The footer column gets the same pixel width, and the scrollbars are
                        ' recomputed for the new total width.
                        dgvFooter.Columns(e.Column.Index).Width = e.Column.Width
                        'gérer le scroll
                        UpdateScrollbars(False)
                        If Not m_blockEvents Then RaiseEvent ColumnResized(e.Column.Index + 1, GlobalFunctions.PixelToTwips(e.Column.Width, Me))
                    Else
                        e.Column.Width = GlobalFunctions.TwipsToPixel(m_columns(e.Column.Index).Width, Me)
                    End If
                End If
            End If
        Catch ex As Exception
            m_logger.Error(ex)

        End Try
    End Sub
    Private Sub dgvMain_CurrentCellChanged(sender As Object, ByVal e As EventArgs) Handles dgvMain.CurrentCellChanged
        Try
            ' RowChange carries the one-based row, or 0 when there is no current cell.
            If Not m_blockEvents AndAlso Not dgvMain.CurrentCell Is Nothing Then
                RaiseEvent RowChange(dgvMain.CurrentCell.RowIndex + 1)
            ElseIf Not m_blockEvents Then
                RaiseEvent RowChange(0)
            End If

        Catch ex As Exception
            m_logger.Error(ex)

        End Try
    End Sub
    Private Sub dgvMain_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvMain.DataError
        Try

            m_logger.Error(e.Exception)
            ' The data error is logged and ThrowException is set to False, so the grid does not
            ' throw the error.
            e.ThrowException = False

        Catch ex As Exception
            m_logger.Error(ex)

        End Try
    End Sub
    Private Sub dgvMain_DragDrop(sender As Object, ByVal e As DragEventArgs) Handles dgvMain.DragDrop
        Try
            ' The left button is always reported, and e.X and e.Y are the drop point in screen
            ' coordinates.
            If Not m_blockEvents Then RaiseEvent OLEDragDrop(New DataGridViewControlDataObject(CType(e.Data, DataObject)), e.Effect, GlobalFunctions.MouseButtonsToVBA(MouseButtons.Left), GlobalFunctions.ShiftButtonsToVBA, e.X, e.Y)
        Catch ex As Exception
            m_logger.Error(ex)

        End Try
    End Sub
    Private Sub dgvMain_DragOver(sender As Object, e As DragEventArgs) Handles dgvMain.DragOver
        Try
            ' Any drag over the grid is offered as a copy, so every drop is allowed.
            e.Effect = DragDropEffects.Copy
        Catch ex As Exception
            m_logger.Error(ex)

        End Try
    End Sub
    Private Sub dgvMain_KeyDown(sender As Object, e As KeyEventArgs) Handles dgvMain.KeyDown
        Try
            ' KeyDown is raised before the auto-insert check, whatever key was pressed.
            If Not m_blockEvents Then RaiseEvent KeyDown(e.KeyCode, e.Control, e.Alt, e.Shift)


            If m_autoInsert AndAlso dgvMain.CurrentRow IsNot Nothing Then

                ' With auto insert on and the current row last, Down, or Tab while editing the
                ' last column, calls AddNew, but only when no new row is already pending.
                If dgvMain.CurrentRow.Index >= dgvMain.Rows.Count - 1 Then
                    If Not m_newRowMode Then
                        If (e.KeyCode = Keys.Down) Or (e.KeyCode = Keys.Tab And dgvMain.IsCurrentCellInEditMode And dgvMain.CurrentCell.OwningColumn.Index = dgvMain.Columns.Count - 1) Then
                            AddNew()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            m_logger.Error(ex)

        End Try
    End Sub
    Private Sub dgvMain_KeyUp(sender As Object, e As KeyEventArgs) Handles dgvMain.KeyUp
        Try
            If Not m_blockEvents Then RaiseEvent KeyUp(e.KeyCode, e.Control, e.Alt, e.Shift)
        Catch ex As Exception
            m_logger.Error(ex)

        End Try
    End Sub
    Private Sub dgvMain_MouseClick(sender As Object, e As MouseEventArgs) Handles dgvMain.MouseClick
        Try
            ' Click is raised only for empty grid area; hits on cells, headers or scrollbars leave
            ' the method.
            Dim _hitTestType As DataGridViewHitTestType = dgvMain.HitTest(e.X, e.Y).Type
            Select Case _hitTestType
                Case Is <> DataGridViewHitTestType.None
                    Exit Sub
            End Select

            If Not m_blockEvents Then RaiseEvent Click(GlobalFunctions.MouseButtonsToVBA(e.Button), GlobalFunctions.ShiftButtonsToVBA)
        Catch ex As Exception
            m_logger.Error(ex)

        End Try
    End Sub
    Private Sub dgvMain_MouseDoubleClick(sender As Object, ByVal e As MouseEventArgs) Handles dgvMain.MouseDoubleClick
        Try
            ' Double clicks are forwarded only from empty grid area, like Click.
            Dim _hitTestType As DataGridViewHitTestType = dgvMain.HitTest(e.X, e.Y).Type
            Select Case _hitTestType
                Case Is <> DataGridViewHitTestType.None
                    Exit Sub
            End Select

            If Not m_blockEvents Then RaiseEvent DblClick()
        Catch ex As Exception
            m_logger.Error(ex)

        End Try
    End Sub
    Private Sub dgvMain_MouseMove(sender As Object, e As MouseEventArgs) Handles dgvMain.MouseMove
        Try
            ' m_lastMousePosition keeps repeated notices for the same point from raising the event
            ' again.
            If Not m_lastMousePosition = e.Location Then
                Select Case dgvMain.HitTest(e.X, e.Y).Type
                    Case DataGridViewHitTestType.Cell, DataGridViewHitTestType.ColumnHeader
                        ' Over cells or headers the one-based row and column are raised; a header
                        ' gives row 0, since its RowIndex is -1.
                        If Not m_blockEvents Then RaiseEvent OnMouseMove(dgvMain.HitTest(e.X, e.Y).RowIndex + 1, dgvMain.HitTest(e.X, e.Y).ColumnIndex + 1, GlobalFunctions.MouseButtonsToVBA(e.Button), GlobalFunctions.ShiftButtonsToVBA, "")
                        m_lastMousePosition = e.Location
                    Case DataGridViewHitTestType.None
                        ' Over empty area the raw pixel coordinates are raised instead.
                        If Not m_blockEvents Then RaiseEvent MouseMove(GlobalFunctions.MouseButtonsToVBA(e.Button), GlobalFunctions.ShiftButtonsToVBA, e.X, e.Y)
                        m_lastMousePosition = e.Location
                    Case Else
                        ' Other hit areas reset the last position to (0, 0), so the next move back
                        ' onto a cell is raised again.
                        m_lastMousePosition = New Drawing.Point(0, 0)
                End Select
            End If
        Catch ex As Exception
            m_logger.Error(ex)

        End Try
    End Sub
    Private Sub dgvMain_MouseWheel(sender As Object, e As MouseEventArgs) Handles dgvMain.MouseWheel
        Dim _value As Integer = 0
        Try
            'smallchange
            If e.Delta > 0 Then
                _value = CInt(sbVertical.ScrollBar.Value - sbVertical.ScrollBar.SmallChange)
            Else
                _value = CInt(sbVertical.ScrollBar.Value + sbVertical.ScrollBar.SmallChange)
            End If

            ' Targets outside 0 to RowCount - 1 are ignored, and errors here are dropped without
            ' logging.
            If _value >= 0 And _value < dgvMain.RowCount Then
                dgvMain.FirstDisplayedScrollingRowIndex = _value
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub dgvMain_RowDirtyStateNeeded(sender As Object, e As QuestionEventArgs) Handles dgvMain.RowDirtyStateNeeded
        Try
            ' In new-row mode the row is always reported dirty, so the grid validates it and
            ' RowValidated finishes the insert.
            If e.Response = False And m_newRowMode Then
                e.Response = True
            End If
        Catch ex As Exception
            m_logger.Error(ex)

        End Try

    End Sub
    Private Sub dgvMain_RowEnter(sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvMain.RowEnter
        Try
            Select Case m_dataMode
                Case Mode.Recordset
                    ' m_selectedItem is built from the cached fields, loading the row on demand;
                    ' it becomes Nothing when there is no data source or the load fails.
                    If m_recordset Is Nothing OrElse (m_rowCache.ContainsKey(e.RowIndex) = False AndAlso LoadRowInCache(e.RowIndex) = False) Then
                        m_selectedItem = Nothing
                    Else
                        'retourner la ligne auto
                        m_selectedItem = New DataGridViewControlRow(dgvMain.Rows(e.RowIndex), m_rowCache(e.RowIndex).Fields)
                    End If
                Case Else
                    ' In table mode the row's STP_Key value is passed as well.
                    If m_dataTable Is Nothing OrElse (m_rowCache.ContainsKey(e.RowIndex) = False AndAlso LoadRowInCache(e.RowIndex) = False) Then
                        m_selectedItem = Nothing
                    Else
                        'retourner la ligne auto
                        m_selectedItem = New DataGridViewControlRow(dgvMain.Rows(e.RowIndex), m_rowCache(e.RowIndex).Fields, CStr(DataTable.Rows(e.RowIndex).Item("STP_Key")))
                    End If
            End Select

        Catch ex As Exception
            m_logger.Error(ex)

        Finally
            ' The grid is repainted after every row entry, even after an error.
            dgvMain.Invalidate()

        End Try
    End Sub
    Private Sub dgvMain_RowValidated(sender As Object, e As DataGridViewCellEventArgs) Handles dgvMain.RowValidated
        Try

            ' Leaving a new row commits the edit, sets editing back to keystroke or F2, moves to
            ' the first editable cell from column 0 and raises AfterAddNew.
            If m_newRowMode Then
                dgvMain.EndEdit()
                dgvMain.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2

                SelectNextEditableCell(e.RowIndex, 0)
                m_newRowMode = False

                If Not m_blockEvents Then RaiseEvent AfterAddNew()

            End If
        Catch ex As Exception
            m_logger.Error(ex)
            If Not m_blockEvents Then RaiseEvent ErrorAddNew(ex.HResult, ex.Message)

        Finally
            ' m_newRowMode is cleared even when finishing the row fails, after ErrorAddNew has
            ' reported the failure.
            m_newRowMode = False
        End Try
    End Sub
#End Region

End Class
