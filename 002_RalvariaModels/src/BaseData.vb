Imports System.Runtime.Serialization

''' <summary>
''' Base of every model: the record id, filling from a row, the names shown for the model, and
''' the model type of a table.
''' </summary>
<DataContract()>
Public MustInherit Class BaseData

    <DataMember()>
    Public id As Integer

    ''' <summary>
    ''' The row must hold an id column; a null id becomes -1.
    ''' </summary>
    Public Overridable Sub Fill(ByVal dr As DataRow)
        id = NullToInteger(dr("id"), -1)
    End Sub

    Public Overridable Function GetSingularName() As String
        Return ""
    End Function

    Public Overridable Function GetPluralName() As String
        Return ""
    End Function

    ''' <summary>
    ''' The model type whose ParentTable names sTableName; users_last_zone, where user_occupancy
    ''' records are read from, is UserLastZone too. Unknown for any other name.
    ''' </summary>
    Public Shared Function GetXPETypeFromTableName(ByVal sTableName As String) As modXPEModelDataTypes.ApplicationDataTypes
        Select Case sTableName
            Case "groups_zones" : Return ApplicationDataTypes.GroupZone
            Case "holidays" : Return ApplicationDataTypes.Holiday
            Case "roles" : Return ApplicationDataTypes.LoggedInUserRole
            Case "logins" : Return ApplicationDataTypes.Login
            Case "maps" : Return ApplicationDataTypes.Map
            Case "map_views" : Return ApplicationDataTypes.MapView
            Case "map_view_objects" : Return ApplicationDataTypes.MapViewObject
            Case "map_view_summaries" : Return ApplicationDataTypes.MapViewSummary
            Case "musters" : Return ApplicationDataTypes.Muster
            Case "muster_activities" : Return ApplicationDataTypes.MusterActivity
            Case "readers" : Return ApplicationDataTypes.Reader
            Case "reader_locations" : Return ApplicationDataTypes.ReaderLocation
            Case "reader_profiles" : Return ApplicationDataTypes.ReaderProfile
            Case "user_occupancy", "users_last_zone" : Return ApplicationDataTypes.UserLastZone
            Case "users_ntids" : Return ApplicationDataTypes.UsersNTID
            Case "zones" : Return ApplicationDataTypes.Zone
            Case Else : Return ApplicationDataTypes.Unknown
        End Select
    End Function

End Class
