Imports System.Runtime.Serialization
''' <summary>
''' The zone a user was last seen in. Its table is named user_occupancy; the client keeps these
''' records in users_last_zone, whose zone_id column gives current_zone_id.
''' </summary>
<ParentTable("user_occupancy", "", "name"), System.Runtime.Serialization.DataContract()>
Public Class UserLastZoneData
    Inherits BaseData

    <DataMember()>
    Public current_zone_id As Integer

    Public Sub New()

    End Sub

    Public Sub New(ByVal dr As DataRow)
        Fill(dr)
    End Sub

    Public Overrides Sub Fill(dr As DataRow)
        MyBase.Fill(dr)

        current_zone_id = NullToInteger(dr("zone_id"), -1)
    End Sub

    Public Overrides Function GetSingularName() As String
        Return "User Last Zone"
    End Function

    Public Overrides Function GetPluralName() As String
        Return "User Last Zones"
    End Function
End Class
