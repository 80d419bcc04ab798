' Implements the rows, columns and data source of a grid user control that is registered for COM.
' The data comes from an ADODB or DAO recordset in Recordset mode, or from a DataTable in List
' mode, where table column 0 holds each row's STP_Key and user columns start at table column 1.
' Callers give 1-based row and column numbers, and the code turns them into the grid's 0-based
' indexes. AddItem, AddNew, ColumnAdd and ColumnRemove keep the DataTable, dgvMain, m_columns and
' m_rowCache in step, and column changes also touch dgvFooter. AddNew opens a pending row, flagged
' by m_newRowMode, that AbortAddNew removes, and m_blockEvents holds back the control's events
' while the code changes rows itself.
Imports System.IO
Imports System.Runtime.InteropServices
Imports DranoNia.Logging
Imports Microsoft.Office.Interop.Access.Dao
Imports ADODB

Partial Public Class DataGridViewControl
    Inherits UserControl

#Region "Private fields"
    Private m_autoInsert As Boolean = False
    Private m_autoSort As Boolean = True
    Private m_autoSortMultipleColumns As Boolean = False
    Private m_blockEvents As Boolean = False
    Private m_checkBoxes As Boolean = False
    Private m_checkBoxStyle As CHECKBOX = CHECKBOX.STANDARD
    ''' <summary>
    ''' Column definitions in display order. A column's position here is used as its grid cell
    ''' index, and in List mode its DataTable column sits one place further right.
    ''' </summary>
    Private m_columns As List(Of DataGridViewControlColumn) = New List(Of DataGridViewControlColumn)
    Private m_createClone As Boolean = True
    Private m_dataMode As Mode = Mode.Recordset
    Private m_icons As DataGridViewControlIcons = New DataGridViewControlIcons()
    Private m_lastMousePosition As Point = New Point(0, 0)
    ''' <summary>
    ''' Writes to a log file under the user's application data folder, at Error level. Most public
    ''' members catch their exceptions and pass them here instead of throwing.
    ''' </summary>
    Private m_logger As Logger = New Logger(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "DranoNia", "Access DataGridViewControl", "ErrorLOG.txt"), Logger.LoggingLevel.Error)
    Private m_mouseDown As Boolean = False
    ''' <summary>
    ''' True from a successful AddNew until AbortAddNew runs. While it is set, AddItem refuses to
    ''' add rows, so the pending row stays last.
    ''' </summary>
    Private m_newRowMode As Boolean = False
    Private m_recordsetType As RecordsetType = RecordsetType.Unknown
    ''' <summary>
    ''' Values cached per row index. It is cleared whenever an insert moves rows or a column is
    ''' added or removed, because the cached entries then point at the wrong data.
    ''' </summary>
    Private m_rowCache As Dictionary(Of Integer, DataGridViewControlCacheElement) = New Dictionary(Of Integer, DataGridViewControlCacheElement)
    Private m_scrollBars As SB = SB.AUTO
    Private m_showSortSymbols As Boolean = True
    Private m_sortOrder As String = String.Empty
#End Region

#Region "Properties"
    ''' <summary>
    ''' With no index, returns an array of every row. A String index is matched against STP_Key, and
    ''' any other index is treated as a 1-based row number. It returns Nothing when no key matches
    ''' or an error is logged.
    ''' </summary>
    Public ReadOnly Property ListItems(Optional ByVal index As Object = Nothing) As Object
        Get
            Dim items As List(Of DataGridViewControlRow) = Nothing
            Try
                If index Is Nothing Then
                    items = New List(Of DataGridViewControlRow)
                    For Each gridRow As DataGridViewRow In dgvMain.Rows
                        items.Add(New DataGridViewControlRow(gridRow, DataTable.Rows(gridRow.Index), CStr(DataTable.Rows(gridRow.Index)("STP_Key"))))
                    Next
                    Return items.ToArray()
                End If

                ' Only an exact String type selects key lookup. An index of 2 selects grid row 1
                ' and table row 1, so grid and table rows are taken to share positions.
                If index.GetType() Is GetType(String) Then
                    For Each tableRow As DataRow In DataTable.Rows
                        If tableRow("STP_Key").ToString() = index Then
                            Return New DataGridViewControlRow(dgvMain.Rows(DataTable.Rows.IndexOf(tableRow)), tableRow, CStr(index))
                        End If
                    Next
                Else
                    Return New DataGridViewControlRow(dgvMain.Rows(CInt(index - 1)), DataTable.Rows(CInt(index - 1)), CStr(DataTable.Rows(CInt(index - 1))("STP_Key")))
                End If

                Return Nothing
            Catch ex As Exception
                m_logger.Error(ex)
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Any nonzero value turns dropping on, and the getter then reports 1. For example, setting 2
    ''' reads back as 1.
    ''' </summary>
    Public Property OLEDropMode As Integer
        Get
            If dgvMain.AllowDrop Then
                Return 1
            Else
                Return 0
            End If
        End Get
        Set(ByVal value As Integer)
            If value = 0 Then
                dgvMain.AllowDrop = False
            Else
                dgvMain.AllowDrop = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Outside Recordset mode the getter returns Nothing and the setter does nothing.
    ''' </summary>
    Public Property Recordset As Object
        Get
            If m_dataMode = Mode.Recordset Then
                Return m_recordset
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Object)
            Try
                If m_dataMode <> Mode.Recordset Then Return

                ' The previous recordset is closed and its COM reference released before the new
                ' one is taken. A failed Close is ignored so that the release still happens.
                If m_recordset IsNot Nothing Then
                    Try
                        m_recordset.Close()
                    Catch ex As Exception
                    End Try
                    Marshal.ReleaseComObject(m_recordset)
                    m_recordset = Nothing
                End If

                m_recordsetType = RecordsetType.Unknown

                If value IsNot Nothing Then
                    If TypeOf value Is ADODB.Recordset Then
                        m_recordsetType = RecordsetType.ADODB
                    ElseIf TypeOf value Is Microsoft.Office.Interop.Access.Dao.Recordset Then
                        m_recordsetType = RecordsetType.DAO
                    Else
                        m_logger.Info("Recordset: Unsupported recordset type: " & TypeName(value))
                        Return
                    End If

                    ' With CreateClone set, the control works on a clone, so its own cursor moves
                    ' do not move the caller's recordset.
                    m_recordset = If(CreateClone, value.Clone(), value)
                    ' For DAO, RecordCount is only complete after moving to the last record.
                    ' MoveFirst then puts the cursor back at the start before columns are built.
                    ' An empty recordset, on which a move raises, is not moved.
                    If m_recordset.RecordCount <> 0 Then
                        m_recordset.MoveLast()
                        m_recordset.MoveFirst()
                    End If
                    GenerateColumns()
                End If
            Catch ex As Exception
                m_logger.Error(ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The getter is 1-based and returns -1 when there is no current row. The setter first clears
    ''' the selection, so a value of 0 or less leaves no row selected.
    ''' </summary>
    Public Property Row As Integer
        Get
            Try
                If dgvMain.CurrentRow IsNot Nothing Then
                    Return dgvMain.CurrentRow.Index + 1
                End If
                Return -1
            Catch ex As Exception
                m_logger.Error(ex)
                Return -1
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                dgvMain.ClearSelection()
                dgvMain.CurrentCell = Nothing
                If Not value > 0 Then Return
                ' RowChange is raised by dgvMain_CurrentCellChanged when the cell is selected.
                SelectNextEditableCell(value - 1, 0)
            Catch ex As Exception
                m_logger.Error(ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The template height applies to rows added later, and the loop resizes the rows that already
    ''' exist.
    ''' </summary>
    Public Property RowHeight As Integer
        Get
            Return dgvMain.RowTemplate.Height
        End Get
        Set(ByVal value As Integer)
            dgvMain.RowTemplate.Height = value
            For Each gridRow As DataGridViewRow In dgvMain.Rows
                gridRow.Height = value
            Next
            Refresh()
        End Set
    End Property

    Public Property Rows As Integer
        Get
            Try
                Return dgvMain.RowCount
            Catch ex As Exception
                m_logger.Error(ex)
                Return -1
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                ' In List and Recordset modes the setter does nothing, and in the other modes the
                ' grid is resized to the given count.
                If Not m_dataMode = Mode.List And m_dataMode <> Mode.Recordset Then ResetRowCount(value)
            Catch ex As Exception
                m_logger.Error(ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Colours are Integers in OLE form, which the constructor turns into a Color with
    ''' ColorTranslator.FromOle. Each setter colours both scroll bars, and each getter reads the
    ''' horizontal one.
    ''' </summary>
    Public Property ScrollBarBackColor As Integer
        Get
            Return sbHorizontal.ScrollBarBackColor
        End Get
        Set(ByVal value As Integer)
            sbHorizontal.ScrollBarBackColor = value
            sbVertical.ScrollBarBackColor = value
        End Set
    End Property

    Public Property ScrollBars As SB
        Get
            Return m_scrollBars
        End Get
        Set(ByVal value As SB)
            m_scrollBars = value
            UpdateScrollbars(False)
        End Set
    End Property

    Public Property ScrollBtnBackColor As Integer
        Get
            Return sbHorizontal.ScrollBtnBackColor
        End Get
        Set(ByVal value As Integer)
            sbHorizontal.ScrollBtnBackColor = value
            sbVertical.ScrollBtnBackColor = value
        End Set
    End Property

    Public Property ScrollBtnBackColorDown As Integer
        Get
            Return sbHorizontal.ScrollBtnBackColorDown
        End Get
        Set(ByVal value As Integer)
            sbHorizontal.ScrollBtnBackColorDown = value
            sbVertical.ScrollBtnBackColorDown = value
        End Set
    End Property

    Public Property ScrollBtnForeColor As Integer
        Get
            Return sbHorizontal.ScrollBtnForeColor
        End Get
        Set(ByVal value As Integer)
            sbHorizontal.ScrollBtnForeColor = value
            sbVertical.ScrollBtnForeColor = value
        End Set
    End Property

    Public Property ScrollBtnForeColorDown As Integer
        Get
            Return sbHorizontal.ScrollBtnForeColorDown
        End Get
        Set(ByVal value As Integer)
            sbHorizontal.ScrollBtnForeColorDown = value
            sbVertical.ScrollBtnForeColorDown = value
        End Set
    End Property

    Public ReadOnly Property SelCount As Integer
        Get
            Return dgvMain.SelectedRows.Count
        End Get
    End Property

    Public ReadOnly Property SelectedItem As DataGridViewControlRow
        Get
            Return m_selectedItem
        End Get
    End Property

    ''' <summary>
    ''' index is passed straight to SelectedRows, so it is 0-based, but the result is a 1-based row
    ''' number. An index out of range is logged and gives -1.
    ''' </summary>
    Public ReadOnly Property SelRow(ByVal index As Integer) As Integer
        Get
            Try
                Return dgvMain.SelectedRows(index).Index + 1
            Catch ex As Exception
                m_logger.Error(ex)
                Return -1
            End Try
        End Get
    End Property

    Public Property ShowSortSymbols As Boolean
        Get
            Return m_showSortSymbols
        End Get
        Set(ByVal value As Boolean)
            m_showSortSymbols = value
            UpdateSortSymbols()
        End Set
    End Property

    Public ReadOnly Property SortOrder As String
        Get
            Return m_sortOrder
        End Get
    End Property

    ''' <summary>
    ''' Both indexes are 1-based. A failed read is logged and returns an empty string.
    ''' </summary>
    Public Overloads Property Text(ByVal rowIndex As Integer, ByVal columnIndex As Integer) As String
        Get
            Try
                Return CStr(dgvMain.Rows(rowIndex - 1).Cells(columnIndex - 1).Value)
            Catch ex As Exception
                m_logger.Error(ex)
                Return String.Empty
            End Try
        End Get
        Set(ByVal value As String)
            Try
                dgvMain.Rows(rowIndex - 1).Cells(columnIndex - 1).Value = value
            Catch ex As Exception
                m_logger.Error(ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Hides the base Width so that callers see twips. The setter converts to pixels, records the
    ''' bounds, then applies the size, one pixel larger in each direction, through SetBounds.
    ''' </summary>
    Public Shadows Property Width As Integer
        Get
            Return GlobalFunctions.PixelToTwips(MyBase.Width, Me)
        End Get
        Set(ByVal value As Integer)
            Me.UpdateBounds(Me.Left, Me.Top, GlobalFunctions.TwipsToPixel(value, Me), MyBase.Height)
            Me.SetBounds(0, 0, GlobalFunctions.TwipsToPixel(value, Me) + 1, MyBase.Height + 1, BoundsSpecified.Size)
        End Set
    End Property
#End Region

#Region "Constructor"
    Public Sub New()
        InitializeComponent()

        ' The two grids share one class, and IsFooter tells the footer grid apart from the main
        ' one.
        dgvMain.IsFooter = False
        dgvFooter.IsFooter = True

        m_font = New DataGridViewControlFont(Me)

        ' The scroll bars are WPF ScrollBar controls hosted in the control. Their Scroll events
        ' drive the grid through the two handlers.
        sbHorizontal.ScrollBar.Orientation = System.Windows.Controls.Orientation.Horizontal
        AddHandler sbHorizontal.ScrollBar.Scroll, AddressOf HorizontalScrollbar_Scroll
        sbVertical.ScrollBar.Orientation = System.Windows.Controls.Orientation.Vertical
        AddHandler sbVertical.ScrollBar.Scroll, AddressOf VerticalScrollbar_Scroll

        m_columnHeaderFont = New DataGridViewControlFont(dgvMain.ColumnHeadersDefaultCellStyle)
        m_footerFont = New DataGridViewControlFont(dgvFooter.ColumnHeadersDefaultCellStyle)

        MyBase.BackColor = Color.Transparent
        pScrollPanel.BackColor = ColorTranslator.FromOle(ScrollBarBackColor)
        ' Starts at zero size, so the host container sets the real size.
        Me.Size = New System.Drawing.Size(0, 0)

        m_eventLock = New Object()
    End Sub
#End Region

#Region "Public methods"
    Public Sub AbortAddNew()
        Try
            If m_newRowMode Then
                ' AddNew always appends, so the pending row is the last grid row. DeleteRowEx
                ' removes it from the grid and from the recordset or DataTable, and clears the cache.
                DeleteRowEx(dgvMain.Rows.Count - 1)
                m_newRowMode = False
                ' Restores the edit mode that AddNew changed to EditOnEnter.
                dgvMain.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
                SelectNextEditableCell(dgvMain.Rows.Count - 1, 0)
                UpdateScrollbars(False)

                If Not m_blockEvents Then RaiseEvent CancelAddNew()
            End If
        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' CancelEdit throws away the uncommitted cell value, and EndEdit then takes the grid out of
    ''' edit mode.
    ''' </summary>
    Public Sub AbortEdit()
        Try
            dgvMain.CancelEdit()
            dgvMain.EndEdit()
        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' In List mode, itemText is split on tabs into column values. For example, "a" &amp; vbTab
    ''' &amp; "b" fills the first two user columns. index is a 1-based insert position, and 0 or a
    ''' number past the end appends. Columns with empty keys are added until every value has one.
    ''' </summary>
    Public Function AddItem(ByVal itemText As String, Optional ByVal index As Integer = 0, Optional ByVal fixedColText As String = "", Optional ByVal key As String = "") As DataGridViewControlRow
        Dim values As List(Of Object) = Nothing
        Dim newRow As DataRow = Nothing
        Dim rowIndex As Integer = -1
        Dim parts As String() = Nothing

        Try
            ' As in RowCopy, nothing is added while a row from AddNew is pending, so that row stays
            ' the last one, where AbortAddNew removes it.
            If Not DataMode = Mode.List OrElse m_newRowMode Then
                Return Nothing
            End If

            values = New List(Of Object)
            parts = itemText.Split(New Char() {ControlChars.Tab})
            For Each part As String In parts
                values.Add(part)
            Next

            ' The check box value takes the first slot, so the text values move one column to the
            ' right.
            If CheckBoxes Then values.Insert(0, False)

            ' Stops once m_columns.Count is at least values.Count. For example, 3 values and 1
            ' column add 2 columns.
            While Not values.Count < m_columns.Count + 1
                ColumnAdd("", "", -1, DataGridViewControlColumn.ALIGNMENT.DEFAULT, True, DataGridViewControlColumn.TYPE.TEXT, DataGridViewControlColumn.ALIGNMENT.DEFAULT, -1, DataGridViewControlColumn.SORT_TYPE.TEXT, Integer.MaxValue)
            End While

            If index = 0 Or dgvMain.Rows.Count < index Then
                rowIndex = dgvMain.Rows.Count
            Else
                rowIndex = index - 1
                ' The rows after the inserted one move down, so their cached values are stale.
                m_rowCache.Clear()
            End If

            newRow = DataTable.NewRow()
            newRow("STP_Key") = key

            ' values(i) goes to table column i + 1 because column 0 is STP_Key. Empty strings
            ' leave the cell DBNull, and a value the column type rejects is skipped without an
            ' error.
            For i As Integer = 0 To values.Count - 1
                Try
                    If Not String.IsNullOrEmpty(CStr(values(i))) Then newRow(i + 1) = values(i)
                Catch ex As Exception
                End Try
            Next

            ' Holds back the control's events while the rows change. Finally clears the flag on
            ' every path.
            m_blockEvents = True
            DataTable.Rows.InsertAt(newRow, rowIndex)
            ' Committed here so that the RejectChanges of a failed AddNew cannot remove this row.
            DataTable.AcceptChanges()
            ' The grid row is always added at the end. rowIndex only decides where the data row
            ' goes in the table.
            dgvMain.Rows.Add()
            dgvMain.ClearSelection()

            Return New DataGridViewControlRow(dgvMain.Rows(rowIndex), DataTable.Rows(rowIndex), key)
        Catch ex As Exception
            m_logger.Error(ex)
            Return Nothing
        Finally
            m_blockEvents = False
        End Try
    End Function

    ''' <summary>
    ''' column picks the cell to edit, either by column key or by 1-based number. When it is
    ''' missing, or no key matches, the first visible, editable cell of the new row is used.
    ''' </summary>
    Public Sub AddNew(Optional ByVal column As Object = Nothing)
        Dim newRow As DataRow = Nothing
        Dim columnIndex As Integer = -1

        Try
            Try
                dgvMain.Focus()

                If m_dataMode = Mode.Recordset Then
                    ' An ADODB recordset is only extended when it uses a server-side cursor.
                    ' Otherwise the method returns without adding a row, though Finally still
                    ' updates the scroll bars.
                    If m_recordsetType = RecordsetType.ADODB AndAlso m_recordset.CursorLocation <> CursorLocationEnum.adUseServer Then Return
                    ' The empty record is written straight away with Update.
                    m_recordset.AddNew()
                    m_recordset.Update()
                    ' Moves the DAO cursor onto the record just written, which LastModified
                    ' identifies.
                    If m_recordsetType = RecordsetType.DAO Then m_recordset.Bookmark = m_recordset.LastModified
                ElseIf m_dataMode = Mode.List Then
                    newRow = DataTable.NewRow()
                    If CheckBoxes Then newRow("STP_Selected") = False
                    newRow("STP_Key") = String.Empty
                    DataTable.Rows.Add(newRow)
                End If

                dgvMain.Rows.Add()

                If column IsNot Nothing AndAlso column.GetType() Is GetType(String) Then
                    columnIndex = m_columns.FindIndex(Function(col) col.Key = CStr(column))
                ElseIf column IsNot Nothing AndAlso column.GetType() Is GetType(Integer) Then
                    columnIndex = CInt(column - 1)
                End If

                If columnIndex = -1 Then
                    For Each cell As DataGridViewCell In dgvMain.Rows(dgvMain.RowCount - 1).Cells
                        If Not cell.ReadOnly And cell.Visible Then
                            columnIndex = cell.ColumnIndex
                            Exit For
                        End If
                    Next
                End If

                If Not columnIndex = -1 Then
                    ' Making the cell current with EditOnEnter opens the editor on it at once. If
                    ' no cell qualifies, the edit mode stays unchanged.
                    dgvMain.CurrentCell = dgvMain.Rows(dgvMain.RowCount - 1).Cells(columnIndex)
                    dgvMain.EditMode = DataGridViewEditMode.EditOnEnter
                End If

                m_newRowMode = True

                If Not m_blockEvents Then RaiseEvent StartAddNew()

                ' Scrolls the new last row into view.
                dgvMain.FirstDisplayedScrollingRowIndex = dgvMain.Rows.Count - 1
            Catch ex As Exception
                m_logger.Error(ex)
                ' Rolls back a failed add. RejectChanges undoes every change not yet accepted in
                ' the table, which is why AddItem calls AcceptChanges.
                If m_recordset IsNot Nothing Then m_recordset.CancelUpdate()
                If m_dataTable IsNot Nothing Then m_dataTable.RejectChanges()
            End Try
        Finally
            UpdateScrollbars(False)
        End Try
    End Sub

    ''' <summary>
    ''' Empties the grid and releases any recordset. With removeColumns, it also drops every grid,
    ''' footer and column definition and lets go of the DataTable.
    ''' </summary>
    Public Sub Clear(ByVal removeColumns As Boolean)
        Try
            ResetRowCount(0)

            If m_recordset IsNot Nothing Then
                Try
                    m_recordset.Close()
                Catch ex As Exception
                End Try
                Marshal.ReleaseComObject(m_recordset)
                m_recordset = Nothing
                m_recordsetType = RecordsetType.Unknown
            End If

            If removeColumns Then
                ' Removing index 0 until the count is zero empties the collection without skipping
                ' entries as indexes shift.
                While dgvMain.Columns.Count <> 0
                    dgvMain.Columns.RemoveAt(0)
                End While
                While dgvFooter.Columns.Count <> 0
                    dgvFooter.Columns.RemoveAt(0)
                End While
                m_columns.Clear()
                m_dataTable = Nothing
                ' As in the DataMode setter, the check box column is made first again.
                Me.CheckBoxes = Me.CheckBoxes
            End If

            ' Without removeColumns the table keeps its columns and loses only its rows.
            If m_dataTable IsNot Nothing Then m_dataTable.Rows.Clear()
        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Defines a column in List mode, or in Recordset mode before a recordset is loaded. Once a
    ''' recordset is loaded, ColumnAdd does nothing. The default insertAfter of Integer.MaxValue
    ''' becomes the current column count, which appends the column.
    ''' </summary>
    Public Sub ColumnAdd(Optional ByVal key As String = "", Optional ByVal caption As String = "", Optional ByVal columnWidth As Integer = -1, Optional ByVal align As Integer = DataGridViewControlColumn.ALIGNMENT.DEFAULT, Optional ByVal columnVisible As Boolean = True, Optional ByVal [type] As Integer = DataGridViewControlColumn.TYPE.TEXT, Optional ByVal headAlign As Integer = DataGridViewControlColumn.ALIGNMENT.DEFAULT, Optional ByVal imageIndex As Integer = -1, Optional ByVal sortType As Integer = DataGridViewControlColumn.SORT_TYPE.TEXT, Optional ByVal insertAfter As Integer = Integer.MaxValue)
        Try
            If (m_dataMode = Mode.Recordset AndAlso m_recordset Is Nothing) OrElse m_dataMode <> Mode.Recordset Then
                m_columns.Add(New DataGridViewControlColumn(Me, m_columns.Count, key, caption, columnWidth, CType(align, DataGridViewControlColumn.ALIGNMENT), columnVisible, CType([type], DataGridViewControlColumn.TYPE), CType(headAlign, DataGridViewControlColumn.ALIGNMENT), imageIndex, CType(sortType, DataGridViewControlColumn.SORT_TYPE), If(insertAfter = Integer.MaxValue, m_columns.Count, insertAfter)))

                If m_dataMode = Mode.List Then
                    If Not DataTable.Columns.Contains(key) Then
                        ' sortType selects the DataTable type: NUMERIC is Integer, DATE or DATETIME
                        ' is Date, CURRENCY is Double, and anything else is String. A key already in
                        ' the table adds no second table column.
                        Select Case sortType
                            Case DataGridViewControlColumn.SORT_TYPE.NUMERIC
                                DataTable.Columns.Add(key, GetType(Integer))
                            Case DataGridViewControlColumn.SORT_TYPE.DATE, DataGridViewControlColumn.SORT_TYPE.DATETIME
                                DataTable.Columns.Add(key, GetType(Date))
                            Case DataGridViewControlColumn.SORT_TYPE.CURRENCY
                                DataTable.Columns.Add(key, GetType(Double))
                            Case Else
                                DataTable.Columns.Add(key, GetType(String))
                        End Select
                    End If
                End If

                m_rowCache.Clear()
            End If
        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' column is 1-based and indexes m_columns. Recordset mode is left unchanged. The matching grid
    ''' and footer columns are removed only when they exist.
    ''' </summary>
    Public Sub ColumnRemove(ByVal column As Integer)
        Try
            If m_dataMode = Mode.Recordset Then Return

            ' A column added with an empty key has a table column named by the DataTable, found
            ' at its place: table column 0 holds STP_Key.
            If DataTable.Columns.Contains(m_columns(column - 1).Key) Then DataTable.Columns.Remove(m_columns(column - 1).Key) Else DataTable.Columns.RemoveAt(column)
            If m_columns(column - 1).HeaderColumn IsNot Nothing Then dgvMain.Columns.Remove(m_columns(column - 1).HeaderColumn)
            If m_columns(column - 1).FooterColumn IsNot Nothing Then dgvFooter.Columns.Remove(m_columns(column - 1).FooterColumn)
            m_columns.RemoveAt(column - 1)
            m_rowCache.Clear()
        Catch ex As Exception
            m_logger.Error(ex)
        End Try
    End Sub
#End Region

    ' Needed for proper COM registration of user control

#Region "COM registration/unregistration"
    ''' <summary>
    ''' Adds the ActiveX control keys under the class's existing CLSID entry in HKEY_CLASSES_ROOT.
    ''' These are the control name, a Control marker, MiscStatus, the assembly's type library GUID
    ''' and its major.minor version. Any error, such as a missing CLSID key, is swallowed.
    ''' </summary>
    <ComRegisterFunction>
    Private Shared Sub COMRegister(ByVal comType As Type)
        Dim key As Microsoft.Win32.RegistryKey = Nothing, subKey As Microsoft.Win32.RegistryKey = Nothing

        Try
            key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("CLSID\" & comType.GUID.ToString("B"), True)

            key.SetValue(Nothing, CONTROLNAME)

            subKey = key.CreateSubKey("Control")
            subKey.Close()

            subKey = key.CreateSubKey("MiscStatus")
            subKey.SetValue(Nothing, "131201") ' OLEMISC_RECOMPOSEONRESIZE | OLEMISC_INSIDEOUT | OLEMISC_SETCLIENTSITEFIRST
            subKey.Close()

            subKey = key.CreateSubKey("TypeLib")
            subKey.SetValue(Nothing, Marshal.GetTypeLibGuidForAssembly(comType.Assembly).ToString("B"))
            subKey.Close()

            subKey = key.CreateSubKey("Version")
            ' Only the major and minor parts are written, for example "2.1".
            subKey.SetValue(Nothing, $"{comType.Assembly.GetName().Version.Major}.{comType.Assembly.GetName().Version.Minor}")
            subKey.Close()

            key.Close()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the whole CLSID tree for the class, including the keys COMRegister added. Errors are
    ''' ignored.
    ''' </summary>
    <ComUnregisterFunction>
    Private Shared Sub COMUnregister(ByVal comType As Type)
        Try
            Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree("CLSID\" & comType.GUID.ToString("B"))
        Catch
        End Try
    End Sub
#End Region

End Class
