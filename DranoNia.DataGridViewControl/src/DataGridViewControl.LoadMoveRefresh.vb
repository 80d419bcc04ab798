' Builds and fills the grid from a DAO or ADODB recordset, or from a DataTable in list mode, and
' moves, refreshes and re-sorts it. GenerateColumns adds a column for each recordset field that
' has none yet. LoadRowInCache copies one row's values into m_rowCache under its row index.
' Refresh and ReSort empty that cache before SortDatabase, so rows are read again in the new
' order. Every COM field and Fields collection taken from the recordset is released in a Finally
' block, even when a step throws.
Imports Microsoft.Office.Interop.Access

Partial Public Class DataGridViewControl
    Inherits UserControl

    ''' <summary>
    ''' Columns made before the recordset was set are kept as they are. Only fields past the end of
    ''' m_columns get a new column. For example, with 3 columns and 5 fields, fields 3 and 4 are
    ''' added.
    ''' </summary>
    Private Sub GenerateColumns()
        Dim tmpField As Object = Nothing
        Dim tmpFields As Object = Nothing
        Dim column As DataGridViewControlColumn = Nothing

        Try
            tmpFields = m_recordset.Fields
            For fieldNum As Integer = 0 To tmpFields.Count - 1
                If Not fieldNum <= m_columns.Count - 1 Then
                    tmpField = tmpFields(fieldNum)

                    ' ColumnAdd refuses columns once a recordset is set, so the column for this
                    ' field is made here with ColumnAdd's defaults.
                    m_columns.Add(New DataGridViewControlColumn(Me, m_columns.Count, "", "", -1, DataGridViewControlColumn.ALIGNMENT.DEFAULT, True, DataGridViewControlColumn.TYPE.TEXT, DataGridViewControlColumn.ALIGNMENT.DEFAULT, -1, DataGridViewControlColumn.SORT_TYPE.TEXT, m_columns.Count))
                    column = m_columns(m_columns.Count - 1)
                    ' Boolean fields become centred checkbox columns. The DAO or ADODB enum is
                    ' chosen by m_recordsetType, because the two libraries number their types
                    ' differently.
                    If (m_recordsetType = RecordsetType.DAO AndAlso tmpField.Type = DAO.DataTypeEnum.dbBoolean) Or
                        (m_recordsetType = RecordsetType.ADODB AndAlso tmpField.Type = ADODB.DataTypeEnum.adBoolean) Then
                        column.ColType = DataGridViewControlColumn.TYPE.CHECKBOX
                        column.Align = DataGridViewControlColumn.ALIGNMENT.CENTER
                        column.HeadAlign = DataGridViewControlColumn.ALIGNMENT.CENTER
                    End If
                    ' Numeric fields of either library are aligned left in both cell and header.
                    ' Every other type keeps the DEFAULT alignment given by the constructor.
                    If (m_recordsetType = RecordsetType.DAO AndAlso (tmpField.Type = DAO.DataTypeEnum.dbBigInt Or tmpField.Type = DAO.DataTypeEnum.dbByte Or tmpField.Type = DAO.DataTypeEnum.dbComplexByte Or tmpField.Type = DAO.DataTypeEnum.dbComplexDecimal Or tmpField.Type = DAO.DataTypeEnum.dbComplexDouble Or tmpField.Type = DAO.DataTypeEnum.dbComplexInteger Or tmpField.Type = DAO.DataTypeEnum.dbComplexLong Or tmpField.Type = DAO.DataTypeEnum.dbComplexSingle Or tmpField.Type = DAO.DataTypeEnum.dbCurrency Or tmpField.Type = DAO.DataTypeEnum.dbDecimal Or tmpField.Type = DAO.DataTypeEnum.dbDouble Or tmpField.Type = DAO.DataTypeEnum.dbFloat Or tmpField.Type = DAO.DataTypeEnum.dbInteger Or tmpField.Type = DAO.DataTypeEnum.dbLong Or tmpField.Type = DAO.DataTypeEnum.dbNumeric Or tmpField.Type = DAO.DataTypeEnum.dbSingle)) Or
                        (m_recordsetType = RecordsetType.ADODB AndAlso (tmpField.Type = ADODB.DataTypeEnum.adBigInt Or tmpField.Type = ADODB.DataTypeEnum.adCurrency Or tmpField.Type = ADODB.DataTypeEnum.adDecimal Or tmpField.Type = ADODB.DataTypeEnum.adDouble Or tmpField.Type = ADODB.DataTypeEnum.adInteger Or tmpField.Type = ADODB.DataTypeEnum.adNumeric Or tmpField.Type = ADODB.DataTypeEnum.adSingle Or tmpField.Type = ADODB.DataTypeEnum.adSmallInt Or tmpField.Type = ADODB.DataTypeEnum.adTinyInt Or tmpField.Type = ADODB.DataTypeEnum.adUnsignedBigInt Or tmpField.Type = ADODB.DataTypeEnum.adUnsignedInt Or tmpField.Type = ADODB.DataTypeEnum.adUnsignedTinyInt Or tmpField.Type = ADODB.DataTypeEnum.adVarNumeric)) Then
                        column.Align = DataGridViewControlColumn.ALIGNMENT.LEFT
                        column.HeadAlign = DataGridViewControlColumn.ALIGNMENT.LEFT
                    End If

                    ' Position, Caption and Key all come from the field. Key is the field name, so
                    ' two fields with the same name get the same key.
                    column.Position = fieldNum
                    column.Caption = tmpField.Name
                    column.Key = tmpField.Name

                    If tmpField IsNot Nothing Then
                        Runtime.InteropServices.Marshal.ReleaseComObject(tmpField)
                        tmpField = Nothing
                    End If
                End If
            Next
        Catch ex As Exception
            ' An error stops the loop. Columns added before it stay in m_columns.
            m_logger.Error(ex)
        Finally
            If tmpField IsNot Nothing Then
                Runtime.InteropServices.Marshal.ReleaseComObject(tmpField)
                tmpField = Nothing
            End If
            If tmpFields IsNot Nothing Then
                Runtime.InteropServices.Marshal.ReleaseComObject(tmpFields)
                tmpFields = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Turns the numbers in m_sortOrder into bracketed column names. In recordset mode the numbers
    ''' are 1-based field numbers. With fields A and B, "2 DESC, 1" becomes "[B] DESC, [A]". An
    ''' empty sort order, or a missing recordset or table, gives an empty string.
    ''' </summary>
    Private Function GetFieldNamesSortExpression() As String
        Dim tmpField As Object = Nothing
        Dim tmpFields As Object = Nothing
        Dim tmpSortOrder As String = String.Empty

        Try
            If m_dataMode = Mode.Recordset Then
                If m_recordset Is Nothing Then Return String.Empty
                tmpSortOrder = m_sortOrder
                If Not String.IsNullOrEmpty(tmpSortOrder) Then
                    tmpFields = m_recordset.Fields
                    ' Each number is replaced once, in a single pass, so that neither a longer
                    ' number nor a digit in a name already put in is hit again.
                    tmpSortOrder = System.Text.RegularExpressions.Regex.Replace(tmpSortOrder, "\d+",
                        Function(number)
                            ' The number is 1-based, so 1 maps to field 0. A number of 0, or one
                            ' past the field count, makes the indexer throw, and the whole
                            ' expression falls back to an empty string.
                            tmpField = tmpFields(CInt(number.Value) - 1)
                            Dim name As String = "[" & tmpField.Name & "]"
                            Runtime.InteropServices.Marshal.ReleaseComObject(tmpField)
                            tmpField = Nothing
                            Return name
                        End Function)
                End If
            ElseIf m_dataMode = Mode.List Then
                If m_dataTable Is Nothing Then Return String.Empty
                tmpSortOrder = m_sortOrder
                If Not String.IsNullOrEmpty(tmpSortOrder) Then
                    ' Column 0 of the table is never shown or cached, so column n of the table
                    ' stands for the number n.
                    tmpSortOrder = System.Text.RegularExpressions.Regex.Replace(tmpSortOrder, "\d+", Function(number) "[" & DataTable.Columns(CInt(number.Value)).ColumnName & "]")
                End If
            End If

            Return tmpSortOrder
        Catch ex As Exception
            m_logger.Error(ex)
            Return String.Empty
        Finally
            ' tmpField is assigned inside the lambda, so a throw between getting the field and
            ' releasing it leaves it here to be released.
            If tmpField IsNot Nothing Then
                Runtime.InteropServices.Marshal.ReleaseComObject(tmpField)
                tmpField = Nothing
            End If
            If tmpFields IsNot Nothing Then
                Runtime.InteropServices.Marshal.ReleaseComObject(tmpFields)
                tmpFields = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Fills m_rowCache(index) with the values of one row and returns True. It returns False when
    ''' the data source is missing, the index is past the last record, or any step throws.
    ''' </summary>
    Private Function LoadRowInCache(index As Integer) As Boolean
        Dim tmpField As Object = Nothing
        Dim tmpFields As Object = Nothing

        Try
            ' Any earlier entry for this index is replaced. On a False return, the new empty
            ' element stays in the cache.
            If m_rowCache.ContainsKey(index) Then m_rowCache.Remove(index)
            m_rowCache.Add(index, New DataGridViewControlCacheElement)

            If m_dataMode = Mode.Recordset Then
                If m_recordset Is Nothing Then Return False
                Select Case m_recordsetType
                    Case RecordsetType.ADODB
                        ' RecordCount is checked before moving, so an index equal to or beyond the
                        ' count never reaches AbsolutePosition.
                        If m_recordset.RecordCount <= index Then Return False
                        ' ADODB positions count from 1, so row index 0 is position 1.
                        m_recordset.AbsolutePosition = index + 1
                    Case RecordsetType.DAO
                        If m_recordset.RecordCount <= index Then Return False
                        ' DAO positions count from 0, so the row index is used as is. Either
                        ' branch moves the recordset's current record, which other code reading
                        ' m_recordset will see.
                        m_recordset.AbsolutePosition = index
                    Case Else
                        Return False
                End Select

                tmpFields = m_recordset.Fields
                For currentField As Integer = 0 To tmpFields.Count - 1
                    tmpField = tmpFields(currentField)

                    ' Fields(i) of the cache element holds recordset field i, so the cache uses
                    ' the same order as the recordset.
                    m_rowCache(index).Fields.Add(tmpField.Value)

                    If tmpField IsNot Nothing Then
                        Runtime.InteropServices.Marshal.ReleaseComObject(tmpField)
                        tmpField = Nothing
                    End If
                Next
            ElseIf m_dataMode = Mode.List Then
                ' Table column 0 is skipped, so Fields(c - 1) holds table column c. This is the
                ' same shift GetFieldNamesSortExpression applies to sort numbers.
                For currentColumn = 1 To DataTable.Columns.Count - 1
                    m_rowCache(index).Fields.Add(DataTable.Rows(index)(currentColumn))
                Next
            End If

            Return True
        Catch ex As Exception
            m_logger.Error(ex)
            Return False
        Finally
            If tmpField IsNot Nothing Then
                Runtime.InteropServices.Marshal.ReleaseComObject(tmpField)
                tmpField = Nothing
            End If
            If tmpFields IsNot Nothing Then
                Runtime.InteropServices.Marshal.ReleaseComObject(tmpFields)
                tmpFields = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sends WM_SETREDRAW to the control: 0 stops drawing and 1 turns it back on. Calls are meant
    ''' to be paired, with Lock True first and then False, or the control stays frozen.
    ''' </summary>
    Public Sub LockUpdate(Lock As Boolean)
        Try
            If Lock Then
                SendMessage(Handle, WM_SETREDRAW, 0, 0)
            Else
                SendMessage(Handle, WM_SETREDRAW, 1, 0)
            End If
        Catch ex As Exception
            m_logger.Error(ex)
            ' If sending the message throws, drawing of the inner grid is switched back on.
            SendMessage(dgvMain.Handle, WM_SETREDRAW, 1, 0)
        End Try
    End Sub

    Public Sub MoveFirst()
        Try
            SelectNextEditableCell(0, 0)
        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    Public Sub MoveLast()
        Try
            SelectNextEditableCell(dgvMain.Rows.Count - 1, 0)
        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    Public Sub MoveNext()
        Try
            ' Nothing happens when there is no current row or it is already the last row. For
            ' example, with 10 rows and the current row at index 9, the next index 10 is past the
            ' end.
            If dgvMain.CurrentRow Is Nothing OrElse dgvMain.CurrentRow.Index + 1 > dgvMain.Rows.Count - 1 Then Exit Sub

            SelectNextEditableCell(dgvMain.CurrentRow.Index + 1, 0)
        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    Public Sub MovePrevious()
        Try
            ' Nothing happens when there is no current row or it is already row 0.
            If dgvMain.CurrentRow Is Nothing OrElse dgvMain.CurrentRow.Index - 1 < 0 Then Exit Sub

            SelectNextEditableCell(dgvMain.CurrentRow.Index - 1, 0)
        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Restores column layouts from a string read from the registry under appName, or from iniFile
    ''' when one is given. Each "|" part holds "width;visible;position" for the column at that
    ''' index. For example, "120;1;0|80;0;2" makes column 0 120 wide, visible, at position 0, and
    ''' column 1 80 wide, hidden, at position 2.
    ''' </summary>
    Public Sub ReadColumnWidth(appName As String, section As String, key As String, Optional iniFile As String = "")
        Dim setting As String = String.Empty
        Dim entries() As String = Nothing
        Dim entryValues() As String = Nothing

        Try
            If String.IsNullOrEmpty(iniFile) Then
                setting = GetSetting(appName, section, key, String.Empty)
            Else
                setting = GetSettingIni(iniFile, section, key)
            End If
            If Not String.IsNullOrEmpty(setting) Then
                entries = setting.Split("|"c)
                For counter As Integer = 0 To entries.Length - 1
                    If Not String.IsNullOrEmpty(entries(counter)) Then
                        entryValues = entries(counter).Split(";"c)
                        ' Parts with other than three values, or beyond the last column, are
                        ' skipped.
                        If entryValues.Length = 3 Then
                            If counter < m_columns.Count Then
                                ' A value that CInt can't convert throws. The rest of the parts
                                ' are then left unread, while columns already set keep their new
                                ' values.
                                m_columns(counter).Width = CInt(entryValues(0))
                                m_columns(counter).Visible = CInt(entryValues(1)) = 1
                                m_columns(counter).Position = CInt(entryValues(2))
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The order matters here. The row count is reset to the recordset's RecordCount, the selection
    ''' and cache are cleared, and sorting runs last, so rows are only read after the new order is
    ''' in place. In list mode the row count is not reset here.
    ''' </summary>
    Public Overrides Sub Refresh()
        Try
            RefreshEx()
            If m_dataMode = Mode.Recordset AndAlso m_recordset IsNot Nothing Then ResetRowCount(m_recordset.RecordCount)
            dgvMain.ClearSelection()
            dgvMain.CurrentCell = Nothing
            m_rowCache.Clear()
            SortDatabase()
            UpdateScrollbars(True)
        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    Public Sub RefreshEx()
        Try
            MyBase.Refresh()
        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    Public Sub ReSort()
        Try
            ' Applies the current SortOrder again, as Refresh's sort step does.
            m_rowCache.Clear()
            ' Rows cached in the old order were removed just above, so they are read again once
            ' SortDatabase has run.
            SortDatabase()
            RefreshEx()
        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears all rows and the cache, then sets the row count to count, or 0 if none is given.
    ''' </summary>
    Private Sub ResetRowCount(Optional count As Integer = 0)
        Try
            dgvMain.Rows.Clear()
            dgvMain.RowCount = 0
            m_rowCache.Clear()

            ' m_blockEvents is raised only while the new count is applied, and Finally lowers it
            ' again even when that throws.
            m_blockEvents = True

            dgvMain.RowCount = count
        Catch ex As Exception
            m_logger.Error(ex)
        Finally
            m_blockEvents = False
        End Try
    End Sub

End Class
