' Presents one logical grid column as a pair of WinForms columns: a data column in the parent's
' dgvMain and a text column in dgvFooter. The footer column copies the data column's display
' index, visibility and width so that footer cells line up under the main grid. Most properties
' read or write the underlying DataGridViewColumn directly, and alignments pass through
' ConvertAlignmentToNET and ConvertAlignmentFromNET. Width is kept in twips in m_width and turned
' into pixels through GlobalFunctions.TwipsToPixel with the parent. Setting ColType builds a
' replacement data column, copies settings into it through this class's own getters, and swaps it
' into dgvMain at the same index. The footer column is left as it is.
Imports System.Windows.Forms


Public Class DataGridViewControlColumn
    ''' <summary>
    ''' The values are powers of two, but the code here only tests them for equality. URL, EMAIL and
    ''' DOCUMENT all build a link column, and COMBOBOX and COMBOLIST both build a combo column, so
    ''' ColType reads those back as URL or COMBOBOX.
    ''' </summary>
    Enum TYPE
        TEXT = 1
        CHECKBOX = 2
        URL = 4
        EMAIL = 8
        DOCUMENT = 16
        COMBOBOX = 32
        COMBOLIST = 64
        PASSWORD = 128
        IMAGE = 512
    End Enum

    ''' <summary>
    ''' The SortType setter stores DATE and DATETIME the same way, as Date. IMAGE, TAG and TEXT all
    ''' become String.
    ''' </summary>
    Enum SORT_TYPE
        [TEXT]
        [NUMERIC]
        [DATE]
        [DATETIME]
        [CURRENCY]
        [IMAGE]
        [TAG]
    End Enum

    ''' <summary>
    ''' DEFAULT is resolved by each setter to CENTER or LEFT and is never stored, so no getter
    ''' returns it.
    ''' </summary>
    Enum ALIGNMENT
        LEFT = 0
        RIGHT = 1
        CENTER = 2
        [DEFAULT] = 4
    End Enum

    ''' <summary>
    ''' Holds the live data column in dgvMain. The ColType setter replaces this object, so a
    ''' reference taken earlier from HeaderColumn then points to a column that has been removed from
    ''' the grid.
    ''' </summary>
    Private m_currentHeaderColumn As DataGridViewColumn = Nothing
    ''' <summary>
    ''' Created once in the constructor as a read-only, non-sortable text column. Its HeaderText
    ''' carries the footer text.
    ''' </summary>
    Private m_currentFooterColumn As DataGridViewColumn = Nothing
    ''' <summary>
    ''' Holds the width in twips as last given to the constructor or to Width. A value of -1 stands
    ''' for automatic sizing.
    ''' </summary>
    Private m_width As Integer = -1
    ''' <summary>
    ''' Supplies dgvMain, dgvFooter, DataMode and DataTable, and is passed to TwipsToPixel for the
    ''' pixel conversion.
    ''' </summary>
    Private m_parent As DataGridViewControl = Nothing

#Region "Propriétés"
    Public Property Align() As DataGridViewControlColumn.ALIGNMENT
        Get
            Return ConvertAlignmentFromNET(m_currentHeaderColumn.DefaultCellStyle.Alignment)
        End Get
        Set(ByVal value As DataGridViewControlColumn.ALIGNMENT)
            ' DEFAULT depends on the kind of column: checkbox and image columns are centred, and
            ' every other kind is left-aligned. This is the same rule that the constructor and the
            ' ColType setter use.
            If value = DataGridViewControlColumn.ALIGNMENT.DEFAULT Then
                If m_currentHeaderColumn.GetType Is GetType(DataGridViewCustomCheckBoxColumn) _
                        Or m_currentHeaderColumn.GetType Is GetType(DataGridViewCustomImageColumn) Then
                    m_currentHeaderColumn.DefaultCellStyle.Alignment = ConvertAlignmentToNET(DataGridViewControlColumn.ALIGNMENT.CENTER)
                Else
                    m_currentHeaderColumn.DefaultCellStyle.Alignment = ConvertAlignmentToNET(DataGridViewControlColumn.ALIGNMENT.LEFT)
                End If
            Else
                m_currentHeaderColumn.DefaultCellStyle.Alignment = ConvertAlignmentToNET(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only the main header text is set here. The footer text is kept apart, in FooterText.
    ''' </summary>
    Public Property Caption() As String
        Get
            Return m_currentHeaderColumn.HeaderText
        End Get
        Set(ByVal value As String)
            m_currentHeaderColumn.HeaderText = value
        End Set
    End Property

    Public Property ColType() As DataGridViewControlColumn.TYPE
        Get
            Try
                ' The Select Case compares exact runtime types, so a column whose type is not one
                ' of these falls to Case Else and reads as TEXT.
                Select Case m_currentHeaderColumn.GetType
                    Case GetType(DataGridViewCustomTextBoxColumn)
                        Return DataGridViewControlColumn.TYPE.TEXT
                    Case GetType(DataGridViewCustomCheckBoxColumn)
                        Return DataGridViewControlColumn.TYPE.CHECKBOX
                    Case GetType(DataGridViewCustomLinkColumn)
                        Return DataGridViewControlColumn.TYPE.URL
                    Case GetType(DataGridViewCustomComboBoxColumn)
                        Return DataGridViewControlColumn.TYPE.COMBOBOX
                    Case GetType(DataGridViewCustomPasswordTextBoxColumn)
                        Return DataGridViewControlColumn.TYPE.PASSWORD
                    Case GetType(DataGridViewCustomImageColumn)
                        Return DataGridViewControlColumn.TYPE.IMAGE
                    Case Else
                        Return DataGridViewControlColumn.TYPE.TEXT
                End Select
            Catch ex As Exception
                Return DataGridViewControlColumn.TYPE.TEXT
            End Try
        End Get
        Set(ByVal value As DataGridViewControlColumn.TYPE)
            ' A new column of the requested kind is built and given the current column's settings,
            ' then it takes the current column's slot in dgvMain.
            Dim newColumn As DataGridViewColumn = Nothing

            Try
                Select Case value
                    Case DataGridViewControlColumn.TYPE.TEXT
                        newColumn = New DataGridViewCustomTextBoxColumn

                    Case DataGridViewControlColumn.TYPE.CHECKBOX
                        newColumn = New DataGridViewCustomCheckBoxColumn
                        newColumn.SortMode = DataGridViewColumnSortMode.Programmatic

                    Case DataGridViewControlColumn.TYPE.URL, _
                            DataGridViewControlColumn.TYPE.EMAIL, _
                            DataGridViewControlColumn.TYPE.DOCUMENT
                        newColumn = New DataGridViewCustomLinkColumn

                    Case DataGridViewControlColumn.TYPE.COMBOBOX, _
                            DataGridViewControlColumn.TYPE.COMBOLIST
                        newColumn = New DataGridViewCustomComboBoxColumn

                    Case DataGridViewControlColumn.TYPE.PASSWORD
                        newColumn = New DataGridViewCustomPasswordTextBoxColumn

                    Case DataGridViewControlColumn.TYPE.IMAGE
                        newColumn = New DataGridViewCustomImageColumn

                        newColumn.ReadOnly = True
                        newColumn.DefaultCellStyle.NullValue = Nothing
                        DirectCast(newColumn, DataGridViewCustomImageColumn).ImageLayout = DataGridViewImageCellLayout.Zoom
                End Select

                newColumn.Visible = False
                ' Cell alignment is not copied from the old column but reset by type, so an Align
                ' set earlier is lost after the type changes.
                If value = DataGridViewControlColumn.TYPE.CHECKBOX Or value = DataGridViewControlColumn.TYPE.IMAGE Then
                    newColumn.DefaultCellStyle.Alignment = ConvertAlignmentToNET(DataGridViewControlColumn.ALIGNMENT.CENTER)
                Else
                    newColumn.DefaultCellStyle.Alignment = ConvertAlignmentToNET(DataGridViewControlColumn.ALIGNMENT.LEFT)
                End If
                ' These getters still read the old column, because m_currentHeaderColumn is only
                ' reassigned at the end. Moving that assignment up would make the copy read the
                ' new, empty column.
                newColumn.DefaultCellStyle.Format = DisplayFormat
                newColumn.HeaderText = Caption
                newColumn.HeaderCell.Style.Alignment = ConvertAlignmentToNET(HeadAlign)
                newColumn.Name = Key
                newColumn.DisplayIndex = Position
                ' The OrElse keeps image columns read-only even when the old column was editable.
                newColumn.ReadOnly = newColumn.ReadOnly OrElse [ReadOnly]
                newColumn.Visible = Visible
                ' Width holds twips, so it is converted to pixels again for the new column. A
                ' value of -1 gives the default column width.
                newColumn.Width = GlobalFunctions.TwipsToPixel(Width, m_parent)

                ' Inserting at the old index shifts the old column one place right before it is
                ' removed. For example, with the old column at index 3, the insert moves it to 4,
                ' and removing it leaves the new column at 3.
                m_parent.dgvMain.Columns.Insert(m_currentHeaderColumn.Index, newColumn)

                m_parent.dgvMain.Columns.Remove(m_currentHeaderColumn)

                m_currentHeaderColumn = newColumn

            Catch ex As Exception

            End Try
        End Set
    End Property

    Public Property DisplayFormat() As String
        Get
            Return m_currentHeaderColumn.DefaultCellStyle.Format
        End Get
        Set(ByVal value As String)
            ' Two input spellings are rewritten. "Percent" becomes "0.00%", so 0.125 shows as
            ' 12.50%. "dd/mm/yyyy" becomes "dd/MM/yyyy", because in .NET format strings lowercase
            ' mm means minutes. Any other string is stored unchanged.
            If value = "Percent" Then
                value = "0.00%"
            ElseIf value = "dd/mm/yyyy" Then
                value = "dd/MM/yyyy"
            End If

            m_currentHeaderColumn.DefaultCellStyle.Format = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the footer column's header cell style, because the footer text lives in that column's
    ''' HeaderText. DEFAULT is resolved to LEFT whatever the column type.
    ''' </summary>
    Public Property FooterAlign() As DataGridViewControlColumn.ALIGNMENT
        Get
            Return ConvertAlignmentFromNET(m_currentFooterColumn.HeaderCell.Style.Alignment)
        End Get
        Set(ByVal value As DataGridViewControlColumn.ALIGNMENT)
            If value = DataGridViewControlColumn.ALIGNMENT.DEFAULT Then
                m_currentFooterColumn.HeaderCell.Style.Alignment = ConvertAlignmentToNET(DataGridViewControlColumn.ALIGNMENT.LEFT)
            Else
                m_currentFooterColumn.HeaderCell.Style.Alignment = ConvertAlignmentToNET(value)
            End If
        End Set
    End Property

    Public ReadOnly Property FooterColumn() As DataGridViewColumn
        Get
            Return m_currentFooterColumn
        End Get
    End Property

    ''' <summary>
    ''' Writes into the footer column's HeaderText, so the text appears in the footer grid's header
    ''' row rather than in a cell.
    ''' </summary>
    Public Property FooterText() As String
        Get
            Return m_currentFooterColumn.HeaderText
        End Get
        Set(ByVal value As String)
            m_currentFooterColumn.HeaderText = value
        End Set
    End Property

    Public Property HeadAlign() As DataGridViewControlColumn.ALIGNMENT
        Get
            Return ConvertAlignmentFromNET(m_currentHeaderColumn.HeaderCell.Style.Alignment)
        End Get
        Set(ByVal value As DataGridViewControlColumn.ALIGNMENT)
            ' Unlike Align, DEFAULT here is always LEFT, even for checkbox and image columns.
            If value = DataGridViewControlColumn.ALIGNMENT.DEFAULT Then
                m_currentHeaderColumn.HeaderCell.Style.Alignment = ConvertAlignmentToNET(DataGridViewControlColumn.ALIGNMENT.LEFT)
            Else
                m_currentHeaderColumn.HeaderCell.Style.Alignment = ConvertAlignmentToNET(value)
            End If
        End Set
    End Property

    Public ReadOnly Property HeaderColumn() As DataGridViewColumn
        Get
            Return m_currentHeaderColumn
        End Get
    End Property

    ''' <summary>
    ''' Returns the position in dgvMain's Columns collection, which can differ from Position, the
    ''' on-screen DisplayIndex.
    ''' </summary>
    Public ReadOnly Property Index() As Integer
        Get
            Return m_currentHeaderColumn.Index
        End Get
    End Property

    ''' <summary>
    ''' The setter names both columns, while the getter reads only the data column.
    ''' </summary>
    Public Property Key() As String
        Get
            Return m_currentHeaderColumn.Name
        End Get
        Set(ByVal value As String)
            m_currentHeaderColumn.Name = value
            m_currentFooterColumn.Name = value
        End Set
    End Property

    ''' <summary>
    ''' Both grids get the same DisplayIndex so that each footer cell stays under its data column.
    ''' </summary>
    Public Property Position() As Integer
        Get
            Return m_currentHeaderColumn.DisplayIndex
        End Get
        Set(ByVal value As Integer)
            m_currentHeaderColumn.DisplayIndex = value
            m_currentFooterColumn.DisplayIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Only the data column changes; the footer column stays read-only from the constructor on.
    ''' </summary>
    Public Property [ReadOnly]() As Boolean
        Get
            Return m_currentHeaderColumn.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            m_currentHeaderColumn.ReadOnly = value
        End Set
    End Property

    Public Property SortType() As DataGridViewControlColumn.SORT_TYPE
        Get
            If m_parent.DataMode = DataGridViewControl.Mode.List Then
                ' In List mode the DataTable column is found at the grid index plus one. For
                ' example, grid column 0 maps to DataTable column 1. Integer reads as NUMERIC,
                ' Date as DATE and Double as CURRENCY, so a DATETIME that was set reads back as
                ' DATE.
                Select Case m_parent.DataTable.Columns(m_currentHeaderColumn.Index + 1).DataType
                    Case GetType(Integer)
                        Return DataGridViewControlColumn.SORT_TYPE.NUMERIC

                    Case GetType(Date)
                        Return DataGridViewControlColumn.SORT_TYPE.DATE

                    Case GetType(Double)
                        Return DataGridViewControlColumn.SORT_TYPE.CURRENCY

                    Case Else
                        Return DataGridViewControlColumn.SORT_TYPE.TEXT
                End Select
            Else
                Return DataGridViewControlColumn.SORT_TYPE.TEXT
            End If
        End Get
        Set(ByVal value As DataGridViewControlColumn.SORT_TYPE)
            ' Outside List mode the setter does nothing, and the getter always returns TEXT.
            If m_parent.DataMode = DataGridViewControl.Mode.List Then
                Select Case value
                    Case DataGridViewControlColumn.SORT_TYPE.NUMERIC
                        m_parent.DataTable.Columns(m_currentHeaderColumn.Index + 1).DataType = GetType(Integer)

                    Case DataGridViewControlColumn.SORT_TYPE.DATE, DataGridViewControlColumn.SORT_TYPE.DATETIME
                        m_parent.DataTable.Columns(m_currentHeaderColumn.Index + 1).DataType = GetType(Date)

                    Case DataGridViewControlColumn.SORT_TYPE.CURRENCY
                        m_parent.DataTable.Columns(m_currentHeaderColumn.Index + 1).DataType = GetType(Double)

                    Case Else
                        m_parent.DataTable.Columns(m_currentHeaderColumn.Index + 1).DataType = GetType(String)
                End Select
            End If
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Return m_currentHeaderColumn.Visible
        End Get
        Set(ByVal value As Boolean)
            m_currentHeaderColumn.Visible = value
            m_currentFooterColumn.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored twips value, not the column's current pixel width, so resizing
    ''' in the grid is not reflected here.
    ''' </summary>
    Public Property Width() As Integer
        Get
            Return m_width
        End Get
        Set(ByVal value As Integer)
            ' A fixed width turns off auto sizing on both columns, then sets the same pixel width
            ' on each.
            If value <> -1 Then
                m_currentHeaderColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                m_currentFooterColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None

                m_currentHeaderColumn.Width = GlobalFunctions.TwipsToPixel(value, m_parent)
                m_currentFooterColumn.Width = GlobalFunctions.TwipsToPixel(value, m_parent)

                m_width = value
            Else
                ' With -1, AutoSizeMode goes back to NotSet, so the grid-wide auto size mode
                ' applies again. The pixel width is not changed here.
                m_currentHeaderColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet
                m_currentFooterColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet

                m_width = -1
            End If
        End Set
    End Property
#End Region

#Region "Constructeurs/Destructeur"
    ''' <summary>
    ''' The index argument is the insertion slot in both grids' Columns collections, and insertAfter
    ''' becomes the DisplayIndex of both columns. The data column is built first, inserted into
    ''' dgvMain, and then the footer column is built.
    ''' </summary>
    Public Sub New(ByVal parent As DataGridViewControl, _
                   ByVal index As Integer, _
                   ByVal key As String, _
                   ByVal caption As String, _
                   ByVal width As Integer, _
                   ByVal align As DataGridViewControlColumn.ALIGNMENT, _
                   ByVal visible As Boolean, _
                   ByVal type As DataGridViewControlColumn.TYPE, _
                   ByVal headAlign As DataGridViewControlColumn.ALIGNMENT, _
                   ByVal imageIndex As Integer, _
                   ByVal sortType As DataGridViewControlColumn.SORT_TYPE, _
                   ByVal insertAfter As Integer)
        Try
            m_parent = parent
            ' The width is stored as given. Unlike the Width setter, nothing here sets
            ' AutoSizeMode.
            m_width = width

            ' Le HeaderColumn qui est créé différemment suivant le type de colonne
            Select Case type
                Case DataGridViewControlColumn.TYPE.TEXT
                    m_currentHeaderColumn = New DataGridViewCustomTextBoxColumn

                Case DataGridViewControlColumn.TYPE.CHECKBOX
                    m_currentHeaderColumn = New DataGridViewCustomCheckBoxColumn
                    ' Checkbox columns use programmatic sort mode, so clicking the header does not
                    ' sort them by itself.
                    m_currentHeaderColumn.SortMode = DataGridViewColumnSortMode.Programmatic

                Case DataGridViewControlColumn.TYPE.URL, _
                        DataGridViewControlColumn.TYPE.EMAIL, _
                        DataGridViewControlColumn.TYPE.DOCUMENT
                    m_currentHeaderColumn = New DataGridViewCustomLinkColumn

                Case DataGridViewControlColumn.TYPE.COMBOBOX, _
                        DataGridViewControlColumn.TYPE.COMBOLIST
                    m_currentHeaderColumn = New DataGridViewCustomComboBoxColumn

                Case DataGridViewControlColumn.TYPE.PASSWORD
                    m_currentHeaderColumn = New DataGridViewCustomPasswordTextBoxColumn

                Case DataGridViewControlColumn.TYPE.IMAGE
                    m_currentHeaderColumn = New DataGridViewCustomImageColumn

                    ' Image columns are always read-only. Their null value is Nothing so that
                    ' empty cells draw no placeholder, and Zoom scales each image to fit the cell.
                    m_currentHeaderColumn.ReadOnly = True
                    m_currentHeaderColumn.DefaultCellStyle.NullValue = Nothing
                    DirectCast(m_currentHeaderColumn, DataGridViewCustomImageColumn).ImageLayout = DataGridViewImageCellLayout.Zoom
            End Select

            m_currentHeaderColumn.Visible = False

            ' Paramétrage de la colonne
            If align = DataGridViewControlColumn.ALIGNMENT.DEFAULT Then

                If type = DataGridViewControlColumn.TYPE.CHECKBOX Or type = DataGridViewControlColumn.TYPE.IMAGE Then

                    m_currentHeaderColumn.DefaultCellStyle.Alignment = ConvertAlignmentToNET(DataGridViewControlColumn.ALIGNMENT.CENTER)
                Else
                    m_currentHeaderColumn.DefaultCellStyle.Alignment = ConvertAlignmentToNET(DataGridViewControlColumn.ALIGNMENT.LEFT)
                End If
            Else
                m_currentHeaderColumn.DefaultCellStyle.Alignment = ConvertAlignmentToNET(align)
            End If
            m_currentHeaderColumn.HeaderText = caption
            If headAlign = DataGridViewControlColumn.ALIGNMENT.DEFAULT Then
                m_currentHeaderColumn.HeaderCell.Style.Alignment = ConvertAlignmentToNET(DataGridViewControlColumn.ALIGNMENT.LEFT)
            Else
                m_currentHeaderColumn.HeaderCell.Style.Alignment = ConvertAlignmentToNET(headAlign)
            End If
            m_currentHeaderColumn.Name = key
            m_currentHeaderColumn.DisplayIndex = insertAfter
            m_currentHeaderColumn.Visible = visible

            m_currentHeaderColumn.Width = GlobalFunctions.TwipsToPixel(m_width, m_parent)

            ' Ajout de la colonne au DataGridView
            m_parent.dgvMain.Columns.Insert(index, m_currentHeaderColumn)

            ' Le NewColumn spécifique au footer
            m_currentFooterColumn = New DataGridViewCustomTextBoxColumn

            ' The footer column gets no name or text here; Key and FooterText are what set its
            ' Name and HeaderText.
            m_currentFooterColumn.DisplayIndex = insertAfter
            m_currentFooterColumn.ReadOnly = True
            m_currentFooterColumn.SortMode = DataGridViewColumnSortMode.NotSortable
            m_currentFooterColumn.Visible = visible

            m_currentFooterColumn.Width = GlobalFunctions.TwipsToPixel(m_width, m_parent)

            ' Ajout de la colonne au Footer
            m_parent.dgvFooter.Columns.Insert(index, m_currentFooterColumn)
        Catch ex As Exception
            ' The exception is rethrown unchanged so that the caller sees the original failure and
            ' stack trace.
            Throw
        End Try
    End Sub

#End Region

#Region "Méthodes"
    ''' <summary>
    ''' Only the horizontal part of the alignment is kept. For example, TopRight and BottomRight
    ''' both read as RIGHT, and NotSet falls to LEFT.
    ''' </summary>
    Public Function ConvertAlignmentFromNET(ByVal columnAlignment As System.Windows.Forms.DataGridViewContentAlignment) As _
            DataGridViewControlColumn.ALIGNMENT
        Try
            Select Case columnAlignment
                Case DataGridViewContentAlignment.BottomLeft, DataGridViewContentAlignment.TopLeft, DataGridViewContentAlignment.MiddleLeft
                    Return DataGridViewControlColumn.ALIGNMENT.LEFT

                Case DataGridViewContentAlignment.BottomRight, DataGridViewContentAlignment.TopRight, DataGridViewContentAlignment.MiddleRight
                    Return DataGridViewControlColumn.ALIGNMENT.RIGHT

                Case DataGridViewContentAlignment.BottomCenter, DataGridViewContentAlignment.TopCenter, DataGridViewContentAlignment.MiddleCenter
                    Return DataGridViewControlColumn.ALIGNMENT.CENTER
                Case Else
                    Return DataGridViewControlColumn.ALIGNMENT.LEFT
            End Select

        Catch ex As Exception
            Return DataGridViewControlColumn.ALIGNMENT.LEFT
        End Try
    End Function

    ''' <summary>
    ''' The result is always a Middle value, so an alignment that is read and then written back
    ''' loses its vertical part: TopRight reads as RIGHT and is written back as MiddleRight. DEFAULT
    ''' falls into Case Else and gives MiddleLeft.
    ''' </summary>
    Public Function ConvertAlignmentToNET(ByVal columnAlignment As DataGridViewControlColumn.ALIGNMENT) As DataGridViewContentAlignment
        Try
            Select Case columnAlignment
                Case DataGridViewControlColumn.ALIGNMENT.LEFT
                    Return DataGridViewContentAlignment.MiddleLeft

                Case DataGridViewControlColumn.ALIGNMENT.RIGHT
                    Return DataGridViewContentAlignment.MiddleRight

                Case DataGridViewControlColumn.ALIGNMENT.CENTER
                    Return DataGridViewContentAlignment.MiddleCenter
                Case Else
                    Return DataGridViewContentAlignment.MiddleLeft
            End Select

        Catch ex As Exception
            Return DataGridViewContentAlignment.MiddleLeft
        End Try
    End Function
#End Region
End Class
