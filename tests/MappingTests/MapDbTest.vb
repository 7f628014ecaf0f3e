Imports Ralvaria.DatabaseSyncClient

' The forms and bitmaps of these tests share Mono's one WinForms driver: run them one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A temp SQLite file whose tables come from 003's own definitions, holding map view 1 ("Lobby
''' view", muster site 7): zones Site(1) > Building(2) > Room(3) with 1, 1 and 2 users; readers
''' Gate A(1) and Gate B(2); three muster scans at site 7 (Gate A's second one rejected) and one at site 8; two summaries; and
''' placed on the view the zone Building, the muster reader Gate A and the excluded zone Site.
''' </summary>
Public MustInherit Class MapDbTest
    Implements IDisposable

    Private ReadOnly m_sPath As String = IO.Path.GetTempFileName()
    Protected ReadOnly Db As New cDb("Data Source=" & m_sPath, cDb.SQLITE_PROVIDER)

    Protected Sub New()
        For Each t As GenericTable In {New MapViewsTable, New ReadersTable, New ZonesTable, New ReaderLocationsTable, New UsersLastZoneTable,
                                       New MusterActivitiesTable, New MapViewSummariesTable, New MapViewObjectsTable}
            Dim sErr As String = ""
            Db.ExecuteNonQuery(t.BuildCreateTableStatement(DB_TYPES.SQLITE), sErr, Nothing, Nothing)
            Assert.Equal("", sErr)
        Next
        Ins("map_views", "name,muster_site_id", "Lobby view", 7)
        Ins("readers", "name", "Gate A")
        Ins("readers", "name", "Gate B")
        Ins("zones", "name", "Site")
        Ins("zones", "name,parent_zone_id", "Building", 1)
        Ins("zones", "name,parent_zone_id", "Room", 2)
        For Each iZone As Integer In {1, 2, 3, 3}
            Ins("users_last_zone", "zone_id", iZone)
        Next
        Ins("reader_locations", "reader_id,location_lat_lng", 1, "51.5;-0.12")
        Ins("muster_activities", "muster_site_id,reader_id,timestamp", 7, 1, "2024-05-01 10:00:00")
        Ins("muster_activities", "muster_site_id,reader_id,timestamp", 7, 2, "2024-05-01 10:02:00")
        Ins("muster_activities", "muster_site_id,reader_id,timestamp,entry_granted", 7, 1, "2024-05-01 10:01:00", False)
        Ins("muster_activities", "muster_site_id,reader_id,timestamp", 8, 2, "2024-05-01 10:03:00")
        Ins("map_view_summaries", "map_view_id,name,query_sql,display_order", 1, "Zones", "SELECT COUNT(*) FROM zones", 2)
        Ins("map_view_summaries", "map_view_id,name,query_sql,display_order", 1, "Readers", "SELECT COUNT(*) FROM readers", 1)
        Ins("map_view_summaries", "map_view_id,name,query_sql,display_order", 2, "Elsewhere", "SELECT 99", 0)
        Ins("map_view_objects", "map_view_id,record_type,record_id,name,exclude_from_details", 1, 3, 2, "", False)
        Ins("map_view_objects", "map_view_id,record_type,record_id,name,exclude_from_details", 1, 2, 1, "Muster point", False)
        Ins("map_view_objects", "map_view_id,record_type,record_id,name,exclude_from_details", 1, 3, 1, "", True)
    End Sub

    Protected Sub Ins(sTable As String, sColumns As String, ParamArray values As Object())
        Dim sErr As String = ""
        Assert.True(Db.InsertRecord(sColumns.Split(","c).ToList, values.ToList, sTable, 0, Nothing, Nothing, sErr, False, 0), sErr)
    End Sub

    Protected Function NewApi() As XPEAPIAndDatabaseInterface
        Return New XPEAPIAndDatabaseInterface(Db, Nothing)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(m_sPath)
    End Sub
End Class
