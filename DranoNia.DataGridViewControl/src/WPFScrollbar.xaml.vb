Imports System.ComponentModel.Design
Imports System.Windows.Controls.Primitives

''' <summary>
''' Exposes scrollbar colours as OLE colour integers and stores each one as a brush in the control's
''' Resources under a fixed key. Each getter converts back through the brush's string form.
''' </summary>
Public Class WPFScrollbar

    Public Property ScrollBarBackColor() As Integer
        Set(ByVal value As Integer)
            ' Conversion chain: OLE integer to Drawing Color, then to an HTML colour string, then
            ' to a brush built by BrushConverter.
            Me.Resources.Item("ScrollBarBackColor") = New System.Windows.Media.BrushConverter().ConvertFrom(ColorTranslator.ToHtml(ColorTranslator.FromOle(value)))
        End Set
        Get
            ' The getter depends on the stored resource's ToString being parseable by
            ' ColorTranslator.FromHtml.
            Return ColorTranslator.ToOle(ColorTranslator.FromHtml(Me.Resources.Item("ScrollBarBackColor").ToString))
        End Get
    End Property

    Public Property ScrollBtnBackColor() As Integer
        Set(ByVal value As Integer)
            Me.Resources.Item("ScrollBtnBackColor") = New System.Windows.Media.BrushConverter().ConvertFrom(ColorTranslator.ToHtml(ColorTranslator.FromOle(value)))
            ' The hover key receives the same brush object, so the hover state looks the same as
            ' normal, and each set overwrites any earlier hover value.
            Me.Resources.Item("ScrollBtnBackColorOver") = Me.Resources.Item("ScrollBtnBackColor")
        End Set
        Get
            Return ColorTranslator.ToOle(ColorTranslator.FromHtml(Me.Resources.Item("ScrollBtnBackColor").ToString))
        End Get
    End Property

    Public Property ScrollBtnBackColorDown() As Integer
        Set(ByVal value As Integer)
            ' The pressed-state brush is stored alone and is not copied to any other key.
            Me.Resources.Item("ScrollBtnBackColorDown") = New System.Windows.Media.BrushConverter().ConvertFrom(ColorTranslator.ToHtml(ColorTranslator.FromOle(value)))
        End Set
        Get
            Return ColorTranslator.ToOle(ColorTranslator.FromHtml(Me.Resources.Item("ScrollBtnBackColorDown").ToString))
        End Get
    End Property

    Public Property ScrollBtnForeColor() As Integer
        Set(ByVal value As Integer)
            Me.Resources.Item("ScrollBtnForeColor") = New System.Windows.Media.BrushConverter().ConvertFrom(ColorTranslator.ToHtml(ColorTranslator.FromOle(value)))
            ' As with the back colour, the hover fore colour is overwritten with the normal fore
            ' colour brush.
            Me.Resources.Item("ScrollBtnForeColorOver") = Me.Resources.Item("ScrollBtnForeColor")
        End Set
        Get
            Return ColorTranslator.ToOle(ColorTranslator.FromHtml(Me.Resources.Item("ScrollBtnForeColor").ToString))
        End Get
    End Property

    Public Property ScrollBtnForeColorDown() As Integer
        Set(ByVal value As Integer)
            Me.Resources.Item("ScrollBtnForeColorDown") = New System.Windows.Media.BrushConverter().ConvertFrom(ColorTranslator.ToHtml(ColorTranslator.FromOle(value)))
        End Set
        Get
            Return ColorTranslator.ToOle(ColorTranslator.FromHtml(Me.Resources.Item("ScrollBtnForeColorDown").ToString))
        End Get
    End Property

End Class
