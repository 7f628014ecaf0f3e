Imports System.Runtime.Serialization
''' <summary>
''' The zones table is loaded ordered by name, and BaseData.GetXPETypeFromTableName maps "zones" to
''' ApplicationDataTypes.Zone.
''' </summary>
<ParentTable("zones", "name ASC", "name"), System.Runtime.Serialization.DataContract()>
Public Class ZoneData
    Inherits BaseData

    <DataMember()>
    Public name As String
    <DataMember()>
    Public parent_zone_id As Integer

    Public Sub New()

    End Sub

    Public Sub New(ByVal dr As DataRow)
        Fill(dr)
    End Sub

    ''' <summary>
    ''' The base Fill reads id first (-1 when null); a null name becomes "".
    ''' </summary>
    Public Overrides Sub Fill(dr As DataRow)
        MyBase.Fill(dr)

        name = NullToString(dr("name"), "")
        ' A zone without a parent holds -1, so it is nobody's child zone.
        parent_zone_id = NullToInteger(dr("parent_zone_id"), -1)
    End Sub

    Public Overrides Function GetSingularName() As String
        Return "Zone"
    End Function

    Public Overrides Function GetPluralName() As String
        Return "Zones"
    End Function

    ''' <summary>
    ''' MapZoneRect.Name falls back to this when a zone's map view object has no name of its own.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return name
    End Function
End Class
