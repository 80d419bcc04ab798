' Stand-in, not the real library: the few members of the DAO library
' (Microsoft.Office.Interop.Access.Dao) that the grid control calls, working over a DataTable that
' the host hands to the constructor. The enum holds the library's published values. The shared
' cursor code is in TableRecordset.vb.

Namespace Microsoft.Office.Interop.Access.Dao

    Public Enum DataTypeEnum
        dbBoolean = 1
        dbByte = 2
        dbInteger = 3
        dbLong = 4
        dbCurrency = 5
        dbSingle = 6
        dbDouble = 7
        dbDate = 8
        dbText = 10
        dbBigInt = 16
        dbNumeric = 19
        dbDecimal = 20
        dbFloat = 21
        dbComplexByte = 102
        dbComplexInteger = 103
        dbComplexLong = 104
        dbComplexSingle = 105
        dbComplexDouble = 106
        dbComplexDecimal = 108
    End Enum

    Public Class Recordset
        Inherits RecordsetStubs.TableRecordset

        Private m_lastModified As DataRow = Nothing
        Private m_noMatch As Boolean = False

        Public Sub New(ByVal table As DataTable)
            MyClass.New(table, String.Empty)
        End Sub

        Private Sub New(ByVal table As DataTable, ByVal sort As String)
            MyBase.New(table, sort)
        End Sub

        ''' <summary>Takes effect on the recordsets that OpenRecordset opens from this one.</summary>
        Public Property Sort As String = String.Empty

        ''' <summary>The current record, counted from 0.</summary>
        Public Property AbsolutePosition As Integer
            Get
                Return Index
            End Get
            Set(ByVal value As Integer)
                Index = value
            End Set
        End Property

        Public Property Bookmark As Object
            Get
                Return CurrentRow
            End Get
            Set(ByVal value As Object)
                Index = IndexOf(CType(value, DataRow))
            End Set
        End Property

        ''' <summary>The bookmark of the record last added or changed.</summary>
        Public ReadOnly Property LastModified As Object
            Get
                Return m_lastModified
            End Get
        End Property

        Public ReadOnly Property NoMatch As Boolean
            Get
                Return m_noMatch
            End Get
        End Property

        ''' <summary>A second cursor over the same records, in the same order.</summary>
        Public Function Clone() As Recordset
            Return New Recordset(m_table, m_view.Sort)
        End Function

        ''' <summary>A new recordset over the same records, ordered by Sort.</summary>
        Public Function OpenRecordset() As Recordset
            Return New Recordset(m_table, Sort)
        End Function

        Public Sub Edit()
            CurrentRow.BeginEdit()
        End Sub

        ''' <summary>
        ''' Saves the record begun by AddNew or Edit. The cursor stays where it was; LastModified
        ''' holds the saved record.
        ''' </summary>
        Public Sub Update()
            Dim saved As DataRow = CommitNew()
            If saved Is Nothing Then
                saved = CurrentRow
                saved.EndEdit()
            End If
            m_lastModified = saved
        End Sub

        Public Sub FindFirst(ByVal criteria As String)
            Dim found As Integer = FindFrom(0, criteria)
            m_noMatch = found = -1
            If Not m_noMatch Then m_index = found
        End Sub

        Friend Overrides Function TypeCode(ByVal type As Type) As Integer
            Select Case type
                Case GetType(Boolean)
                    Return DataTypeEnum.dbBoolean
                Case GetType(Byte)
                    Return DataTypeEnum.dbByte
                Case GetType(Short)
                    Return DataTypeEnum.dbInteger
                Case GetType(Integer)
                    Return DataTypeEnum.dbLong
                Case GetType(Long)
                    Return DataTypeEnum.dbBigInt
                Case GetType(Single)
                    Return DataTypeEnum.dbSingle
                Case GetType(Double)
                    Return DataTypeEnum.dbDouble
                Case GetType(Decimal)
                    Return DataTypeEnum.dbCurrency
                Case GetType(Date)
                    Return DataTypeEnum.dbDate
                Case Else
                    Return DataTypeEnum.dbText
            End Select
        End Function

    End Class

End Namespace
