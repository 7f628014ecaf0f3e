''' <summary>
''' Maps items_zones, which records on_hand and total_count for an item within a zone.
''' </summary>
<DBTableVersion(iTableVersion:=2)>
Public Class ItemsZonesTable
    Inherits GenericTable

    <DBTypeInteger()> Public item_id As Integer
    <DBTypeInteger()> Public zone_id As Integer
    <DBTypeInteger()> Public on_hand As Integer
    <DBTypeInteger()> Public total_count As Integer
    ''' <summary>
    ''' marker_json uses DBTypeString, so it is capped at VARCHAR(255), unlike the TEXT json columns
    ''' in other tables.
    ''' </summary>
    <DBTypeString()> Public marker_json As String
    <DBTypeBoolean()> Public created_locally As Boolean

    Public Overrides Function getTableName() As String
        Return "items_zones"
    End Function

End Class
