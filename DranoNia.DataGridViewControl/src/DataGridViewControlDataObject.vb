''' <summary>
''' What OLEDragDrop hands the host: the data of the drop, read with GetData.
''' </summary>
Public Class DataGridViewControlDataObject

    Private m_data As DataObject = Nothing

    Public Sub New(ByVal data As DataObject)
        m_data = data
    End Sub

    Public Function GetData(ByVal format As String) As Object
        Return m_data.GetData(format)
    End Function

End Class
