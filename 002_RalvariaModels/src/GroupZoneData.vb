Imports System.Runtime.Serialization
<ParentTable("groups_zones", "created_at ASC", "name"), System.Runtime.Serialization.DataContract()>
Public Class GroupZoneData
    Inherits BaseData

    <DataMember()>
    Public group_id As Integer
    <DataMember()>
    Public zone_id As Integer
    <DataMember()>
    Public timezone_id As Integer

    ''' <summary>
    ''' A view built with this constructor keeps all three ids at 0, not -1, until Fill runs, so an
    ''' unfilled instance looks as if it points at id 0.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(dr As DataRow)
        ' Fill is overridable, so a subclass override runs here before that subclass's own
        ' constructor body.
        Fill(dr)
    End Sub

    Public Overrides Sub Fill(ByVal dr As DataRow)
        ' The row must hold group_id, zone_id and timezone_id columns, or indexing the DataRow
        ' throws.
        MyBase.Fill(dr)

        ' Null ids become -1, not 0, so test for -1 when checking whether a group, zone or
        ' timezone is set.
        group_id = NullToInteger(dr("group_id"), -1)
        zone_id = NullToInteger(dr("zone_id"), -1)
        timezone_id = NullToInteger(dr("timezone_id"), -1)
    End Sub

    Public Overrides Function GetSingularName() As String
        Return "Group/Zone"
    End Function

    Public Overrides Function GetPluralName() As String
        Return "Groups/Zones"
    End Function
End Class
