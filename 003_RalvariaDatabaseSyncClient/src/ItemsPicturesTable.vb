''' <summary>
''' Maps items_pictures, one IMAGE column keyed by item_id, and opts out of sync.
''' </summary>
Public Class ItemsPicturesTable
    Inherits GenericTable

    <DBTypeInteger()> Public item_id As Integer
    <DBTypeImage()> Public picture As Image

    Public Overrides Function getTableName() As String
        Return "items_pictures"
    End Function

    Public Overrides Function IsSyncTable() As Boolean
        Return False
    End Function

End Class
