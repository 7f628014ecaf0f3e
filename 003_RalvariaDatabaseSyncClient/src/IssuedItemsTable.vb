''' <summary>
''' Maps issued_items, linking an item and quantity to an entity named by entity_type and entity_id.
''' </summary>
Public Class IssuedItemsTable
    Inherits GenericTable

    <DBTypeInteger()> Public item_id As Integer
    <DBTypeInteger()> Public quantity As Integer
    <DBTypeString()> Public note As String
    <DBTypeString(iSize:=55)> Public entity_type As String
    <DBTypeInteger()> Public entity_id As Integer
    ''' <summary>
    ''' No bDefault is given, so this is a nullable BIT with no default.
    ''' </summary>
    <DBTypeBoolean()> Public created_locally As Boolean

    Public Overrides Function getTableName() As String
        Return "issued_items"
    End Function

End Class
