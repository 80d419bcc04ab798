' Stand-in, not the real library: the code that the ADODB and DAO recordset stand-ins (ADODB.vb,
' Dao.vb) share. It moves a cursor over a DataTable that the host hands in, and reads and writes
' its fields. No registry serves the two COM libraries that the grid control drives late-bound.

Namespace RecordsetStubs

    Public MustInherit Class TableRecordset

        Protected ReadOnly m_table As DataTable
        Protected m_view As DataView
        ''' <summary>The current record, counted from 0 in m_view; RecordCount after the last.</summary>
        Protected m_index As Integer = 0
        Private m_newRow As DataRow = Nothing

        Protected Sub New(ByVal table As DataTable, ByVal sort As String)
            m_table = table
            m_view = New DataView(table)
            m_view.Sort = sort
        End Sub

        Friend ReadOnly Property Table As DataTable
            Get
                Return m_table
            End Get
        End Property

        ''' <summary>The record being added, else the current one.</summary>
        Friend ReadOnly Property CurrentRow As DataRow
            Get
                If m_newRow IsNot Nothing Then Return m_newRow
                If m_index < 0 OrElse m_index >= m_view.Count Then Throw New InvalidOperationException("No current record.")
                Return m_view(m_index).Row
            End Get
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(Me)
            End Get
        End Property

        Public ReadOnly Property RecordCount As Integer
            Get
                Return m_view.Count
            End Get
        End Property

        ''' <summary>The current record counted from 0; a value past the records raises an error.</summary>
        Protected Property Index As Integer
            Get
                Return m_index
            End Get
            Set(ByVal value As Integer)
                If value < 0 OrElse value >= m_view.Count Then Throw New ArgumentOutOfRangeException("AbsolutePosition")
                m_index = value
            End Set
        End Property

        Public Sub Close()
            ' A closed recordset can't be used again.
            m_view = Nothing
        End Sub

        Public Sub MoveFirst()
            If m_view.Count = 0 Then Throw New InvalidOperationException("No current record.")
            m_index = 0
        End Sub

        Public Sub MoveLast()
            If m_view.Count = 0 Then Throw New InvalidOperationException("No current record.")
            m_index = m_view.Count - 1
        End Sub

        Public Sub AddNew()
            m_newRow = m_table.NewRow()
        End Sub

        ''' <summary>Adds the record begun by AddNew to the table and returns it; Nothing when none was begun.</summary>
        Protected Function CommitNew() As DataRow
            Dim added As DataRow = m_newRow
            If added IsNot Nothing Then
                m_table.Rows.Add(added)
                m_newRow = Nothing
            End If
            Return added
        End Function

        Public Sub CancelUpdate()
            If m_newRow IsNot Nothing Then
                m_newRow = Nothing
            Else
                CurrentRow.CancelEdit()
            End If
        End Sub

        Public Sub Delete()
            CurrentRow.Delete()
        End Sub

        Protected Function IndexOf(ByVal row As DataRow) As Integer
            For i As Integer = 0 To m_view.Count - 1
                If m_view(i).Row Is row Then Return i
            Next
            Return -1
        End Function

        ''' <summary>The first record from start on that matches criteria (DataTable expression syntax), or -1.</summary>
        Protected Function FindFrom(ByVal start As Integer, ByVal criteria As String) As Integer
            Dim matches As New HashSet(Of DataRow)(m_table.Select(criteria))
            For i As Integer = Math.Max(start, 0) To m_view.Count - 1
                If matches.Contains(m_view(i).Row) Then Return i
            Next
            Return -1
        End Function

        ''' <summary>The library's code for a column's data type.</summary>
        Friend MustOverride Function TypeCode(ByVal type As Type) As Integer

    End Class

    Public Class Fields

        Private ReadOnly m_recordset As TableRecordset

        Friend Sub New(ByVal recordset As TableRecordset)
            m_recordset = recordset
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_recordset.Table.Columns.Count
            End Get
        End Property

        ''' <summary>A field by its number, counted from 0, or by its name.</summary>
        Default Public ReadOnly Property Item(ByVal index As Object) As Field
            Get
                If TypeOf index Is String Then Return New Field(m_recordset, m_recordset.Table.Columns(CStr(index)))
                Return New Field(m_recordset, m_recordset.Table.Columns(CInt(index)))
            End Get
        End Property

    End Class

    Public Class Field

        Private ReadOnly m_recordset As TableRecordset
        Private ReadOnly m_column As DataColumn

        Friend Sub New(ByVal recordset As TableRecordset, ByVal column As DataColumn)
            m_recordset = recordset
            m_column = column
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_column.ColumnName
            End Get
        End Property

        Public ReadOnly Property Type As Integer
            Get
                Return m_recordset.TypeCode(m_column.DataType)
            End Get
        End Property

        ''' <summary>The field's value on the current record.</summary>
        Public Property Value As Object
            Get
                Return m_recordset.CurrentRow(m_column)
            End Get
            Set(ByVal value As Object)
                m_recordset.CurrentRow(m_column) = If(value, DBNull.Value)
            End Set
        End Property

    End Class

End Namespace
