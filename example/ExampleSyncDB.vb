''' <summary>
''' The host's part of cSyncDB: its migration version, its (so far empty) migration steps, and the
''' tables the map view window reads, enabled beside those the client enables itself.
''' </summary>
Public Class ExampleSyncDB
    Inherits cSyncDB

    Public Sub New(sPath As String)
        MyBase.New(sPath)
        For Each t As GenericTable In {m_AllTables.zones, m_AllTables.map_views, m_AllTables.map_view_objects, m_AllTables.map_view_summaries,
                                       m_AllTables.muster_activities, m_AllTables.users_last_zone, m_AllTables.reader_locations}
            t.IsEnabled = True
        Next
    End Sub

    Protected Overrides Function GetMigrationVersion() As Integer
        Return 1
    End Function

    Protected Overrides Function RunMigration(iDbVersion As Integer, ByRef sErr As String) As Boolean
        Return True
    End Function

End Class

''' <summary>The request the example queues when a map view window finishes a muster.</summary>
Public Class FinishMusterRequest
    Inherits cBaseRequest
    Private ReadOnly m_iSiteID As Integer

    Public Sub New(iSiteID As Integer)
        m_iSiteID = iSiteID
    End Sub

    Public Overrides Function GetRequestName() As String
        Return "finish_muster"
    End Function

    Public Overrides Function GetMessageContent() As String
        Return "muster_site_id=" & m_iSiteID
    End Function

End Class
