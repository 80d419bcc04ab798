''' <summary>
''' Description résumée de DataGridViewCustomPasswordTextBoxColumn.
''' </summary>
Public Class DataGridViewCustomPasswordTextBoxColumn
    Inherits DataGridViewCustomTextBoxColumn

    ''' <summary>
    ''' Column-level copy of the mask; changing it pushes the value into the CellTemplate and into
    ''' every existing cell of this column, so the column is the place to set it.
    ''' </summary>
    Private m_passwordChar As Char = "*"c

    Private m_useSystemPasswordChar As Boolean = True

    Public Property PasswordChar() As Char
        Get
            Return m_passwordChar
        End Get
        Set(ByVal value As Char)
            ' Only a real change does the work: the template is updated first so rows added later
            ' get the value, then, if the column is in a grid, each current row's cell, then a
            ' Refresh so that GetFormattedValue redraws the masks.
            If m_passwordChar <> value Then
                m_passwordChar = value
                Dim dataGridViewCell As DataGridViewCustomPasswordTextBoxCell = Nothing
                dataGridViewCell = CType(Me.CellTemplate, DataGridViewCustomPasswordTextBoxCell)
                If dataGridViewCell IsNot Nothing Then
                    dataGridViewCell.PasswordChar = value
                End If

                If Me.DataGridView Is Nothing Then
                    Return
                End If
                For Each dataGridViewRow As DataGridViewRow In Me.DataGridView.Rows
                    dataGridViewCell = CType(dataGridViewRow.Cells(Me.Index), DataGridViewCustomPasswordTextBoxCell)
                    If dataGridViewCell IsNot Nothing Then
                        dataGridViewCell.PasswordChar = value
                    End If
                Next
                Me.DataGridView.Refresh()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Follows the same steps as PasswordChar, for the system-mask flag.
    ''' </summary>
    Public Property UseSystemPasswordChar() As Boolean
        Get
            Return m_useSystemPasswordChar
        End Get
        Set(ByVal value As Boolean)
            If m_useSystemPasswordChar <> value Then
                m_useSystemPasswordChar = value
                Dim dataGridViewCell As DataGridViewCustomPasswordTextBoxCell = Nothing
                dataGridViewCell = CType(Me.CellTemplate, DataGridViewCustomPasswordTextBoxCell)
                If dataGridViewCell IsNot Nothing Then
                    dataGridViewCell.UseSystemPasswordChar = value
                End If

                If Me.DataGridView Is Nothing Then
                    Return
                End If
                For Each dataGridViewRow As DataGridViewRow In Me.DataGridView.Rows
                    dataGridViewCell = CType(dataGridViewRow.Cells(Me.Index), DataGridViewCustomPasswordTextBoxCell)
                    If dataGridViewCell IsNot Nothing Then
                        dataGridViewCell.UseSystemPasswordChar = value
                    End If
                Next
                Me.DataGridView.Refresh()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Cellule par défaut
    ''' </summary>
    Public Sub New()

        ' With this template, each cell the column creates is a password cell, which is the type
        ' the property setters cast to.
        CellTemplate = New DataGridViewCustomPasswordTextBoxCell()

    End Sub
    ''' <summary>
    ''' Cellule personnalisée
    ''' </summary>
    Public Sub New(ByVal template As DataGridViewCustomPasswordTextBoxCell)

        CellTemplate = template

    End Sub

    ''' <summary>
    ''' The base clone does not copy these private fields, so they are set through the properties;
    ''' the clone has no DataGridView yet, so the setters only update its template.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Dim dataGridViewColumn As DataGridViewCustomPasswordTextBoxColumn = CType(MyBase.Clone(), DataGridViewCustomPasswordTextBoxColumn)
        dataGridViewColumn.PasswordChar = m_passwordChar
        dataGridViewColumn.UseSystemPasswordChar = m_useSystemPasswordChar
        Return dataGridViewColumn
    End Function
End Class
