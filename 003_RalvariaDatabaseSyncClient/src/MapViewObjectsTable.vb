''' <summary>
''' Maps map_view_objects, items placed on a map view with their position, size, z_order and colors
''' all stored as INT columns.
''' </summary>
<DBTableVersion(iTableVersion:=2)>
Public Class MapViewObjectsTable
    Inherits GenericTable

    <DBTypeInteger()> Public map_view_id As Integer
    <DBTypeInteger()> Public record_type As Integer
    <DBTypeString()> Public name As String
    ''' <summary>
    ''' fixed_location and exclude_from_details set no bDefault, so each becomes a nullable BIT.
    ''' </summary>
    <DBTypeBoolean()> Public fixed_location As Boolean
    <DBTypeInteger()> Public record_id As Integer
    <DBTypeBoolean()> Public exclude_from_details As Boolean
    <DBTypeInteger()> Public map_loc_x As Integer
    <DBTypeInteger()> Public map_loc_y As Integer
    <DBTypeInteger()> Public height As Integer
    <DBTypeInteger()> Public width As Integer
    <DBTypeInteger()> Public z_order As Integer
    <DBTypeInteger()> Public foreColor As Integer
    <DBTypeInteger()> Public backColor As Integer
    ''' <summary>
    ''' DBTypeText gives an unbounded TEXT column, so polygon data is not held to 255 characters.
    ''' </summary>
    <DBTypeText()> Public polygon_json As String
    <DBTypeInteger()> Public child_map_view_id As Integer

    Public Overrides Function getTableName() As String
        Return "map_view_objects"
    End Function

End Class
