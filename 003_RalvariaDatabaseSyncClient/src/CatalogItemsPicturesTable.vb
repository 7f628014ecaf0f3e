''' <summary>
''' Maps catalog_items_pictures, with the picture held in an IMAGE column; the table opts out of
''' sync.
''' </summary>
Public Class CatalogItemsPicturesTable
    Inherits GenericTable

    ''' <summary>
    ''' Generated as an INT column even though the field is a String.
    ''' </summary>
    <DBTypeInteger()> Public catalog_item_id As String
    <DBTypeImage()> Public picture As Image

    Public Overrides Function getTableName() As String
        Return "catalog_items_pictures"
    End Function

    Public Overrides Function IsSyncTable() As Boolean
        Return False
    End Function

End Class
