Imports System.Windows.Forms
Imports System.Drawing

Partial Public Class DataGridViewControl
    Inherits UserControl
    Implements _DataGridViewControl

#Region " Delete "
    ''' <summary>
    ''' Elimina tutte le righe non selezionate.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DeleteNonSelectedRows() Implements _DataGridViewControl.DeleteNonSelectedRows
        Dim Cancel As Boolean = False
        Dim DeletedRows As Integer = 0

        Try
            ' Evento BeforeDeleteEvent.
            If Not m_blockEvents Then
                ' 0 stands for a multi-row operation, unlike DeleteRow, which passes the 1-based
                ' row.
                RaiseEvent BeforeDelete(0, Cancel)
            End If
            If Cancel Then
                Exit Sub
            End If

            ' Elimina le righe non contenute nella collezione SelectedRows.
            Dim TotalRows As Integer = dgvMain.Rows.Count - dgvMain.SelectedRows.Count
            For index As Integer = dgvMain.Rows.Count - 1 To 0 Step -1
                If Not dgvMain.SelectedRows.Contains(dgvMain.Rows(index)) Then
                    DeletedRows += 1

                    ' Elimina la riga.
                    DeleteRowEx(dgvMain.Rows(index).Index)

                    ' Evento DeleteProgressEvent.
                    If Not m_blockEvents Then
                        ' The second argument is the fixed total of unselected rows counted before
                        ' the loop: with 10 rows and 3 selected, the first call passes 1 and 7.
                        RaiseEvent DeleteProgress(DeletedRows, TotalRows, Cancel)
                    End If
                    ' A Cancel set by DeleteProgress stops after the current row, and AfterDelete
                    ' is still raised.
                    If Cancel Then
                        Exit For
                    End If
                End If
            Next

            ' Evento AfterDeleteEvents.
            If Not m_blockEvents Then
                RaiseEvent AfterDelete()
            End If
        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Cancella la riga specificata.
    ''' </summary>
    ''' <param name="row">Riga da cancellare.</param>
    ''' <remarks></remarks>
    Public Sub DeleteRow(Optional row As Integer = -1) Implements _DataGridViewControl.DeleteRow
        Dim Cancel As Boolean = False

        Try
            ' -1 deletes the selection, which raises its own BeforeDelete; any other value is a
            ' 1-based row.
            If row = -1 Then
                DeleteSelectedRows()
            Else
                ' Evento BeforeDeleteEvent.
                If Not m_blockEvents Then
                    RaiseEvent BeforeDelete(row, Cancel)
                End If
                If Cancel Then
                    Exit Sub
                End If

                ' Elimina la riga.
                DeleteRowEx(row - 1)

                ' Evento AfterDeleteEvents.
                If Not m_blockEvents Then
                    RaiseEvent AfterDelete()
                End If
            End If
        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Cancella la riga specificata senza generare eventi.
    ''' </summary>
    ''' <param name="row">Riga da cancellare.</param>
    ''' <remarks></remarks>
    Private Sub DeleteRowEx(row As Integer)
        Try
            ' Errors are logged and reported through ErrorDelete with a 1-based row, but not
            ' rethrown, so multi-row loops carry on with the next row.
            Try
                ' Elimina la riga.
                dgvMain.Rows.Remove(dgvMain.Rows(row))
                If m_dataMode = Mode.Recordset Then
                    ' Elimina la riga dal recordset.
                    Select Case m_recordsetType
                        Case RecordsetType.ADODB
                            ' ADODB AbsolutePosition is 1-based, so grid index 0 maps to record 1;
                            ' DAO takes the grid index unchanged because its AbsolutePosition is
                            ' 0-based.
                            m_recordset.AbsolutePosition = row + 1
                        Case RecordsetType.DAO
                            m_recordset.AbsolutePosition = row
                        Case Else
                            ' An unknown recordset type leaves after the grid row is already
                            ' removed.
                            Exit Sub
                    End Select
                    m_recordset.Delete()

                    ' Svuota la cache.
                    m_rowCache.Clear()
                Else
                    If DataTable.Rows.Count > row Then
                        DataTable.Rows.RemoveAt(row)
                    End If

                    ' Svuota la cache.
                    m_rowCache.Clear()
                End If
            Catch ex As Exception
                m_logger.Error(ex)

                ' Evento ErrorDelelteEvent.
                If Not m_blockEvents Then
                    RaiseEvent ErrorDelete(row + 1, ex.HResult, ex.Message)
                End If
            End Try
        Finally
            ' Aggiorna gli scrollbar.
            UpdateScrollbars(False)
        End Try
    End Sub

    ''' <summary>
    ''' Elimina le righe selezionate.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DeleteSelectedRows() Implements _DataGridViewControl.DeleteSelectedRows
        Dim Cancel As Boolean = False

        Try
            ' Evento BeforeDeleteEvent.
            If Not m_blockEvents Then
                RaiseEvent BeforeDelete(0, Cancel)
            End If
            If Cancel Then
                Exit Sub
            End If

            ' Elimina le righe, dall'ultima alla prima.
            Dim selectedIndexes As New List(Of Integer)
            For Each selectedRow As DataGridViewRow In dgvMain.SelectedRows
                selectedIndexes.Add(selectedRow.Index)
            Next
            selectedIndexes.Sort()
            selectedIndexes.Reverse()
            ' Indexes are taken before any removal because SelectedRows shrinks as rows go, and
            ' are deleted from highest to lowest so earlier removals do not shift the rest; with
            ' rows 2 and 5 selected, 5 goes first and 2 still points at the same row.
            For index = 0 To selectedIndexes.Count - 1
                ' Elimina la riga.
                DeleteRowEx(selectedIndexes(index))

                ' Evento DeleteProgressEvent.
                If Not m_blockEvents Then
                    RaiseEvent DeleteProgress(index + 1, selectedIndexes.Count, Cancel)
                End If
                If Cancel Then
                    Exit For
                End If
            Next

            ' Evento AfterDeleteEvents.
            If Not m_blockEvents Then
                RaiseEvent AfterDelete()
            End If
        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub
#End Region
#Region " Find "
    ''' <summary>
    ''' Cerca un valore nei dati della colonna visibile.
    ''' </summary>
    ''' <param name="text">Testo da cercare.</param>
    ''' <param name="column">Indice della colonna in cui cercare.</param>
    ''' <param name="startRow">Riga di partenza.</param>
    ''' <param name="exactMatch">Il testo da cercare e la cella devono coincidere.</param>
    ''' <returns></returns>
    Public Function FindItem(text As String, Optional column As Integer = 1, Optional startRow As Integer = 1, Optional exactMatch As Boolean = False) As Object Implements _DataGridViewControl.FindItem
        Try
            Dim endColumnIndex As Integer = -1
            Dim position As Integer = -1

            If m_dataMode <> Mode.List Then
                Return 0
            End If

            ' Controlla se la riga ha raggiunto il limite o se è una riga di transizione.
            If startRow < 1 Then
                startRow = 1
            End If

            Try
                ' Calcola la colonna di partenza e l'ultima colonna visibile.
                If column = 0 Then
                    ' Every column: table columns 1 to m_columns.Count, as column 0 holds STP_Key.
                    column = 2
                    endColumnIndex = m_columns.Count + 1
                Else
                    ' A non-zero column is 1-based; after this increment the loop reads only the
                    ' DataTable column with that same number, so column 2 scans Rows(r)(2).
                    column += 1
                    endColumnIndex = column
                End If

                ' Scorre le righe.
                For r = startRow - 1 To DataTable.Rows.Count - 1
                    ' Scorre le colonne.
                    For c = column - 1 To endColumnIndex - 1
                        ' DBNull and empty cells are skipped before ToString, so they never match,
                        ' not even an empty search text.
                        If IsDBNull(DataTable.Rows(r)(c)) OrElse String.IsNullOrEmpty(DataTable.Rows(r)(c)) Then
                            Continue For
                        End If

                        ' An exact match is case-sensitive; otherwise the test is a
                        ' case-insensitive substring match.
                        If (exactMatch AndAlso DataTable.Rows(r)(c).ToString() = text) OrElse
                            (Not exactMatch AndAlso DataTable.Rows(r)(c).ToString().ToLower().Contains(text.ToLower())) Then
                            position = r + 1
                            Exit For
                        End If
                    Next

                    If position <> -1 Then
                        Exit For
                    End If
                Next
            Catch ex As Exception
                m_logger.Error(ex)
            End Try

            ' Ritorna la posizione della riga in cui si trova l'elemento.
            Return position
        Catch ex As Exception
            m_logger.Error(ex)
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Cerca un valore nei dati e ritorna la riga in cui si trova.
    ''' </summary>
    ''' <param name="sql">Condizione di ricerca.</param>
    ''' <param name="showOnTop">Indica se visualizzare la riga in cima.</param>
    ''' <returns></returns>
    Public Function FindFirst(sql As String, Optional showOnTop As Boolean = True) As Integer Implements _DataGridViewControl.FindFirst
        Try
            Dim position As Integer = -1

            If m_dataMode <> Mode.Recordset Then
                Return 0
            End If

            ' Si sposta al primo record.
            m_recordset.MoveFirst()

            ' Ricerca il record.
            Select Case m_recordsetType
                Case RecordsetType.ADODB
                    m_recordset.Find(sql)
                    If Not m_recordset.EOF Then
                        ' ADODB AbsolutePosition is 1-based, so subtracting 1 gives the 0-based
                        ' grid index that DAO's AbsolutePosition already provides.
                        position = m_recordset.AbsolutePosition - 1
                    End If
                Case RecordsetType.DAO
                    m_recordset.FindFirst(sql)
                    If Not m_recordset.NoMatch Then
                        position = m_recordset.AbsolutePosition
                    End If
            End Select

            ' Verifica se l'elemento è stato trovato.
            If position = -1 Then
                Return 0
            ElseIf showOnTop Then
                ' Cancella le selezioni.
                dgvMain.ClearSelection()

                ' Seleziona la prima cella della riga trovata.
                SelectNextEditableCell(position, 0)
            End If

            ' Ritorna la posizione della riga in cui è stata trovata la stringa.
            Return position + 1
        Catch ex As Exception
            m_logger.Error(ex)
        End Try

        Return 0
    End Function
#End Region
#Region " Sort "
    ''' <summary>
    ''' Esegue l'ordinamento per colonna con indice iniziale a 1.
    ''' </summary>
    ''' <param name="columns">Indice delle colonne in ordine di priorità.</param>
    Public Sub DoSort(columns As Object, Optional sortOrder As SORT = SORT.AUTO) Implements _DataGridViewControl.DoSort
        Dim vColumns As String() = Nothing
        Dim columnIndex As Integer = -1
        Dim cols As List(Of Integer) = Nothing

        Try
            ' ADODB can sort only with a client-side cursor, so otherwise the call returns with no
            ' change and no event.
            If m_dataMode = Mode.Recordset AndAlso m_recordsetType = RecordsetType.ADODB AndAlso
               m_recordset.CursorLocation <> ADODB.CursorLocationEnum.adUseClient Then
                Exit Sub
            End If

            ' Preleva le colonne da ordinare.
            cols = New List(Of Integer)
            ' columns is a comma-separated list of 1-based indexes or column names; names are
            ' compared as split, so spaces after commas stay part of them, and unknown entries are
            ' skipped.
            If Not String.IsNullOrEmpty(columns.ToString()) Then
                vColumns = columns.ToString().Split(",")
                For Each column In vColumns
                    ' Preleva l'indice della colonna.
                    If IsNumeric(column) Then
                        columnIndex = CInt(column) - 1
                    Else
                        ' Ricerca l'indice della colonna specificata.
                        columnIndex = m_columns.FindIndex(Function(c As DataGridViewControlColumn) c.Key = column)
                    End If

                    ' Controlla se l'indice della colonna esiste.
                    If columnIndex < 0 Then
                        Continue For
                    End If

                    ' Aggiunge l'indice alla collezione.
                    cols.Add(columnIndex)

                    ' Imposta le proprietà sulla colonna.
                    Select Case sortOrder
                        Case SORT.NONE
                            dgvMain.Columns(columnIndex).HeaderCell.Tag = String.Empty
                        Case SORT.ASC
                            dgvMain.Columns(columnIndex).HeaderCell.Tag = "ASC"
                        Case SORT.DESC
                            dgvMain.Columns(columnIndex).HeaderCell.Tag = "DESC"
                        Case Else
                            If String.IsNullOrEmpty(dgvMain.Columns(columnIndex).HeaderCell.Tag) Then
                                dgvMain.Columns(columnIndex).HeaderCell.Tag = "ASC"
                            ElseIf dgvMain.Columns(columnIndex).HeaderCell.Tag = "ASC" Then
                                dgvMain.Columns(columnIndex).HeaderCell.Tag = "DESC"
                            Else
                                dgvMain.Columns(columnIndex).HeaderCell.Tag = String.Empty
                            End If
                    End Select
                Next
            Else
                ' Rimuove dalle colonne la proprietà utilizzata per l'ordinamento.
                For Each column As DataGridViewColumn In dgvMain.Columns
                    column.HeaderCell.Tag = String.Empty
                Next
            End If

            m_sortOrder = String.Empty
            ' Crea la stringa per l'ordinamento delle colonne ordinate.
            For Each columnIndex In cols
                ' Imposta lo stato della colonna.
                If Not String.IsNullOrEmpty(dgvMain.Columns(columnIndex).HeaderCell.Tag) Then
                    If Not String.IsNullOrEmpty(m_sortOrder) Then
                        m_sortOrder += ", "
                    End If
                    If dgvMain.Columns(columnIndex).HeaderCell.Tag = "ASC" Then
                        m_sortOrder += CStr(dgvMain.Columns(columnIndex).Index + 1) + " ASC"
                    Else
                        m_sortOrder += CStr(dgvMain.Columns(columnIndex).Index + 1) + " DESC"
                    End If
                End If
            Next
            For Each column As DataGridViewColumn In dgvMain.Columns
                If Not String.IsNullOrEmpty(column.HeaderCell.Tag) AndAlso Not cols.Contains(column.Index) Then
                    If Not String.IsNullOrEmpty(m_sortOrder) Then
                        m_sortOrder += ", "
                    End If
                    If column.HeaderCell.Tag = "ASC" Then
                        m_sortOrder += CStr(column.Index + 1) + " ASC"
                    Else
                        m_sortOrder += CStr(column.Index + 1) + " DESC"
                    End If
                End If
            Next
            If Not String.IsNullOrEmpty(m_sortOrder) Then
                m_sortOrder = m_sortOrder.Trim()
            End If

            ' Aggiorna i simboli delle colonne.
            UpdateSortSymbols()

            ' Esegue l'ordinamento.
            SortDatabase()

            ' Aggiorna la griglia.
            Refresh()

            ' Evento AfterSortEvent.
            If Not m_blockEvents Then
                RaiseEvent AfterSort()
            End If
        Catch ex As Exception
            m_logger.Error(ex)
            ' The column passed is 1-based and is the last one handled; it is 0 when the failure
            ' happens before any column is read.
            If Not m_blockEvents Then
                ' Evento ErrorSortEvent.
                RaiseEvent ErrorSort(columnIndex + 1, ex.HResult, ex.Message)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Scorre la griglia fino alla colonna specificata, con indice iniziale a 1.
    ''' </summary>
    ''' <param name="index">Indice o nome della colonna.</param>
    Public Sub DoColumnScroll(index As Object) Implements _DataGridViewControl.DoColumnScroll
        Dim target As Integer = -1
        Dim offset As Integer = 0

        Try
            ' Calcola l'indice della colonna.
            If index.GetType() Is GetType(String) Then
                target = m_columns.FindIndex(Function(c As DataGridViewControlColumn) c.Key = index)
            Else
                target = index - 1
            End If

            If Not target = -1 Then
                ' Calcola la posizione della colonna specificata.
                target = m_columns(target).Position

                ' Calcola l'offset con le colonne visibili che precedono la colonna specificata.
                For Each column In m_columns
                    If column.Position < target AndAlso column.Visible Then
                        offset += GlobalFunctions.TwipsToPixel(column.Width, Me)
                    End If
                Next

                ' Cambia l'offset.
                dgvMain.HorizontalScrollingOffset = offset
            End If
        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Entra in modifica nella cella specificata, con indici iniziali a 1.
    ''' </summary>
    ''' <param name="rowIndex">Indice della riga.</param>
    ''' <param name="columnIndex">Indice o nome della colonna.</param>
    Public Sub DoEdit(rowIndex As Integer, columnIndex As Object) Implements _DataGridViewControl.DoEdit
        Dim column As Integer = -1

        Try
            ' Calcola l'indice della colonna.
            If columnIndex.GetType() Is GetType(String) Then
                column = m_columns.FindIndex(Function(c As DataGridViewControlColumn) c.Key = columnIndex)
            Else
                column = columnIndex - 1
            End If

            ' Seleziona la cella
            dgvMain.CurrentCell = dgvMain.Rows(rowIndex - 1).Cells(column)

            ' Entra in edit mode.
            dgvMain.BeginEdit(True)
        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

#End Region
End Class
