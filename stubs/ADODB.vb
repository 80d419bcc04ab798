' Stand-in, not the real library: the few members of the ADO library (ADODB) that the grid
' control calls, working over a DataTable that the host hands to the constructor. The enums hold
' the library's published values. The shared cursor code is in TableRecordset.vb.

Namespace ADODB

    Public Enum CursorLocationEnum
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum DataTypeEnum
        adSmallInt = 2
        adInteger = 3
        adSingle = 4
        adDouble = 5
        adCurrency = 6
        adDate = 7
        adBoolean = 11
        adDecimal = 14
        adTinyInt = 16
        adUnsignedTinyInt = 17
        adUnsignedInt = 19
        adBigInt = 20
        adUnsignedBigInt = 21
        adNumeric = 131
        adVarNumeric = 139
        adVarWChar = 202
    End Enum

    Public Class Recordset
        Inherits RecordsetStubs.TableRecordset

        Public Sub New(ByVal table As DataTable)
            MyBase.New(table, String.Empty)
        End Sub

        Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer

        ''' <summary>The current record, counted from 1.</summary>
        Public Property AbsolutePosition As Integer
            Get
                Return Index + 1
            End Get
            Set(ByVal value As Integer)
                Index = value - 1
            End Set
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return m_index >= m_view.Count
            End Get
        End Property

        ''' <summary>Applied at once, e.g. "[NAME] ASC, [CITY] DESC".</summary>
        Public Property Sort As String
            Get
                Return m_view.Sort
            End Get
            Set(ByVal value As String)
                m_view.Sort = value
            End Set
        End Property

        ''' <summary>A second cursor over the same records.</summary>
        Public Function Clone() As Recordset
            Dim copy As New Recordset(m_table)
            copy.CursorLocation = CursorLocation
            copy.Sort = Sort
            Return copy
        End Function

        ''' <summary>Saves the record begun by AddNew, which stays the current record.</summary>
        Public Sub Update()
            Dim added As DataRow = CommitNew()
            If added IsNot Nothing Then m_index = IndexOf(added)
        End Sub

        ''' <summary>Searches from the current record on; with no match the cursor is at EOF.</summary>
        Public Sub Find(ByVal criteria As String)
            Dim found As Integer = FindFrom(m_index, criteria)
            m_index = If(found = -1, m_view.Count, found)
        End Sub

        Friend Overrides Function TypeCode(ByVal type As Type) As Integer
            Select Case type
                Case GetType(Boolean)
                    Return DataTypeEnum.adBoolean
                Case GetType(Byte)
                    Return DataTypeEnum.adUnsignedTinyInt
                Case GetType(Short)
                    Return DataTypeEnum.adSmallInt
                Case GetType(Integer)
                    Return DataTypeEnum.adInteger
                Case GetType(Long)
                    Return DataTypeEnum.adBigInt
                Case GetType(Single)
                    Return DataTypeEnum.adSingle
                Case GetType(Double)
                    Return DataTypeEnum.adDouble
                Case GetType(Decimal)
                    Return DataTypeEnum.adCurrency
                Case GetType(Date)
                    Return DataTypeEnum.adDate
                Case Else
                    Return DataTypeEnum.adVarWChar
            End Select
        End Function

    End Class

End Namespace
