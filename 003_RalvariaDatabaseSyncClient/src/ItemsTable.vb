''' <summary>
''' Maps the items table, the widest schema here: INT reference columns, descriptive VARCHAR(255)
''' columns, three flags, a date, and twenty generic string slots ncudf1 to ncudf20. The base CREATE
''' builder turns each attributed field into one column, so adding a field here adds a column to the
''' generated table.
''' </summary>
Public Class ItemsTable
    Inherits GenericTable

    <DBTypeInteger()> Public parent_id As Integer
    <DBTypeInteger()> Public catalog_item_id As Integer
    <DBTypeString()> Public description As String
    <DBTypeString()> Public stock_no As String
    <DBTypeString()> Public alternate_stock_no As String
    <DBTypeString()> Public serial_number As String
    <DBTypeInteger()> Public item_type As Integer
    ''' <summary>
    ''' created_locally, is_container and rented set no bDefault, so each becomes a nullable BIT
    ''' with no DEFAULT clause.
    ''' </summary>
    <DBTypeBoolean()> Public created_locally As Boolean
    <DBTypeBoolean()> Public is_container As Boolean
    <DBTypeInteger()> Public department_id As Integer
    <DBTypeInteger()> Public vendor_id As Integer
    <DBTypeString()> Public vendor_part_no As String
    ''' <summary>
    ''' Becomes DATETIME2, the same type as the inherited deleted_at column.
    ''' </summary>
    <DBTypeDateTime()> Public next_inspection_date As DateTime
    <DBTypeBoolean()> Public rented As Boolean
    <DBTypeInteger()> Public status As Integer
    ''' <summary>
    ''' All twenty slots get VARCHAR(255) because none sets iSize.
    ''' </summary>
    <DBTypeString()> Public ncudf1 As String
    <DBTypeString()> Public ncudf2 As String
    <DBTypeString()> Public ncudf3 As String
    <DBTypeString()> Public ncudf4 As String
    <DBTypeString()> Public ncudf5 As String
    <DBTypeString()> Public ncudf6 As String
    <DBTypeString()> Public ncudf7 As String
    <DBTypeString()> Public ncudf8 As String
    <DBTypeString()> Public ncudf9 As String
    <DBTypeString()> Public ncudf10 As String
    <DBTypeString()> Public ncudf11 As String
    <DBTypeString()> Public ncudf12 As String
    <DBTypeString()> Public ncudf13 As String
    <DBTypeString()> Public ncudf14 As String
    <DBTypeString()> Public ncudf15 As String
    <DBTypeString()> Public ncudf16 As String
    <DBTypeString()> Public ncudf17 As String
    <DBTypeString()> Public ncudf18 As String
    <DBTypeString()> Public ncudf19 As String
    <DBTypeString()> Public ncudf20 As String

    Public Overrides Function getTableName() As String
        Return "items"
    End Function

End Class
