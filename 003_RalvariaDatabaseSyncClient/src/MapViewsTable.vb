''' <summary>
''' Maps map_views, tying a named view to a map_id and a muster_site_id.
''' </summary>
<DBTableVersion(iTableVersion:=1)>
Public Class MapViewsTable
    Inherits GenericTable

    ''' <summary>
    ''' The explicit iSize:=255 produces the same VARCHAR(255) as leaving it out.
    ''' </summary>
    <DBTypeString(iSize:=255)> Public name As String
    <DBTypeInteger()> Public map_id As Integer
    <DBTypeInteger()> Public muster_site_id As Integer

    Public Overrides Function getTableName() As String
        Return "map_views"
    End Function

End Class
