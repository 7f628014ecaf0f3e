''' <summary>
''' Maps map_view_summaries: named entries per map view with a query_sql, a color and a
''' display_order.
''' </summary>
<DBTableVersion(iTableVersion:=3)>
Public Class MapViewSummariesTable
    Inherits GenericTable

    <DBTypeInteger()> Public map_view_id As Integer
    <DBTypeString()> Public name As String
    ''' <summary>
    ''' Stored as TEXT, so the query length is not limited to 255 characters.
    ''' </summary>
    <DBTypeText()> Public query_sql As String
    <DBTypeInteger()> Public color As Integer
    <DBTypeInteger()> Public child_map_view_id As Integer
    <DBTypeInteger()> Public display_order As Integer

    Public Overrides Function getTableName() As String
        Return "map_view_summaries"
    End Function

End Class
