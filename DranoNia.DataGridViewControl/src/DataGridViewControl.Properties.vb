Imports DranoNia

Partial Public Class DataGridViewControl
    Inherits System.Windows.Forms.UserControl

#Region "Properties"
    ''' <summary>
    ''' With AutoInsert set, Down on the last row, or Tab from the last column while editing it,
    ''' adds a new row.
    ''' </summary>
    Public Property AutoInsert As Boolean
        Get
            Return Me.m_autoInsert
        End Get
        Set(Value As Boolean)
            Me.m_autoInsert = Value
        End Set
    End Property
    ''' <summary>
    ''' With AutoSort set, a click on a column header sorts by that column.
    ''' </summary>
    Public Property AutoSort As Boolean
        Get
            Return Me.m_autoSort
        End Get
        Set(Value As Boolean)
            Me.m_autoSort = Value
        End Set
    End Property
    ''' <summary>
    ''' With AutoSortMultipleColumns set, a header click keeps the sort of the other columns.
    ''' </summary>
    Public Property AutoSortMultipleColumns As Boolean
        Get
            Return Me.m_autoSortMultipleColumns
        End Get
        Set(Value As Boolean)
            Me.m_autoSortMultipleColumns = Value
        End Set
    End Property
    ''' <summary>
    ''' Specifies the background color for each row.
    ''' However the updating of the color, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    ''' <value>Value as stored in the database, VBA style using the "&H00FFFFFF&" format
    ''' <code>G.BackColor = &H00FFFFFF&</code></value>
    Public Property BackColor As Integer
        Get
            Try
                ' ToOle gives the VBA/OLE order &H00BBGGRR, so pure red reads back as &H000000FF
                ' (255).
                Return ColorTranslator.ToOle(dgvMain.BackgroundColor)
            Catch ex As Exception
                Me.m_logger.Error(ex)
                ' Errors are logged and never reach the VBA caller; white is returned instead.
                Return ColorTranslator.ToOle(Color.White)
            End Try
        End Get
        Set(Value As Integer)
            Try
                'Main Grid
                dgvMain.BackgroundColor = ColorTranslator.FromOle(Value)
                'Footer Grid
                dgvFooter.BackgroundColor = ColorTranslator.FromOle(Value)
                'Panel that contains all grids
                Me.pScrollPanel.BackColor = ColorTranslator.FromOle(Value)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Specifies the background color for each row that has even row indexes (0,2,4...).
    ''' However the updating of the color, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    ''' <value>Value as stored in the database, VBA style using the "&H00FFFFFF&" format
    ''' <code>G.BackColorEven = &H00FFFFFF&</code></value>
    Public Property BackColorEven As Integer
        Get
            Try
                Return ColorTranslator.ToOle(dgvMain.RowsDefaultCellStyle.BackColor)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return ColorTranslator.ToOle(Color.White)
            End Try
        End Get
        Set(Value As Integer)
            Try
                'Main grid
                dgvMain.RowsDefaultCellStyle.BackColor = ColorTranslator.FromOle(Value)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Specifies the background color for each row that has odd row indexes (1,3,5...).
    ''' However the updating of the color, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    ''' <value>Value as stored in the database, VBA style using the "&H00FFFFFF&" format
    ''' <code>G.BackColorOdd = &H00FFFFFF&</code></value>
    Public Property BackColorOdd As Integer
        Get
            Try
                Return ColorTranslator.ToOle(dgvMain.AlternatingRowsDefaultCellStyle.BackColor)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return ColorTranslator.ToOle(Color.White)
            End Try
        End Get
        Set(Value As Integer)
            Try
                'Main grid
                dgvMain.AlternatingRowsDefaultCellStyle.BackColor = ColorTranslator.FromOle(Value)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' If the BorderSlyle is set to FixedSingle, this property sets/reads the color of the border
    ''' </summary>
    ''' <value>Long value (VBA style)</value>
    Public Property BorderColor As Integer
        Get
            Try
                ' pBorder's BackColor is the border color; it is only visible when BorderStyle
                ' leaves a 1-pixel padding.
                Return ColorTranslator.ToOle(Me.pBorder.BackColor)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return ColorTranslator.ToOle(SystemColors.ActiveBorder)
            End Try
        End Get
        Set(Value As Integer)
            Try
                Me.pBorder.BackColor = ColorTranslator.FromOle(Value)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' The BorderSyle of the control is simulated using the background color of the "Border panel", the grids have a distance of 1 pixel from the border panel corners
    ''' </summary>
    ''' <value>Standard VB BorderStyle Enum</value>
    Public Property BorderStyle As System.Windows.Forms.BorderStyle
        Get
            ' The style is read back from the border panel's Padding that the setter writes.
            Return If(Me.pBorder.Padding.All <> 0, System.Windows.Forms.BorderStyle.FixedSingle, System.Windows.Forms.BorderStyle.None)
        End Get
        Set(Value As System.Windows.Forms.BorderStyle)
            If Value = System.Windows.Forms.BorderStyle.FixedSingle Then
                ' A 1-pixel padding leaves a strip of pBorder around the grids, so the panel's
                ' BackColor (set by BorderColor) shows as the border line.
                Me.pBorder.Padding = New Padding(1)
            Else
                ' With no padding the grids cover the panel completely and BorderColor has no
                ' visible effect.
                Me.pBorder.Padding = New Padding(0)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the padding between the cell borders and its contents.
    ''' However the updating of the size, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    ''' <value>Value in pixels, (should be > -1), 
    ''' <code>G.CellSpacing = 5</code></value>
    Public Property CellSpacing As Integer
        Get
            Try
                ' Only Top is read, so after CellSpacingH and CellSpacingV set different values
                ' this returns the vertical one.
                Return Me.dgvMain.DefaultCellStyle.Padding.Top
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                ' -1 marks a failed read, since a padding is never negative.
                Return -1
            End Try
        End Get
        Set(Value As Integer)
            Try
                'CellStyle are global to a DataGridView (Main and Footer) so change only once the Main Grid Style
                Me.dgvMain.DefaultCellStyle.Padding = New Padding(Value, Value, Value, Value)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets horizontal (left and right) padding between the cell borders and its contents.
    ''' However the updating of the size, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    ''' <example><code>G.CellSpacingH = 5</code></example>
    Public Property CellSpacingH As Integer
        Get
            Try
                Return Me.dgvMain.DefaultCellStyle.Padding.Left
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return -1
            End Try
        End Get
        Set(Value As Integer)
            Try
                'CellStyle are global to a DataGridView (Main and Footer) so change only once the Main Grid Style
                Me.dgvMain.DefaultCellStyle.Padding = New Padding(Value, Me.dgvMain.DefaultCellStyle.Padding.Top, Value, Me.dgvMain.DefaultCellStyle.Padding.Bottom)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets vertical (Top and Bottom) padding between the cell borders and its contents.
    ''' However the updating of the size, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    ''' <example><code>G.CellSpacingV = 5</code></example>
    Public Property CellSpacingV As Integer
        Get
            Try
                Return Me.dgvMain.DefaultCellStyle.Padding.Top
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return -1
            End Try
        End Get
        Set(Value As Integer)
            Try
                'CellStyle are global to a DataGridView (Main and Footer) so change only once the Main Grid Style
                Me.dgvMain.DefaultCellStyle.Padding = New Padding(Me.dgvMain.DefaultCellStyle.Padding.Left, Value, Me.dgvMain.DefaultCellStyle.Padding.Right, Value)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Adds or removes the "STP_Selected" checkbox column used to select rows (only in List mode).
    ''' However the updating of the control, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    Public Property CheckBoxes As Boolean
        Get
            Return Me.m_checkBoxes
        End Get
        Set(Value As Boolean)
            'Multiselect only in LIST mode
            If Me.m_dataMode = Mode.List Then
                ' Only List mode keeps the requested value.
                Me.m_checkBoxes = Value
            Else
                ' In the other modes a True value is dropped without an error, and an existing
                ' "STP_Selected" column is removed below.
                Me.m_checkBoxes = False
            End If
            'Add a column "STP_Selected" if CheckBoxes were added - else remove it
            If Me.m_checkBoxes Then
                ' Guarded so that the repeated "CheckBoxes = CheckBoxes" assignments in DataMode
                ' and DataTable never add the column twice.
                If Me.Columns("STP_Selected") Is Nothing Then
                    ' The width is 25 pixels expressed in twips; at 96 DPI, with 1440 twips per
                    ' inch, that is 375 twips.
                    Me.ColumnAdd("STP_Selected", "", GlobalFunctions.PixelToTwips(25, Me), DataGridViewControlColumn.ALIGNMENT.DEFAULT, True, DataGridViewControlColumn.TYPE.CHECKBOX, DataGridViewControlColumn.ALIGNMENT.DEFAULT, -1, DataGridViewControlColumn.SORT_TYPE.TEXT, 0)
                End If
            Else
                If Me.Columns("STP_Selected") IsNot Nothing Then
                    ' ColumnRemove is called with Index + 1; keep this offset in step with the
                    ' 1-based numbering that Columns(n) uses.
                    Me.ColumnRemove(Me.Columns("STP_Selected").Index + 1)
                End If
            End If
        End Set
    End Property
    ''' <summary>Set the style (radio buttons or checkboxes) used to select rows</summary>
    Public Property CheckBoxStyle As CHECKBOX
        Get
            Return Me.m_checkBoxStyle
        End Get
        Set(Value As CHECKBOX)
            Me.m_checkBoxStyle = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the number of columns displayed in the Grid.
    ''' However the updating of the grid, will not occur immediately (wait for the next form ResumeLayout or Update)
    ''' </summary>
    ''' <value>Numeric Value, should be > -1</value>
    Public Property Cols As Integer
        Get
            Try
                Return Me.dgvMain.ColumnCount
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return -1
            End Try
        End Get
        Set(Value As Integer)
            Try
                ' Lower values drop columns from the end of dgvMain, higher ones add columns;
                ' DataGridView refuses this while a DataSource is bound or for a negative value,
                ' and the error is only logged. m_columns is not changed here.
                Me.dgvMain.ColumnCount = Value
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Specifies the background color for column headers.
    ''' However the updating of the color, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    ''' <value>Value as stored in the database, VBA style using the "&H00FFFFFF&" format
    ''' <code>G.ColumnHeaderBackColor = &H00FFFFFF&</code></value>
    Public Property ColumnHeaderBackColor As Integer
        Get
            Try
                Return ColorTranslator.ToOle(Me.dgvMain.ColumnHeadersDefaultCellStyle.BackColor)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return ColorTranslator.ToOle(Color.White)
            End Try
        End Get
        Set(Value As Integer)
            Try
                'Column Header backcolor stored in the db using long value
                Me.dgvMain.ColumnHeadersDefaultCellStyle.BackColor = ColorTranslator.FromOle(Value)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets the Font of column headers. You should use "Set objFont = G.ColumnHeaderFont"
    ''' </summary>
    ''' <remarks>You can not set this readonly property, see G.ColumnHeaderFont.Copy(...)</remarks>
    Public ReadOnly Property ColumnHeaderFont As DataGridViewControlFont
        Get
            Try
                Return Me.m_columnHeaderFont
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Specifies the ForeColor of column headers.
    ''' However the updating of the color, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    ''' <value>Value as stored in the database, VBA style using the "&H00FFFFFF&" format
    ''' <code>G.ColumnHeaderForeColor = &H00FFFFFF&</code></value>
    Public Property ColumnHeaderForeColor As Integer
        Get
            Try
                'Column Header ForeColor stored in the db using long value
                Return ColorTranslator.ToOle(Me.dgvMain.ColumnHeadersDefaultCellStyle.ForeColor)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return ColorTranslator.ToOle(Color.Black)
            End Try
        End Get
        Set(Value As Integer)
            Try
                'ForeColor stored in the db using long value
                Me.dgvMain.ColumnHeadersDefaultCellStyle.ForeColor = ColorTranslator.FromOle(Value)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the height of the column header row. 
    ''' However the updating of the height, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    ''' <value>Height in pixels</value>
    Public Property ColumnHeaderHeight As Integer
        Get
            Try
                Return Me.dgvMain.ColumnHeadersHeight
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return -1
            End Try
        End Get
        Set(Value As Integer)
            Try
                ' DataGridView accepts 4 to 32768 here; other values throw and are only logged.
                Me.dgvMain.ColumnHeadersHeight = Value
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Specifies whether or not to display a column header row.
    ''' However the updating of this property, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    ''' <value>True or False</value>
    Public Property ColumnHeadersVisible As Boolean
        Get
            Try
                Return Me.dgvMain.ColumnHeadersVisible
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return True
            End Try
        End Get
        Set(Value As Boolean)
            Try
                Me.dgvMain.ColumnHeadersVisible = Value
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the height of the column header row. You should use "G.ColumnHeaderHeight"
    ''' However the updating of the height, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    ''' <value>Height in pixels</value>
    Public Property ColumnHeight As Integer
        Get
            ' Same value as ColumnHeaderHeight, but without a Try: a failure here reaches the
            ' caller.
            Return Me.dgvMain.ColumnHeadersHeight
        End Get
        Set(Value As Integer)
            Me.dgvMain.ColumnHeadersHeight = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets a specific column of the grid by his index or his key
    ''' </summary>
    ''' <param name="index">Numeric index (1 based) or String Key</param>
    ''' <value>All columns as an array when no index is given, otherwise the column found or Nothing</value>
    ''' <example><code>G.Columns("CITY").Width = 100
    '''     Debug.Print G.Columns("CITY").Index
    '''     G.Columns(2).Visible = Not G.Columns(2).Visible</code></example>
    Public ReadOnly Property Columns(Optional index As Object = Nothing) As Object
        Get
            Try
                ' With no argument, ToArray returns a new array: adding or removing items in it
                ' leaves m_columns unchanged, though the column objects themselves are shared.
                If index Is Nothing Then Return Me.m_columns.ToArray
                'Column Key, return null if not found in m_columns
                If index.GetType Is GetType(String) Then Return Me.m_columns.Find(Function(col) col.Key = index)
                'Column Index, do not check that value exists but return null if not -VB starts from 0, VBA starts from 1
                Return Me.m_columns(index - 1)
            Catch ex As Exception
                Me.m_logger.Error(ex)
                Return Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Sets whether the grid may create a copy of itself
    ''' </summary>
    ''' <value>True/False</value>
    Public Property CreateClone As Boolean
        Get
            Return Me.m_createClone
        End Get
        Set(Value As Boolean)
            Me.m_createClone = Value
        End Set
    End Property
    ''' <summary>
    ''' Specifies the data accessing mode of the Datagridview
    ''' </summary>
    ''' <value>0=Recordset-DAO, 1=DataTable-MSForms-FMS, 2=List-Strings</value>
    Public Property DataMode As Mode
        Get
            Return Me.m_dataMode
        End Get
        Set(Value As Mode)
            ' The mode is stored first because the CheckBoxes setter below reads m_dataMode.
            Me.m_dataMode = Value
            'Empty underlying data properties (not the columns and its properties)
            Me.Recordset = Nothing
            ' Clearing the field makes the next DataTable read build a fresh table with an
            ' "STP_Key" column.
            Me.m_dataTable = Nothing
            'Allow/forbid ListSelect property
            Me.CheckBoxes = Me.CheckBoxes
        End Set
    End Property

    ''' <summary>Gets or sets the DataTable used to populate the grid</summary>
    ''' <value>DataTable object, created with a "STP_Key" column when empty</value>
    Public Property DataTable As DataTable
        Get
            Try
                If Me.m_dataTable Is Nothing Then
                    ' Created on first read, so after this the getter returns a table even when
                    ' the caller never assigned one.
                    Me.m_dataTable = New DataTable
                    'Add column STP_Key only if it isn't already present
                    If Not Me.m_dataTable.Columns.Contains("STP_Key") Then Me.m_dataTable.Columns.Add("STP_Key")
                    'Datatable did not contains "STP_Selected" column: Should then add a column"STP_Selected" if CheckBoxes were added - else remove it
                    Me.CheckBoxes = Me.CheckBoxes
                End If
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
            Return Me.m_dataTable
        End Get
        Set(Value As DataTable)
            ' The assigned table is stored as given: no "STP_Key" column is added, and assigning
            ' Nothing makes the next read create a new one.
            Me.m_dataTable = Value
        End Set
    End Property
    ''' <summary>
    ''' Initial font used in the grid.
    ''' </summary>
    ''' <value>vba standard font object</value>
    Public Property Font As Object
        Get
            Return Me.m_font
        End Get
        Set(Value As Object)
            'Replace the font used in the control
            Me.FontBase = Value
        End Set
    End Property

    ''' <summary>
    ''' Font is redeclared As Object, which hides the inherited Font; FontBase gives access to the
    ''' base control's font.
    ''' </summary>
    Public Property FontBase As System.Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            MyBase.Font = value
        End Set
    End Property
    ''' <summary>
    ''' Initial font name used in the grid
    ''' </summary>
    ''' <value>Font Name</value>
    Public Property FontName As String
        Get
            ' m_font must be assigned before this is used; there is no Try, so an error reaches
            ' the caller.
            Return Me.m_font.Name
        End Get
        Set(Value As String)
            Me.m_font.Name = Value
        End Set
    End Property
    ''' <summary>
    ''' Initial font size used in the grid
    ''' </summary>
    ''' <value>Numeric Value in Points</value>
    ''' <example><code>G.FontSize = 10.5</code></example>
    Public Property FontSize As Single
        Get
            Return Me.m_font.Size
        End Get
        Set(Value As Single)
            ' Same precondition on m_font as FontName.
            Me.m_font.Size = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the current text display color of the cells for all rows.
    ''' However the updating of the color, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    ''' <value>Long Value in an hexadecimal format</value>
    ''' <example><code>G.ForeColor = &H00FF0000</code></example>
    Public Property ForeColor As Integer
        Get
            Try
                Return ColorTranslator.ToOle(Me.dgvMain.ForeColor)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return ColorTranslator.ToOle(Color.Black)
            End Try
        End Get
        Set(Value As Integer)
            Try
                Me.dgvMain.ForeColor = ColorTranslator.FromOle(Value)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Specifies the background color for footer.
    ''' However the updating of the color, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    ''' <value>Value as stored in the database, VBA style using the "&H00FFFFFF&" format
    ''' <code>G.FooterBackColor = &H00FFFFFF&</code></value>
    Public Property FooterBackColor As Integer
        Get
            Try
                ' The footer grid shows its row in its column header, which is why footer colors
                ' go to ColumnHeadersDefaultCellStyle and FooterHeight uses ColumnHeadersHeight.
                Return ColorTranslator.ToOle(Me.dgvFooter.ColumnHeadersDefaultCellStyle.BackColor)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return ColorTranslator.ToOle(Color.White)
            End Try
        End Get
        Set(Value As Integer)
            Try
                'Footer backcolor stored in the db using long value
                Me.dgvFooter.ColumnHeadersDefaultCellStyle.BackColor = ColorTranslator.FromOle(Value)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets the Font of footer. You should use "Set objFont = G.FooterFont"
    ''' </summary>
    ''' <remarks>You can not set name, size, ... this readonly property, see G.FooterFont.Copy(...)</remarks>
    Public ReadOnly Property FooterFont As DataGridViewControlFont
        Get
            Try
                Return Me.m_footerFont
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Specifies the ForeColor of footer.
    ''' However the updating of the color, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    ''' <value>Value as stored in the database, VBA style using the "&H00FFFFFF&" format
    ''' <code>G.FooterForeColor = &H00FFFFFF&</code></value>
    Public Property FooterForeColor As Integer
        Get
            Try
                'footer ForeColor stored in the db using long value
                Return ColorTranslator.ToOle(Me.dgvFooter.ColumnHeadersDefaultCellStyle.ForeColor)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return ColorTranslator.ToOle(Color.Black)
            End Try
        End Get
        Set(Value As Integer)
            Try
                'footer ForeColor stored in the db using long value
                Me.dgvFooter.ColumnHeadersDefaultCellStyle.ForeColor = ColorTranslator.FromOle(Value)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the height of the footer. 
    ''' However the updating of the height, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    ''' <value>Height in Pixels (!!!)</value>
    Public Property FooterHeight As Integer
        Get
            Return Me.dgvFooter.ColumnHeadersHeight
        End Get
        Set(Value As Integer)
            'Set the footer height and grow or shrink the footer grid by the same amount
            Try
                Dim heightChange As Integer = 0
                'Calculate the difference in height then set the new Footer height
                heightChange = Value - Me.dgvFooter.ColumnHeadersHeight
                Me.dgvFooter.ColumnHeadersHeight = Value
                Me.dgvFooter.Height += heightChange
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Specifies whether or not to display a footer row.
    ''' </summary>
    ''' <value>True/False or VBTrue/VBFalse</value>
    Public Property FooterVisible As Boolean
        Get
            Return Me.dgvFooter.Visible
        End Get
        Set(Value As Boolean)
            Me.dgvFooter.Visible = Value
            If Value Then
                ' The Contains guard avoids adding the footer twice; it always goes back to column
                ' 0, row 1 of the layout.
                If Not Me.tlpDataGridViews.Controls.Contains(Me.dgvFooter) Then
                    Me.tlpDataGridViews.Controls.Add(Me.dgvFooter, 0, 1)
                End If
            Else
                If Me.tlpDataGridViews.Controls.Contains(Me.dgvFooter) Then
                    ' The footer is removed from the table layout, not only hidden, so row 1 of
                    ' tlpDataGridViews no longer holds it.
                    Me.tlpDataGridViews.Controls.Remove(Me.dgvFooter)
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Specifies the color of the grid lines - when called CellBorderStyle must be Single or SignleHorizontal
    ''' However the updating of whether the gridlines are visible, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    Public Property GridColor As Integer
        Get
            Try
                Return ColorTranslator.ToOle(Me.dgvMain.GridColor)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return ColorTranslator.ToOle(SystemColors.ControlDark)
            End Try
        End Get
        Set(Value As Integer)
            Try
                Me.dgvMain.GridColor = ColorTranslator.FromOle(Value)
                ' The footer copies the already converted color so both grids always hold the same
                ' value.
                Me.dgvFooter.GridColor = Me.dgvMain.GridColor
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value indicating which grid lines are displayed.
    ''' However the updating of whether the gridlines are visible, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    ''' <remarks>Orders from most complex to most simple: Both, Horizontal, Vertical, None</remarks>
    Public Property GridLines As GRID
        Get
            Try
                ' Styles without a GRID equivalent, such as Single, Raised or Sunken, all read
                ' back as BOTH.
                Select Case Me.dgvMain.CellBorderStyle
                    Case DataGridViewCellBorderStyle.None
                        Return GRID.NONE
                    Case DataGridViewCellBorderStyle.SingleHorizontal
                        Return GRID.HLINE
                    Case DataGridViewCellBorderStyle.SingleVertical
                        Return GRID.VLINE
                    Case Else
                        Return GRID.BOTH
                End Select
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return GRID.BOTH
            End Try
        End Get
        Set(Value As GRID)
            Try
                Select Case Value
                    Case GRID.NONE
                        Me.dgvMain.CellBorderStyle = DataGridViewCellBorderStyle.None
                    Case GRID.HLINE
                        Me.dgvMain.CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal
                    Case GRID.VLINE
                        Me.dgvMain.CellBorderStyle = DataGridViewCellBorderStyle.SingleVertical
                    ' Any other GRID value gives single lines in both directions; the footer then
                    ' copies the result.
                    Case Else
                        Me.dgvMain.CellBorderStyle = DataGridViewCellBorderStyle.Single
                End Select
                Me.dgvFooter.CellBorderStyle = Me.dgvMain.CellBorderStyle
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value that specifies when to display gridline between columns.
    ''' However the updating of whether the gridlines are visible, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    ''' <value>True/False</value>
    Public Property GridLinesShowAlways As Boolean
        Get
            Return Me.dgvMain.GridLinesShowAlways
        End Get
        Set(Value As Boolean)
            Me.dgvMain.GridLinesShowAlways = Value
            Me.dgvFooter.GridLinesShowAlways = Me.dgvMain.GridLinesShowAlways
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the vertical size of the Grid. 
    ''' However the updating of this property, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    ''' <value>Numeric value, should be > -1</value>
    ''' <remarks>When called from VBA value must be in Twips</remarks>
    Public Overloads Property Height As Integer
        Get
            ' The base height is in pixels and is returned in twips; at 96 DPI, 200 pixels are
            ' 3000 twips.
            Return GlobalFunctions.PixelToTwips(MyBase.Height, Me)
        End Get
        Set(Value As Integer)
            ' Position and width are taken from the current bounds, so only the height changes in
            ' this call.
            Me.UpdateBounds(Me.Left, Me.Top, MyBase.Width, GlobalFunctions.TwipsToPixel(Value, Me))

            ' With BoundsSpecified.Size the 0, 0 position is ignored and only width and height are
            ' applied.
            Me.SetBounds(0, 0, MyBase.Width + 1, GlobalFunctions.TwipsToPixel(Value, Me) + 1, BoundsSpecified.Size)
        End Set
    End Property
    ''' <summary>
    ''' Specifies the background color for a highlighted cell.
    ''' However the updating of the color, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    ''' <value>Value as stored in the database, VBA style using the "&H00FFFFFF&" format
    ''' <code>G.HighlightBackColor = &H00FFFFFF&</code></value>
    Public Property HighlightBackColor As Integer
        Get
            Try
                'Highlight Background/ForeColor color stored in the db using long value
                Return ColorTranslator.ToOle(Me.dgvMain.DefaultCellStyle.SelectionBackColor)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return ColorTranslator.ToOle(SystemColors.Highlight)
            End Try
        End Get
        Set(Value As Integer)
            Try
                ' Set on the main grid's DefaultCellStyle only; column or cell styles with their
                ' own selection colors take precedence.
                Me.dgvMain.DefaultCellStyle.SelectionBackColor = ColorTranslator.FromOle(Value)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Specifies the text display color for a highlighted cell.
    ''' However the updating of the color, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    ''' <value>Value as stored in the database, VBA style using the "&H00FFFFFF&" format
    ''' <code>G.HighlightForeColor = &H00FFFFFF&</code></value>
    Public Property HighlightForeColor As Integer
        Get
            Try
                'Highlight Background/ForeColor color stored in the db using long value
                Return ColorTranslator.ToOle(Me.dgvMain.DefaultCellStyle.SelectionForeColor)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return ColorTranslator.ToOle(SystemColors.HighlightText)
            End Try
        End Get
        Set(Value As Integer)
            Try
                Me.dgvMain.DefaultCellStyle.SelectionForeColor = ColorTranslator.FromOle(Value)
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the horizontal scrolling offset of the grid.
    ''' However the updating of this property, may not occur immediately if the control is too busy or if "Main.SuspendLayout" is called, wait for the next "ResumeLayout" and a "Form.Update"
    ''' </summary>
    ''' <value>Numeric value, should be > -1</value>
    Public Property HScrollPos As Integer
        Get
            Try
                Return Me.dgvMain.HorizontalScrollingOffset
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return -1
            End Try
        End Get
        Set(Value As Integer)
            Try
                ' A negative offset throws and is only logged.
                Me.dgvMain.HorizontalScrollingOffset = Value
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets the window handle to the grid.
    ''' </summary>
    ''' <value>Handle to the grid</value>
    Public ReadOnly Property HWndGrid As IntPtr
        Get
            Try
                ' Reading Handle creates the grid's window if it does not exist yet; IntPtr.Zero
                ' is returned when that fails.
                Return Me.dgvMain.Handle
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return IntPtr.Zero
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Gets the icons.
    ''' </summary>
    ''' <value>DataGridViewControlIcons type</value>
    Public ReadOnly Property Icons As DataGridViewControlIcons
        Get
            Return Me.m_icons
        End Get
    End Property

    Public Property IsSelected(index As Integer) As Boolean
        Get
            Try
                ' Rows are numbered from 1 as in VBA, so IsSelected(1) is the first row; an index
                ' out of range returns False.
                Return Me.dgvMain.Rows(index - 1).Selected
            Catch ex As Exception
                Me.m_logger.[Error](ex)
                Return False
            End Try
        End Get
        Set(Value As Boolean)
            Try
                ' An out-of-range index is logged and no row changes.
                Me.dgvMain.Rows(index - 1).Selected = Value
            Catch ex As Exception
                Me.m_logger.[Error](ex)
            End Try
        End Set
    End Property

#End Region

End Class
