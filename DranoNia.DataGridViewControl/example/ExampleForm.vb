''' <summary>
''' Does the part of the host, an Access form and its VBA module: one DataGridViewControl in List
''' mode with check boxes, three columns and a few keyed items, sorted once. RowChange and
''' AfterSort write what they receive to the console.
''' </summary>
Public Class ExampleForm
    Inherits Form

    Private WithEvents Grid As DataGridViewControl

    Public Sub New()
        Text = "DranoNia DataGridViewControl"
        Grid = New DataGridViewControl()
        Grid.Dock = DockStyle.Fill
        Controls.Add(Grid)

        Grid.DataMode = DataGridViewControl.Mode.List
        Grid.CheckBoxes = True
        Grid.ColumnAdd("NAME", "Name", 2000)
        Grid.ColumnAdd("CITY", "City", 1500)
        Grid.ColumnAdd("AGE", "Age", 900, sortType:=DataGridViewControlColumn.SORT_TYPE.NUMERIC)
        Grid.AddItem("Marco" & vbTab & "Rome" & vbTab & "41", key:="K1")
        Grid.AddItem("Anna" & vbTab & "Milan" & vbTab & "35", key:="K2")
        Grid.AddItem("Luca" & vbTab & "Turin" & vbTab & "28", key:="K3")
        Grid.DoSort("NAME", DataGridViewControl.SORT.ASC)
    End Sub

    Private Sub Grid_RowChange(ByVal Row As Integer) Handles Grid.RowChange
        Console.WriteLine("RowChange: row " & Row)
    End Sub

    Private Sub Grid_AfterSort() Handles Grid.AfterSort
        Console.WriteLine("AfterSort: " & Grid.SortOrder)
    End Sub

    <STAThread>
    Public Shared Sub Main()
        Application.Run(New ExampleForm())
    End Sub

End Class
