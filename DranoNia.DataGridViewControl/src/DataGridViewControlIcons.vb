''' <summary>
''' The images that IMAGE columns show: a cell holding the icon number n shows item n - 1.
''' </summary>
Public Class DataGridViewControlIcons
    Inherits List(Of Image)
End Class
