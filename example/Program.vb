''' <summary>
''' The example host: opens the local database and the sync client, then shows a small main window
''' with the sync commands and one map view window per synced map view.
''' </summary>
Public Class Program
    Inherits Form

    ''' <summary>
    ''' ShowStatus and OpenMapViews marshal themselves to the UI thread, so the Handles methods
    ''' below can call them from whatever thread raises the event.
    ''' </summary>
    Private WithEvents m_sync As cDatabaseSync
    Private m_api As XPEAPIAndDatabaseInterface
    ''' <summary>
    ''' Holds one window per map view id. Closing a window removes its entry, so a later sync can
    ''' open that view again.
    ''' </summary>
    Private ReadOnly m_views As New Dictionary(Of Integer, frmMapViewsDataView)
    Private ReadOnly m_status As New Label With {.Dock = DockStyle.Bottom, .Height = 40}

    <STAThread>
    Public Shared Sub Main()
        Application.EnableVisualStyles()
        ' The database goes in the per-user application data folder, created if missing. If
        ' Initialize fails, its error is shown and no window opens.
        Dim sync As New cDatabaseSync("1.0", New ExampleSyncDB(GetAndCreateAppDataPath(True)), New cSettings, False)
        Dim sErr As String = ""
        If Not sync.Initialize(sErr) Then
            MessageBox.Show(sErr, "Ralvaria Example")
            Return
        End If
        Application.Run(New Program(sync))
    End Sub

    Public Sub New(sync As cDatabaseSync)
        Text = "Ralvaria Example"
        Size = New Size(420, 160)
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Fill}
        AddButton(buttons, "Settings", Sub() m_sync.OpenSettings(False))
        AddButton(buttons, "Sync now", Sub() m_sync.SyncNow())
        AddButton(buttons, "Sync log", Sub() m_sync.ToggleSyncLog())
        Controls.Add(buttons)
        Controls.Add(m_status)
        ' The button lambdas read m_sync only when clicked, so assigning it after AddButton is
        ' enough.
        m_sync = sync
        m_api = New XPEAPIAndDatabaseInterface(sync.GetDatabase(""), Nothing)
        ' Until Shown, OpenMapViews would return early because no handle exists yet.
        AddHandler Shown, Sub() OpenMapViews()
    End Sub

    Private Sub AddButton(panel As FlowLayoutPanel, sText As String, onClick As Action)
        Dim b As New Button With {.Text = sText, .AutoSize = True}
        AddHandler b.Click, Sub() onClick()
        panel.Controls.Add(b)
    End Sub

    Private Sub ShowStatus(sText As String)
        ' Without a handle, BeginInvoke would throw, so the text is dropped.
        If Not IsHandleCreated Then Return
        If InvokeRequired Then
            BeginInvoke(New Action(Of String)(AddressOf ShowStatus), sText)
        Else
            m_status.Text = sText
        End If
    End Sub

    ''' <summary>Opens a window for each map view that has none yet.</summary>
    Private Sub OpenMapViews()
        If Not IsHandleCreated Then Return
        If InvokeRequired Then
            BeginInvoke(New Action(AddressOf OpenMapViews))
            Return
        End If
        ' The loop runs over a copy of the list. Ids already in m_views are skipped, so repeated
        ' calls open only views that are new.
        For Each mv As MapViewData In m_api.lstMapViewData.ToList()
            If m_views.ContainsKey(mv.id) Then Continue For
            Dim frm As New frmMapViewsDataView(m_api, mv)
            AddHandler frm.FinishMuster, AddressOf OnFinishMuster
            AddHandler frm.ShowRecordDetails, AddressOf OnShowRecordDetails
            ' The lambda captures this iteration's mv, so each window removes its own id.
            AddHandler frm.FormClosed, Sub() m_views.Remove(mv.id)
            m_views(mv.id) = frm
            frm.Show()
        Next
    End Sub

    Private Sub OnFinishMuster(iSiteID As Integer)
        Dim sErr As String = ""
        ' The same sErr receives an error from either GetDatabase or EnqueueRequest, and a False
        ' result shows it.
        If Not m_sync.EnqueueRequest(m_sync.GetDatabase(sErr), New FinishMusterRequest(iSiteID), Nothing, Nothing, sErr, Date.UtcNow) Then
            MessageBox.Show(sErr, Text)
        End If
    End Sub

    Private Sub OnShowRecordDetails(rt As MapViewObjectData.RecordType, id As Integer)
        ' Zone records come from htAllZones and every other record type from htAllReaders. A
        ' lookup that yields no record is reported instead of read.
        Dim record As Object = If(rt = MapViewObjectData.RecordType.rtZone, m_api.htAllZones(id), m_api.htAllReaders(id))
        MessageBox.Show(If(record Is Nothing, "Record " & id & " not found", CStr(record.name)), rt.ToString())
    End Sub

    ''' <summary>
    ''' m_api handles the change before any window does. The windows are iterated over a copy of the
    ''' dictionary's values.
    ''' </summary>
    Private Sub m_sync_ListUpdated(sList As String, iCount As Integer, lstInserted As List(Of Integer), lstupdated As List(Of Integer), lstRemoved As List(Of Integer)) Handles m_sync.ListUpdated
        m_api.ListUpdatedHandler(sList, iCount, lstInserted, lstupdated, lstRemoved)
        For Each frm In m_views.Values.ToList()
            frm.ListUpdatedHandler(sList, iCount, lstInserted, lstupdated, lstRemoved)
        Next
    End Sub

    ''' <summary>
    ''' Each window is told first. Then OpenMapViews opens windows for map views that this sync
    ''' added.
    ''' </summary>
    Private Sub m_sync_SyncDone() Handles m_sync.SyncDone
        For Each frm In m_views.Values.ToList()
            frm.SynchDoneHandler()
        Next
        ShowStatus("Sync done " & Date.Now.ToLongTimeString())
        OpenMapViews()
    End Sub

    Private Sub m_sync_SyncMessage(sMsg As String) Handles m_sync.SyncMessage
        ShowStatus(sMsg)
    End Sub

    Private Sub m_sync_QueueThreadUpdated(iSize As Integer) Handles m_sync.QueueThreadUpdated
        ShowStatus("Queued activities: " & iSize)
    End Sub

    Private Sub m_sync_WebsocketConnected() Handles m_sync.WebsocketConnected
        ShowStatus("Reader stream connected")
    End Sub

    Private Sub m_sync_WebsocketDisconnected() Handles m_sync.WebsocketDisconnected
        ShowStatus("Reader stream disconnected")
    End Sub

    Private Sub m_sync_InvalidCredential() Handles m_sync.InvalidCredential
        ShowStatus("The server refused the credential: open Settings to connect again")
    End Sub

End Class
