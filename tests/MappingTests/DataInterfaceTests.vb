''' <summary>
''' Tests the data layer XPEAPIAndDatabaseInterface builds over the MapDbTest fixture: the lookups
''' it holds once constructed, zone occupancy that adds every zone below a zone to its own users, a
''' site's muster scans and per-reader counts, a view's summaries and objects, and how
''' ListUpdatedHandler patches the loaded zones.
''' </summary>
Public Class DataInterfaceTests
    Inherits MapDbTest

    <Fact>
    Public Sub Loads_the_lookups_and_counts_zone_occupancy_through_child_zones()
        Dim api = NewApi()
        Assert.Equal("Lobby view", api.lstMapViewData.Single.name)
        Assert.Equal({"Gate A", "Gate B"}, api.htAllReaders.Values.Cast(Of ReaderData).Select(Function(r) r.name).OrderBy(Function(s) s))
        Assert.Equal(3, api.htAllZones.Count)
        Assert.Equal("51.5,-0.12", api.htReaderLocations(1).location_lat_lng)
        ' Site holds its own user plus the tree below: 1 + 1 (Building) + 2 (Room) = 4; Building
        ' gives 1 + 2 = 3; Room, a leaf, only its own 2.
        Assert.Equal(4, api.GetZoneOccupancyCount(1))
        Assert.Equal(3, api.GetZoneOccupancyCount(2))
        Assert.Equal(2, api.GetZoneOccupancyCount(3))
    End Sub

    <Fact>
    Public Sub Reads_a_sites_muster_activities_newest_first_and_counts_granted_and_rejected_per_reader()
        Dim api = NewApi(), sErr As String = ""
        Dim lst = api.GetMusterActivities(7, sErr)
        ' Site 7's three scans by timestamp descending: reader 2 at 10:02, then reader 1 at 10:01
        ' and 10:00; site 8's scan is left out.
        Assert.Equal({2, 1, 1}, lst.Select(Function(a) a.reader_id))
        Assert.Equal(New Date(2024, 5, 1, 10, 2, 0), lst(0).timestamp)
        ' Counted after GetMusterActivities(7): reader 1 has one granted and one rejected scan,
        ' and reader 2's scan at site 8 adds nothing.
        Assert.Equal(1, api.GetMusterScanCountForReader(api.htAllReaders(1)))
        Assert.Equal(1, api.GetMusterScanRejectCountForReader(api.htAllReaders(1)))
        Assert.Equal(1, api.GetMusterScanCountForReader(api.htAllReaders(2)))
        Assert.Equal(0, api.GetMusterScanRejectCountForReader(api.htAllReaders(2)))
    End Sub

    <Fact>
    Public Sub Reads_a_views_summaries_in_display_order_with_their_query_values()
        Dim sErr As String = ""
        Dim lst = NewApi().GetMapViewSummaries(1, sErr)
        ' display_order 1 puts Readers before Zones; each value is its query_sql run on the
        ' database, and view 2's summary is absent.
        Assert.Equal({"Readers=2", "Zones=3"}, lst.Select(Function(s) s.name & "=" & s.query_result_value))
    End Sub

    <Fact>
    Public Sub Reads_a_views_objects_without_the_deleted_ones()
        Ins("map_view_objects", "map_view_id,record_type,record_id,name,exclude_from_details,deleted_at", 1, 3, 3, "", False, "2024-05-02 08:00:00")
        Assert.Equal({1, 2, 3}, NewApi().GetMapViewObjects(1).Select(Function(o) o.id))
    End Sub

    <Fact>
    Public Sub ListUpdatedHandler_applies_inserted_updated_and_removed_ids()
        Dim api = NewApi(), sErr As String = ""
        Ins("zones", "name,parent_zone_id", "Annex", 1)
        Db.UpdateRecord({"name"}.ToList, {CObj("Campus")}.ToList, "zones", "id", "", 1, Nothing, Nothing, sErr, False)
        ' Inserted {4}, updated {1}, removed {3}: the new Annex and the renamed Site are read
        ' again and Room is dropped.
        api.ListUpdatedHandler("zones", 3, New List(Of Integer) From {4}, New List(Of Integer) From {1}, New List(Of Integer) From {3})
        Assert.Equal("Annex", api.htAllZones(4).name)
        Assert.Equal("Campus", api.htAllZones(1).name)
        Assert.False(api.htAllZones.ContainsKey(3))
        ' Room's two users no longer count towards Site.
        Assert.Equal(2, api.GetZoneOccupancyCount(1))
    End Sub
End Class
