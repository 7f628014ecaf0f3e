''' <summary>
''' Maps zones, with the polygon stored as TEXT, a map_id, a parent zone, an occupancy count and
''' three area flags.
''' </summary>
<DBTableVersion(iTableVersion:=1)>
Public Class ZonesTable
    Inherits GenericTable

    <DBTypeString()> Public name As String
    <DBTypeString()> Public polygon_color As String
    <DBTypeText()> Public polygon_json As String
    <DBTypeInteger()> Public map_id As String
    <DBTypeBoolean()> Public zone_outside As Boolean = False
    <DBTypeBoolean()> Public is_muster_point As Boolean = False
    ''' <summary>
    ''' The True initializer only affects new objects in memory; with no bDefault, the generated BIT
    ''' column has no default.
    ''' </summary>
    <DBTypeBoolean()> Public is_hazard_area As Boolean = True
    <DBTypeInteger()> Public parent_zone_id As Integer
    <DBTypeInteger()> Public zone_occupancy As Integer

    Public Overrides Function getTableName() As String
        Return "zones"
    End Function

End Class
