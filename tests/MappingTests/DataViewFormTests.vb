''' <summary>
''' Drives frmMapViewsDataView over the fixture's view 1, reading its summaries, zones and muster
''' readers lists as text, then checking them again after each ListUpdatedHandler call followed by
''' SynchDoneHandler.
''' </summary>
Public Class DataViewFormTests
    Inherits MapDbTest

    ''' <summary>
    ''' Finds the named ObjectListView anywhere in the form's control tree and renders each shown
    ''' row as its cells joined by commas, rows joined by "|".
    ''' </summary>
    Private Shared Function Rows(f As Form, sList As String) As String
        Dim lv As BrightIdeasSoftware.ObjectListView = f.Controls.Find(sList, True).Single
        ' The list's model objects are exactly the rows shown.
        Assert.Equal(lv.Items.Count, lv.Objects.Cast(Of Object).Count)
        Return String.Join("|", lv.Items.Cast(Of ListViewItem).Select(Function(i) String.Join(",", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))))
    End Function

    <Fact>
    Public Sub Lists_the_views_summaries_zones_and_muster_readers_and_follows_a_sync()
        Dim api = NewApi()
        Using f As New frmMapViewsDataView(api, api.lstMapViewData(0))
            f.Show()
            Assert.Equal("Readers,2|Zones,3", Rows(f, "olvSummaries"))
            ' Only Building is listed, since Site is placed with exclude_from_details; its 3
            ' counts its own user and Room's two.
            Assert.Equal("Building,3", Rows(f, "olvZones"))
            ' Gate A, placed as "Muster point": 1 granted and 1 rejected scan at site 7, the third
            ' column being their sum.
            Assert.Equal("Muster point,1,1,2", Rows(f, "olvMusterReaders"))

            Ins("readers", "name", "Gate C")
            Ins("map_view_objects", "map_view_id,record_type,record_id,name,exclude_from_details", 1, 3, 3, "", False)
            f.ListUpdatedHandler("map_view_objects", 1, New List(Of Integer) From {4}, New List(Of Integer), New List(Of Integer))
            f.SynchDoneHandler()
            ' Readers rises to 3 with Gate C as the summary queries run again; the new object
            ' places Room, shown by the zone's name because its own name is empty.
            Assert.Equal("Readers,3|Zones,3", Rows(f, "olvSummaries"))
            Assert.Equal("Building,3|Room,2", Rows(f, "olvZones"))
            Assert.Equal("Muster point,1,1,2", Rows(f, "olvMusterReaders"))

            Ins("muster_activities", "muster_site_id,reader_id,timestamp", 7, 1, "2024-05-01 10:04:00")
            f.ListUpdatedHandler("muster_activities", 1, New List(Of Integer) From {5}, New List(Of Integer), New List(Of Integer))
            f.SynchDoneHandler()
            ' The new granted scan for reader 1 gives 2 granted, 1 rejected, 3 in all.
            Assert.Equal("Muster point,2,1,3", Rows(f, "olvMusterReaders"))
        End Using
    End Sub
End Class
