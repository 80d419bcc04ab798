''' <summary>
''' A VBA-style font object over a control's font or a cell style's font. Each setter puts a new
''' Font, changed in that one attribute, in place of the wrapped one, so the grid shows it.
''' </summary>
Public Class DataGridViewControlFont

    Private m_control As Control = Nothing
    Private m_style As DataGridViewCellStyle = Nothing

    Public Sub New(ByVal control As Control)
        m_control = control
    End Sub

    Public Sub New(ByVal style As DataGridViewCellStyle)
        m_style = style
    End Sub

    Private Property CurrentFont As Font
        Get
            If m_style IsNot Nothing Then Return m_style.Font
            Return m_control.Font
        End Get
        Set(ByVal value As Font)
            If m_style IsNot Nothing Then
                m_style.Font = value
            Else
                m_control.Font = value
            End If
        End Set
    End Property

    Private Sub SetStyle(ByVal style As FontStyle, ByVal value As Boolean)
        CurrentFont = New Font(CurrentFont, If(value, CurrentFont.Style Or style, CurrentFont.Style And Not style))
    End Sub

    Public Property Name As String
        Get
            Return CurrentFont.Name
        End Get
        Set(ByVal value As String)
            CurrentFont = New Font(value, CurrentFont.Size, CurrentFont.Style, CurrentFont.Unit)
        End Set
    End Property

    Public Property Size As Single
        Get
            Return CurrentFont.Size
        End Get
        Set(ByVal value As Single)
            CurrentFont = New Font(CurrentFont.FontFamily, value, CurrentFont.Style, CurrentFont.Unit)
        End Set
    End Property

    Public Property Bold As Boolean
        Get
            Return CurrentFont.Bold
        End Get
        Set(ByVal value As Boolean)
            SetStyle(FontStyle.Bold, value)
        End Set
    End Property

    Public Property Italic As Boolean
        Get
            Return CurrentFont.Italic
        End Get
        Set(ByVal value As Boolean)
            SetStyle(FontStyle.Italic, value)
        End Set
    End Property

    Public Property Strikethrough As Boolean
        Get
            Return CurrentFont.Strikeout
        End Get
        Set(ByVal value As Boolean)
            SetStyle(FontStyle.Strikeout, value)
        End Set
    End Property

    ''' <summary>Copies the name, size, bold, italic and strikethrough of another font object.</summary>
    Public Sub Copy(ByVal source As DataGridViewControlFont)
        Name = source.Name
        Size = source.Size
        Bold = source.Bold
        Italic = source.Italic
        Strikethrough = source.Strikethrough
    End Sub

End Class
