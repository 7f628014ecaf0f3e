Imports System.Runtime.Serialization
''' <summary>
''' A reader, muster reader or zone placed on a map view. record_id is the id of that reader or
''' zone.
''' </summary>
<ParentTable("map_view_objects", "", "name"), System.Runtime.Serialization.DataContract()>
Public Class MapViewObjectData
    Inherits BaseData

    ''' <summary>
    ''' The values of the record_type column.
    ''' </summary>
    Public Enum RecordType
        rtReader = 1
        rtMusterReader = 2
        rtZone = 3
    End Enum

    <DataMember()>
    Public map_view_id As Integer
    <DataMember()>
    Public record_type As RecordType
    <DataMember()>
    Public record_id As Integer
    <DataMember()>
    Public name As String
    <DataMember()>
    Public exclude_from_details As Boolean
    ''' <summary>
    ''' An ARGB value, as Color.ToArgb gives it.
    ''' </summary>
    <DataMember()>
    Public foreColor As Integer

    ''' <summary>
    ''' The reader or zone itself, set by the window that shows the object; never filled here.
    ''' </summary>
    Public RecordData As BaseData

    Public Sub New()

    End Sub

    Public Sub New(ByVal dr As DataRow)
        Fill(dr)
    End Sub

    Public Overrides Sub Fill(dr As DataRow)
        MyBase.Fill(dr)

        map_view_id = NullToInteger(dr("map_view_id"), -1)
        record_type = NullToInteger(dr("record_type"), -1)
        record_id = NullToInteger(dr("record_id"), -1)
        name = NullToString(dr("name"), "")
        exclude_from_details = NullToBoolean(dr("exclude_from_details"))
        foreColor = NullToInteger(dr("foreColor"), -1)
    End Sub

    Public Overrides Function GetSingularName() As String
        Return "Map View Object"
    End Function

    Public Overrides Function GetPluralName() As String
        Return "Map View Objects"
    End Function
End Class
