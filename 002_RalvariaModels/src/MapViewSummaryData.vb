' Holds one summary entry for a map view: a label, a SQL query, a color and a child map view,
' ordered by display_order. Fill does not load query_result_value, so it stays Nothing until the
' client stores a query result in it.
Imports System.Runtime.Serialization
<ParentTable("map_view_summaries", "display_order ASC", "name"), System.Runtime.Serialization.DataContract()>
Public Class MapViewSummaryData
    Inherits BaseData

    <DataMember()>
    Public map_view_id As Integer
    <DataMember()>
    Public name As String
    <DataMember()>
    Public query_sql As String
    <DataMember()>
    Public color As Integer
    <DataMember()>
    Public child_map_view_id As Integer
    <DataMember()>
    Public display_order As Integer

    <DataMember(), FieldNotSynchronized(useInSDK:=False)>
    Public query_result_value As String = Nothing ' the result of the query (only used by the client in the live summary)

    Public Sub New()

    End Sub

    Public Sub New(ByVal dr As DataRow)
        Fill(dr)
    End Sub

    Public Overrides Sub Fill(dr As DataRow)
        MyBase.Fill(dr)

        map_view_id = NullToInteger(dr("map_view_id"), -1)
        name = NullToString(dr("name"), "")
        query_sql = NullToString(dr("query_sql"), "")
        ' Null numeric columns, including color and child_map_view_id, become -1.
        color = NullToInteger(dr("color"), -1)
        child_map_view_id = NullToInteger(dr("child_map_view_id"), -1)
        display_order = NullToInteger(dr("display_order"), -1)
    End Sub

    Public Overrides Function GetSingularName() As String
        Return "Map View Summary"
    End Function

    Public Overrides Function GetPluralName() As String
        Return "Map View Summaries"
    End Function

    Public Overrides Function ToString() As String
        ' Puts the order first, so an entry with display_order 2 named "Exits" shows as "2:Exits".
        Return display_order.ToString() + ":" + name
    End Function
End Class
