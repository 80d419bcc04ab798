Option Explicit On
Option Strict On

Imports DranoNia.Logging
Imports ADODB

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<ComClass(DataGridViewControl.CLASSID, DataGridViewControl.INTERFACEID, DataGridViewControl.EVENTSID)> _
Partial Public Class DataGridViewControl
    Inherits System.Windows.Forms.UserControl

#Region "COM GUIDs"

    ' These  GUIDs provide the COM identity for this class 
    ' and its Default interfaces. 
    ' If you change them, existing clients will no longer be able to 
    ' access the class.
    Public Const CLASSID As String = "4D4CC3E9-2BE3-29A9-97AF-4B8CDC30C466"
    Public Const INTERFACEID As String = "DB12FC57-EEC5-4348-A3B5-B28E41B74521"
    Public Const EVENTSID As String = "7868948F-E7B0-4B76-A4F2-60C2E8CD393B"

#End Region ' COM GUIDs

#Region "Constants"

    Public Const CONTROLNAME As String = "DranoNia DataGridViewControl"
    Public Const DATATABLENAME As String = "Data"

#End Region

#Region "Events"

    ''' <summary>
    ''' These events make up the COM source interface identified by EVENTSID. Renaming one or
    ''' changing its parameters breaks COM hosts that already handle it.
    ''' </summary>
    Public Event AfterAddNew As AfterAddNewEventHandler
    Public Event AfterCellClick As AfterCellClickEventHandler
    ''' <summary>
    ''' Row and Col are ByRef, so a handler can change them and the raiser reads the new values
    ''' back.
    ''' </summary>
    Public Event AfterCellEdit As AfterCellEditEventHandler
    Public Event AfterColumnDragDrop As AfterColumnDragDropEventHandler
    Public Event AfterDelete As AfterDeleteEventHandler
    Public Event AfterSort As AfterSortEventHandler
    Public Event AfterUpdate As AfterUpdateEventHandler
    ''' <summary>
    ''' Cancel is ByRef, so a value a handler assigns to it is written back into the raiser's
    ''' variable.
    ''' </summary>
    Public Event BeforeDelete As BeforeDeleteEventHandler
    Public Event CancelAddNew As CancelAddNewEventHandler
    Public Event CellClick As CellClickEventHandler
    Public Event CellDblClick As CellDblClickEventHandler
    ''' <summary>
    ''' Click, KeyDown, KeyUp, MouseMove and Scroll hide the UserControl events of the same name.
    ''' Code that holds this control as a Control subscribes to the inherited event, not to these.
    ''' </summary>
    Public Event Click As ClickEventHandler
    Public Event ColumnClick As ColumnClickEventHandler
    Public Event ColumnDblClick As ColumnDblClickEventHandler
    Public Event ColumnResized As ColumnResizedEventHandler
    Public Event DblClick As DblClickEventHandler
    ''' <summary>
    ''' Raised with the current row and the total row count; setting Cancel to True passes the value
    ''' back to the raiser through the ByRef parameter.
    ''' </summary>
    Public Event DeleteProgress As DeleteProgressEventHandler
    Public Event ErrorAddNew As ErrorAddNewEventHandler
    Public Event ErrorCopyRow As ErrorCopyRowEventHandler
    Public Event ErrorDelete As ErrorDeleteEventHandler
    Public Event ErrorEdit As ErrorEditEventHandler
    Public Event ErrorSort As ErrorSortEventHandler
    Public Event ErrorUpdate As ErrorUpdateEventHandler
    ''' <summary>
    ''' The key code comes as an Integer and the modifiers as three Booleans, not as KeyEventArgs;
    ''' KeyUp uses the same shape.
    ''' </summary>
    Public Event KeyDown As KeyDownEventHandler
    Public Event KeyUp As KeyUpEventHandler
    ''' <summary>
    ''' Unlike the inherited MouseMove, this passes the VBA button and shift masks and the X and
    ''' Y coordinates, not MouseEventArgs.
    ''' </summary>
    Public Event MouseMove As MouseMoveEventHandler
    ''' <summary>
    ''' Every parameter is ByRef. Data wraps the dropped DataObject, and the host reads it through
    ''' GetData with a format name.
    ''' </summary>
    Public Event OLEDragDrop As OLEDragDropEventHandler
    Public Event OnCheckBoxChange As OnCheckBoxChangeEventHandler
    ''' <summary>
    ''' ToolTip is ByRef, so a handler can hand back the tooltip text for the cell under the
    ''' pointer.
    ''' </summary>
    Public Event OnMouseMove As OnMouseMoveEventHandler
    ''' <summary>
    ''' dgvMain_Scroll raises this with ScrollBar 1 and a 1-based row: when the first shown row
    ''' index is 9, Row is 10. Desc is 0 when the bar value grew and 1 otherwise.
    ''' </summary>
    Public Event OnScrollBarMove As OnScrollBarMoveEventHandler
    Public Event RowChange As RowChangeEventHandler
    ''' <summary>
    ''' Item is ByRef, so a handler may replace the row object the raiser passed in.
    ''' </summary>
    Public Event RowLoaded As RowLoadedEventHandler
    ''' <summary>
    ''' dgvMain_Scroll raises this only while m_blockEvents is False, so code that sets that flag
    ''' scrolls silently.
    ''' </summary>
    Public Event Scroll As ScrollEventHandler
    Public Event StartAddNew As StartAddNewEventHandler
    Public Event StartColumnSizing As StartColumnSizingEventHandler

#End Region

#Region "Variables"

    Private m_columnHeaderFont As DataGridViewControlFont
    Private m_dataTable As DataTable
    Private m_eventLock As Object
    Private m_footerFont As DataGridViewControlFont
    Private m_font As DataGridViewControlFont
    ''' <summary>
    ''' Held as Object, so calls on it bind late. OnHandleDestroyed closes it, releases the COM
    ''' reference and sets the field to Nothing.
    ''' </summary>
    Private m_recordset As Object

    Private m_selectedItem As DataGridViewControlRow

#End Region

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Dispose run even if disposing the components throws.
        Try
            ' When disposing is False, the call comes from finalization, so the managed components
            ' are left alone and only the base cleanup runs.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.tlpDataGridViews = New System.Windows.Forms.TableLayoutPanel()
        Me.pScrollPanel = New System.Windows.Forms.Panel()
        Me.pBorder = New System.Windows.Forms.Panel()
        Me.ehVerticalScrollbar = New System.Windows.Forms.Integration.ElementHost()
        Me.sbVertical = New WPFScrollbar()
        Me.dgvFooter = New DataGridViewEx()
        Me.dgvMain = New DataGridViewEx()
        Me.ehHorizontalScrollbar = New System.Windows.Forms.Integration.ElementHost()
        Me.sbHorizontal = New WPFScrollbar()
        Me.tlpMain.SuspendLayout()
        Me.tlpDataGridViews.SuspendLayout()
        Me.pBorder.SuspendLayout()
        CType(Me.dgvFooter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tlpMain
        '
        Me.tlpMain.AutoSize = True
        Me.tlpMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpMain.BackColor = System.Drawing.Color.Transparent
        Me.tlpMain.ColumnCount = 2
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpMain.Controls.Add(Me.ehVerticalScrollbar, 1, 0)
        Me.tlpMain.Controls.Add(Me.tlpDataGridViews, 0, 0)
        Me.tlpMain.Controls.Add(Me.pScrollPanel, 1, 1)
        Me.tlpMain.Controls.Add(Me.ehHorizontalScrollbar, 0, 1)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(1, 1)
        Me.tlpMain.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.RowCount = 2
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpMain.Size = New System.Drawing.Size(400, 275)
        Me.tlpMain.TabIndex = 2
        '
        'tlpDataGridViews
        '
        Me.tlpDataGridViews.AutoSize = True
        Me.tlpDataGridViews.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpDataGridViews.ColumnCount = 1
        Me.tlpDataGridViews.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpDataGridViews.Controls.Add(Me.dgvFooter, 0, 1)
        Me.tlpDataGridViews.Controls.Add(Me.dgvMain, 0, 0)
        Me.tlpDataGridViews.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpDataGridViews.Location = New System.Drawing.Point(0, 0)
        Me.tlpDataGridViews.Margin = New System.Windows.Forms.Padding(0)
        Me.tlpDataGridViews.Name = "tlpDataGridViews"
        Me.tlpDataGridViews.RowCount = 2
        Me.tlpDataGridViews.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpDataGridViews.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpDataGridViews.Size = New System.Drawing.Size(200, 175)
        Me.tlpDataGridViews.TabIndex = 4
        '
        'pScrollPanel
        '
        Me.pScrollPanel.AutoSize = True
        Me.pScrollPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pScrollPanel.BackColor = System.Drawing.Color.White
        Me.pScrollPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pScrollPanel.Location = New System.Drawing.Point(200, 175)
        Me.pScrollPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.pScrollPanel.Name = "pScrollPanel"
        Me.pScrollPanel.Size = New System.Drawing.Size(200, 100)
        Me.pScrollPanel.TabIndex = 5
        '
        'pBorder
        '
        Me.pBorder.AutoSize = True
        Me.pBorder.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pBorder.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.pBorder.Controls.Add(Me.tlpMain)
        Me.pBorder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pBorder.Location = New System.Drawing.Point(0, 0)
        Me.pBorder.Margin = New System.Windows.Forms.Padding(0)
        Me.pBorder.Name = "pBorder"
        Me.pBorder.Padding = New System.Windows.Forms.Padding(1)
        Me.pBorder.Size = New System.Drawing.Size(402, 277)
        Me.pBorder.TabIndex = 3
        '
        'ehVerticalScrollbar
        '
        Me.ehVerticalScrollbar.AutoSize = True
        Me.ehVerticalScrollbar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ehVerticalScrollbar.Location = New System.Drawing.Point(200, 0)
        Me.ehVerticalScrollbar.Margin = New System.Windows.Forms.Padding(0)
        Me.ehVerticalScrollbar.Name = "ehVerticalScrollbar"
        Me.ehVerticalScrollbar.Size = New System.Drawing.Size(200, 175)
        Me.ehVerticalScrollbar.TabIndex = 3
        Me.ehVerticalScrollbar.Text = "ElementHost1"
        Me.ehVerticalScrollbar.Child = Me.sbVertical
        '
        'dgvFooter
        '
        Me.dgvFooter.AllowUserToAddRows = False
        Me.dgvFooter.AllowUserToDeleteRows = False
        Me.dgvFooter.AllowUserToResizeColumns = False
        Me.dgvFooter.AllowUserToResizeRows = False
        Me.dgvFooter.BackgroundColor = System.Drawing.Color.White
        Me.dgvFooter.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvFooter.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvFooter.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.dgvFooter.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvFooter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvFooter.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgvFooter.EnableHeadersVisualStyles = False
        Me.dgvFooter.GridLinesShowAlways = False
        Me.dgvFooter.IsFooter = False
        Me.dgvFooter.Location = New System.Drawing.Point(0, 152)
        Me.dgvFooter.Margin = New System.Windows.Forms.Padding(0)
        Me.dgvFooter.MultiSelect = False
        Me.dgvFooter.Name = "dgvFooter"
        Me.dgvFooter.ReadOnly = True
        Me.dgvFooter.RowHeadersVisible = False
        Me.dgvFooter.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgvFooter.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.dgvFooter.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvFooter.ShowCellErrors = False
        Me.dgvFooter.ShowEditingIcon = False
        Me.dgvFooter.ShowRowErrors = False
        Me.dgvFooter.Size = New System.Drawing.Size(200, 23)
        Me.dgvFooter.TabIndex = 5
        '
        'dgvMain
        '
        Me.dgvMain.AllowDrop = True
        Me.dgvMain.AllowUserToAddRows = False
        Me.dgvMain.AllowUserToDeleteRows = True
        Me.dgvMain.AllowUserToOrderColumns = True
        Me.dgvMain.AllowUserToResizeColumns = True
        Me.dgvMain.AllowUserToResizeRows = False
        DataGridViewCellStyle7.BackColor = System.Drawing.Color.White
        Me.dgvMain.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle7
        Me.dgvMain.BackgroundColor = System.Drawing.Color.White
        Me.dgvMain.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvMain.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvMain.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvMain.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvMain.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgvMain.EnableHeadersVisualStyles = False
        Me.dgvMain.GridLinesShowAlways = False
        Me.dgvMain.IsFooter = False
        Me.dgvMain.Location = New System.Drawing.Point(0, 0)
        Me.dgvMain.Margin = New System.Windows.Forms.Padding(0)
        Me.dgvMain.Name = "dgvMain"
        Me.dgvMain.RowHeadersVisible = False
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.White
        Me.dgvMain.RowsDefaultCellStyle = DataGridViewCellStyle2
        Me.dgvMain.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.dgvMain.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvMain.Size = New System.Drawing.Size(200, 152)
        Me.dgvMain.TabIndex = 4
        Me.dgvMain.VirtualMode = True
        '
        'ehHorizontalScrollbar
        '
        Me.ehHorizontalScrollbar.AutoSize = True
        Me.ehHorizontalScrollbar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ehHorizontalScrollbar.Location = New System.Drawing.Point(0, 175)
        Me.ehHorizontalScrollbar.Margin = New System.Windows.Forms.Padding(0)
        Me.ehHorizontalScrollbar.Name = "ehHorizontalScrollbar"
        Me.ehHorizontalScrollbar.Size = New System.Drawing.Size(200, 100)
        Me.ehHorizontalScrollbar.TabIndex = 1
        Me.ehHorizontalScrollbar.Text = "ElementHost1"
        Me.ehHorizontalScrollbar.Child = Me.sbHorizontal
        '
        'DataGridViewControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.pBorder)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "DataGridViewControl"
        Me.Size = New System.Drawing.Size(402, 277)
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        Me.tlpDataGridViews.ResumeLayout(False)
        Me.pBorder.ResumeLayout(False)
        Me.pBorder.PerformLayout()
        CType(Me.dgvFooter, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' The grid layout is two by two: the grids are top left, the vertical scrollbar top right, the
    ''' horizontal scrollbar bottom left, and pScrollPanel fills the corner between the two bars.
    ''' </summary>
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    ''' <summary>
    ''' Hosts the WPF scrollbar sbHorizontal inside the Windows Forms layout, in the bottom-left
    ''' cell of tlpMain.
    ''' </summary>
    Friend WithEvents ehHorizontalScrollbar As System.Windows.Forms.Integration.ElementHost
    ''' <summary>
    ''' This is not declared WithEvents, so Handles clauses cannot bind to it, and its handlers must
    ''' be attached with AddHandler. The same applies to sbVertical.
    ''' </summary>
    Friend sbHorizontal As WPFScrollbar
    Friend WithEvents ehVerticalScrollbar As System.Windows.Forms.Integration.ElementHost
    ''' <summary>
    ''' VerticalScrollbar_Scroll turns its value into dgvMain's first shown row. dgvMain_Scroll
    ''' writes the grid's new value back into it, so the bar follows scrolling done in the grid
    ''' itself.
    ''' </summary>
    Friend sbVertical As WPFScrollbar
    Friend WithEvents tlpDataGridViews As System.Windows.Forms.TableLayoutPanel
    ''' <summary>
    ''' The designer gives this footer no scrollbars of its own. Its horizontal offset is copied
    ''' from dgvMain in dgvMain_Scroll and from the bar value in HorizontalScrollbar_Scroll.
    ''' </summary>
    Friend WithEvents dgvFooter As DataGridViewEx
    ''' <summary>
    ''' The grid runs in VirtualMode, so it requests cell values through events instead of storing
    ''' them itself.
    ''' </summary>
    Friend WithEvents dgvMain As DataGridViewEx
    Friend WithEvents pBorder As System.Windows.Forms.Panel
    Friend WithEvents pScrollPanel As System.Windows.Forms.Panel

End Class
