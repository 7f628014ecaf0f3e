Imports System.Runtime.Serialization
<ParentTable("map_views", "name ASC", "name"), System.Runtime.Serialization.DataContract()>
Public Class MapViewData
    Inherits BaseData

    <DataMember()>
    Public name As String
    <DataMember()>
    Public map_id As Integer
    <DataMember()>
    Public muster_site_id As Integer

    ''' <summary>
    ''' Until Fill runs, name is Nothing and both ids are 0 rather than the -1 that marks a missing
    ''' id.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal dr As DataRow)
        Fill(dr)
    End Sub

    Public Overrides Sub Fill(dr As DataRow)
        MyBase.Fill(dr)

        ' A null name is read as an empty string, so after Fill the name is never Nothing.
        name = NullToString(dr("name"), "")
        ' Null map or muster site ids become -1, so test for -1 when checking whether the view has
        ' one.
        map_id = NullToInteger(dr("map_id"), -1)
        muster_site_id = NullToInteger(dr("muster_site_id"), -1)
    End Sub

    Public Overrides Function GetSingularName() As String
        Return "Map View"
    End Function

    Public Overrides Function GetPluralName() As String
        Return "Map Views"
    End Function

    Public Overrides Function ToString() As String
        ' Lists and combo boxes that display this object show the view's name, which is an empty
        ' string for a null name and Nothing before Fill.
        Return name
    End Function
End Class
