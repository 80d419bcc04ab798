''' <summary>
''' Description résumée de DataGridViewCustomPasswordTextBoxCell.
''' </summary>
Public Class DataGridViewCustomPasswordTextBoxCell
    Inherits DataGridViewCustomTextBoxCell
    ''' <summary>
    ''' Mask setting the shared editing TextBox had before this cell began editing; it is saved in
    ''' InitializeEditingControl and put back in DetachEditingControl, so the next cell that edits
    ''' with the same control does not inherit this cell's mask.
    ''' </summary>
    Private m_lastPasswordChar As Char = "*"c

    Private m_passwordChar As Char = "*"c

    Private m_lastUseSystemPasswordChar As Boolean = True

    ''' <summary>
    ''' When True, this wins over PasswordChar both when drawing (it is checked first in
    ''' GetFormattedValue) and while editing.
    ''' </summary>
    Private m_useSystemPasswordChar As Boolean = True

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property PasswordChar() As Char
        Get
            Return m_passwordChar
        End Get
        Set(ByVal value As Char)
            m_passwordChar = value
        End Set
    End Property

    Public Property UseSystemPasswordChar() As Boolean
        Get
            Return m_useSystemPasswordChar
        End Get
        Set(ByVal value As Boolean)
            m_useSystemPasswordChar = value
        End Set
    End Property

    ''' <summary>
    ''' Same border rule as DataGridViewCustomTextBoxCell: only the right and bottom edges requested
    ''' by the grid are kept.
    ''' </summary>
    Public Overrides Function AdjustCellBorderStyle(ByVal dataGridViewAdvancedBorderStyleInput As DataGridViewAdvancedBorderStyle, ByVal dataGridViewAdvancedBorderStylePlaceholder As DataGridViewAdvancedBorderStyle, ByVal singleVerticalBorderAdded As Boolean, ByVal singleHorizontalBorderAdded As Boolean, ByVal isFirstDisplayedColumn As Boolean, ByVal isFirstDisplayedRow As Boolean) As DataGridViewAdvancedBorderStyle
        dataGridViewAdvancedBorderStylePlaceholder.All = DataGridViewAdvancedCellBorderStyle.None
        dataGridViewAdvancedBorderStylePlaceholder.Right = dataGridViewAdvancedBorderStyleInput.Right
        dataGridViewAdvancedBorderStylePlaceholder.Bottom = dataGridViewAdvancedBorderStyleInput.Bottom
        Return dataGridViewAdvancedBorderStylePlaceholder
    End Function


    ''' <summary>
    ''' The base clone only copies the standard cell state, so the two mask settings are copied by
    ''' hand; the grid clones the column's template for each new row, which is how new rows get the
    ''' column's mask.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Dim dataGridViewCell As DataGridViewCustomPasswordTextBoxCell = CType(MyBase.Clone(), DataGridViewCustomPasswordTextBoxCell)
        dataGridViewCell.PasswordChar = m_passwordChar
        dataGridViewCell.UseSystemPasswordChar = m_useSystemPasswordChar
        Return dataGridViewCell
    End Function

    Public Overrides Sub DetachEditingControl()
        MyBase.DetachEditingControl()
        ' Clearing the text keeps the entered value out of the control before the grid hands it to
        ' another cell.
        Dim textBox As TextBox = DirectCast(DataGridView.EditingControl, TextBox)
        textBox.Clear()
        textBox.PasswordChar = m_lastPasswordChar
        textBox.UseSystemPasswordChar = m_lastUseSystemPasswordChar
        textBox = Nothing
    End Sub

    ''' <summary>
    ''' Replaces the displayed text with one mask character per character of the value's string;
    ''' e.g. value "abc" with UseSystemPasswordChar False and PasswordChar "#"c draws "###", and
    ''' with UseSystemPasswordChar True draws three copies of the character with code 9679. A
    ''' Nothing value, or a zero PasswordChar with the system option off, falls through to normal
    ''' formatting.
    ''' </summary>
    Protected Overrides Function GetFormattedValue(ByVal value As Object, ByVal rowIndex As Integer, ByRef cellStyle As DataGridViewCellStyle, ByVal valueTypeConverter As System.ComponentModel.TypeConverter, ByVal formattedValueTypeConverter As System.ComponentModel.TypeConverter, ByVal context As DataGridViewDataErrorContexts) As Object
        If UseSystemPasswordChar AndAlso value IsNot Nothing Then
            Return New String(Convert.ToChar(9679), value.ToString().Length)
        ElseIf PasswordChar <> Nothing AndAlso value IsNot Nothing Then
            Return New String(PasswordChar, value.ToString().Length)
        Else
            Return MyBase.GetFormattedValue(value, rowIndex, cellStyle, valueTypeConverter, formattedValueTypeConverter, context)
        End If
    End Function

    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
        ' Value is passed instead of initialFormattedValue because the formatted value is already
        ' the mask string, and editing would otherwise start from "***" rather than the real text.
        MyBase.InitializeEditingControl(rowIndex, Value, dataGridViewCellStyle)
        Dim textBox As TextBox = DirectCast(DataGridView.EditingControl, TextBox)

        ' The control's settings are saved before they are overwritten, so that
        ' DetachEditingControl can restore them.
        m_lastPasswordChar = textBox.PasswordChar
        m_lastUseSystemPasswordChar = textBox.UseSystemPasswordChar

        textBox.PasswordChar = PasswordChar
        textBox.UseSystemPasswordChar = UseSystemPasswordChar
        textBox = Nothing
    End Sub
End Class
