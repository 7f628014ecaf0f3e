''' <summary>
''' Maps catalog_items; every field here is either VARCHAR(255) or INT, so URLs, prices and the
''' check-in interval are stored as text.
''' </summary>
Public Class CatalogItemsTable
    Inherits GenericTable

    <DBTypeString()> Public description As String
    <DBTypeString()> Public mfg_part_url As String
    <DBTypeInteger()> Public manufacturer_id As Integer
    <DBTypeString()> Public manufacturer_model As String
    <DBTypeString()> Public default_check_in_interval As String
    <DBTypeInteger()> Public category_id As Integer
    ''' <summary>
    ''' msrp and cost carry string attributes, so they become VARCHAR(255) columns rather than a
    ''' numeric type.
    ''' </summary>
    <DBTypeString()> Public msrp As String
    <DBTypeString()> Public cost As String
    <DBTypeString()> Public upc As String
    <DBTypeInteger()> Public catalog_item_picture_id As Integer
    <DBTypeInteger()> Public default_item_type As Integer

    Public Overrides Function getTableName() As String
        Return "catalog_items"
    End Function

End Class
