' Shows a map view's live data in a docked window: a list of summaries, a list of muster readers
' with their granted and rejected scan counts, a list of zones with their occupancy, and a muster
' stopwatch. Load builds every list from the shared API. ListUpdatedHandler then takes change
' notices for named tables, updates the cached records and sets dirty flags. SynchDoneHandler
' later acts on those flags and rebuilds only what changed. Both handlers pass themselves to the
' UI thread before touching controls, and muster changes restart or stop the timer.
Imports System.ComponentModel
Imports BrightIdeasSoftware
Imports AdvancedDataGridView
Imports Ralvaria.Models
Imports Ralvaria.Utilities.Generic
Imports Ralvaria.Controls.Generic

Public Class frmMapViewsDataView
	''' <summary>
	''' Raised on a double-click in the muster reader or zone list, with the row's record type and
	''' the id of the reader or zone it wraps.
	''' </summary>
	Public Event ShowRecordDetails(rt As MapViewObjectData.RecordType, id As Integer)
	''' <summary>
	''' Raised by the Finish Muster button with the map view's muster_site_id.
	''' </summary>
	Public Event FinishMuster As FinishMusterEventHandler
	Public Function GetMapViewID() As Integer
		Return m_mapView.id
	End Function
	''' <summary>
	''' Row model for the zone list. The name comes from the map view object when it is non-empty
	''' and from the zone record otherwise.
	''' </summary>
	Private Class ZoneDisplayObject
		Public Property zone As ZoneData
		Private m_sNameOverride As String = ""
		Public Property color As Color
		Public ReadOnly Property name As String
			Get
				Return If(m_sNameOverride <> "", m_sNameOverride, zone.name)
			End Get
		End Property
		Public Property zone_occupancy As Integer
		Public Sub New(sName As String, z As ZoneData, c As Color, occupancy As Integer)
			m_sNameOverride = sName
			zone = z
			color = c
			zone_occupancy = occupancy
		End Sub
	End Class
	''' <summary>
	''' Row model for the muster reader list. RefreshAllDataViews changes its counts in place. For
	''' example, 12 granted and 3 rejected scans give a total_scan_count of 15.
	''' </summary>
	Private Class MusterReaderDisplayObject
		Private m_sNameOverride As String = ""
		Public Property reader As ReaderData
		Public Property color As Color
		Public ReadOnly Property name As String
			Get
				If m_sNameOverride <> "" Then
					Return m_sNameOverride
				Else
					Return reader.name
				End If
			End Get
		End Property
		Public Property granted_scan_count As Integer = 0
		Public Property rejected_count As Integer = 0
		Public ReadOnly Property total_scan_count As Integer
			Get
				Return granted_scan_count + rejected_count
			End Get
		End Property
		Public Sub New(sName As String, rdr As ReaderData, c As Color, scan_count As Integer, rejected_count As Integer)
			m_sNameOverride = sName
			reader = rdr
			color = c
			granted_scan_count = scan_count
			Me.rejected_count = rejected_count
		End Sub
	End Class


	Public Delegate Sub ListUpdatedHandlerDelegate(sList As String, iCount As Integer, lstInserted As List(Of Integer), lstupdated As List(Of Integer), lstRemoved As List(Of Integer))
	Public Delegate Sub SynchDoneHandlerdelegate()

	Public Delegate Sub FinishMusterEventHandler(iSiteID As Integer)


	''' <summary>
	''' Starts True and is cleared only at the end of Load.
	''' </summary>
	Private m_bLoading As Boolean = True
	Private m_mapView As MapViewData = Nothing
	Private m_sharedAPI As XPEAPIAndDatabaseInterface = Nothing
	''' <summary>
	''' Holds the map view objects of this view keyed by their id. It is rebuilt by LoadAllDetails
	''' and kept current by ListUpdatedHandler.
	''' </summary>
	Private m_htSelecteMapViewObjects As New Hashtable
	''' <summary>
	''' Holds the summaries keyed by id, so that RemoveMapViewSummary can find the list row for an
	''' id that has been removed.
	''' </summary>
	Private m_htSelecteMapViewSummaries As New Hashtable
	Private m_htAllMusterActivities As New Hashtable
	Private m_htUserOccupancy As New Hashtable

	''' <summary>
	''' Changes to any of these tables set m_bDetailsChanged, so the reader and zone lists are
	''' rebuilt after the next sync.
	''' </summary>
	Private lstTablesForcingUpdates As New List(Of String)(New String() {"readers", "zones", "map_views", "map_view_objects", "users_last_zone"})

	''' <summary>
	''' Dirty flags set while change notices arrive and cleared by SynchDoneHandler once it has
	''' reloaded.
	''' </summary>
	Private m_bDetailsChanged As Boolean = False
	Private m_bSummaryReload As Boolean = False
	''' <summary>
	''' Earliest timestamp among the current muster activities. It is Nothing whenever no muster is
	''' running.
	''' </summary>
	Private m_musterStartTime As Date? = Nothing

	Public Sub New(api As XPEAPIAndDatabaseInterface, mapView As MapViewData)
		InitializeComponent()
		m_mapView = mapView
		m_sharedAPI = api
	End Sub

	''' <summary>
	''' Adds the map view id, for example ",42", so that each map view's window gets its own persist
	''' string.
	''' </summary>
	Protected Overrides Function GetPersistString() As String
		Return MyBase.GetPersistString & "," & GetMapViewID.ToString
	End Function

	''' <summary>
	''' Lists are filled before the title is set and before the loading flag is cleared.
	''' RunMusterTimer can start the stopwatch straight away.
	''' </summary>
	Private Sub frmMapViewsDataView_Load(sender As Object, e As EventArgs) Handles Me.Load
		LoadAllDetails()
		RunMusterTimer()
		Me.Text = m_mapView.name
		m_bLoading = False
	End Sub

	''' <summary>
	''' Ctrl+wheel changes the form font in steps of 2 points, only while the size is below 17 or
	''' above 8.25. For example, starting from 8.25, five steps up reach 18.25 and further growth
	''' stops.
	''' </summary>
	Public Sub ZoomIn(sender As Object, e As MouseEventArgs) Handles Me.MouseWheel
		If (ModifierKeys = Keys.Control) Then
			Dim fontsize As Single = Font.Size
			Dim fontSizeMin As Single = 8.25
			Dim fontSizeMax As Single = 17
			If (e.Delta > 0) Then
				If (fontsize < fontSizeMax) Then
					Font = New Font(Font.FontFamily.ToString, fontsize + 2, Font.Style)
				End If
			Else
				If (fontsize > fontSizeMin) Then
					Font = New Font(Font.FontFamily.ToString, fontsize - 2, Font.Style)
				End If
			End If
		End If
	End Sub
	''' <summary>
	''' Clears the list first. The cache is reset only when the fetch returns a list, so after a
	''' failed fetch the list is empty but the old cache entries remain.
	''' </summary>
	Private Sub UpdateAllSummaries()
		olvSummaries.ClearObjects()
		Dim sError As String = ""
		Dim lstSummaries As List(Of MapViewSummaryData) = m_sharedAPI.GetMapViewSummaries(m_mapView.id, sError)
		If lstSummaries IsNot Nothing Then
			m_htSelecteMapViewSummaries.Clear()
			olvSummaries.UpdateObjects(lstSummaries)
			For Each m As MapViewSummaryData In lstSummaries
				m_htSelecteMapViewSummaries(m.id) = m
			Next
		End If
	End Sub
	''' <summary>
	''' Rebuilds the muster reader and zone lists from this view's objects, skipping any marked
	''' exclude_from_details. RecordData is looked up in the shared reader and zone tables. A row is
	''' added only when that lookup finds a record.
	''' </summary>
	Private Sub LoadAllDetails(Optional bSummaries As Boolean = True)
		If bSummaries Then
			UpdateAllSummaries()
		End If
		m_htSelecteMapViewObjects.Clear()
		olvMusterReaders.ClearObjects()
		olvZones.ClearObjects()
		Dim sError As String = ""
		Dim lstMusterActivities As List(Of MusterActivityData) = m_sharedAPI.GetMusterActivities(m_mapView.muster_site_id, sError)
		Dim lstMapViewObjects As List(Of MapViewObjectData) = m_sharedAPI.GetMapViewObjects(m_mapView.id)
		If lstMapViewObjects IsNot Nothing Then
			For Each m As MapViewObjectData In lstMapViewObjects
				If m.exclude_from_details = False Then
					m_htSelecteMapViewObjects(m.id) = m
					If m.record_type = MapViewObjectData.RecordType.rtReader Then
						m.RecordData = m_sharedAPI.htAllReaders(m.record_id)
					ElseIf m.record_type = MapViewObjectData.RecordType.rtMusterReader Then
						m.RecordData = m_sharedAPI.htAllReaders(m.record_id)
						If m.RecordData IsNot Nothing Then
							' Scan counts are read per reader at build time. RefreshAllDataViews
							' later refreshes them without rebuilding the rows.
							Dim iGrantedScanCount As Integer = m_sharedAPI.GetMusterScanCountForReader(m.RecordData)
							Dim iRejectedCount As Integer = m_sharedAPI.GetMusterScanRejectCountForReader(m.RecordData)
							olvMusterReaders.AddObject(New MusterReaderDisplayObject(m.name, m.RecordData, Color.FromArgb(m.foreColor), iGrantedScanCount, iRejectedCount))
						End If
					ElseIf m.record_type = MapViewObjectData.RecordType.rtZone Then
						m.RecordData = m_sharedAPI.htAllZones(m.record_id)
						Dim z As ZoneData = m.RecordData
						If z Is Nothing = False Then
							Dim zoneOccupancy As Integer = m_sharedAPI.GetZoneOccupancyCount(z.id)
							olvZones.AddObject(New ZoneDisplayObject(m.name, m.RecordData, Color.FromArgb(m.foreColor), zoneOccupancy))
						End If
					End If

				End If
			Next
			olvZones.Sort(colName, SortOrder.Ascending)

			' An empty list has its half of the split container collapsed and hidden, so the other
			' list fills the space. If both are empty, both halves collapse.
			If olvMusterReaders.Items.Count = 0 Then
				splitContainterZonesMusterReaders.Panel1Collapsed = True
				splitContainterZonesMusterReaders.Panel1.Hide()
			Else
				splitContainterZonesMusterReaders.Panel1Collapsed = False
				splitContainterZonesMusterReaders.Panel1.Show()
			End If

			If olvZones.Items.Count = 0 Then
				splitContainterZonesMusterReaders.Panel2Collapsed = True
				splitContainterZonesMusterReaders.Panel2.Hide()
			Else
				splitContainterZonesMusterReaders.Panel2Collapsed = False
				splitContainterZonesMusterReaders.Panel2.Show()

			End If
		End If
		' The finish-muster panel is shown only for views tied to a muster site, that is, an id
		' greater than 0.
		pnlFinishMuster.Visible = (m_mapView.muster_site_id > 0)

	End Sub
	Private Sub UpdateMapViewSummary(m As MapViewSummaryData)
		olvSummaries.UpdateObject(m)
	End Sub
	Private Sub RemoveMapViewSummary(mID As Integer)
		olvSummaries.RemoveObject(m_htSelecteMapViewSummaries(mID))
	End Sub
	''' <summary>
	''' Counts come from the shared API per reader. Zones and summaries are only redrawn, not
	''' re-queried.
	''' </summary>
	Private Sub RefreshAllDataViews()
		For Each obj As MusterReaderDisplayObject In olvMusterReaders.Objects
			Dim rdr As ReaderData = obj.reader

			obj.granted_scan_count = m_sharedAPI.GetMusterScanCountForReader(rdr)
			obj.rejected_count = m_sharedAPI.GetMusterScanRejectCountForReader(rdr)
		Next
		olvMusterReaders.Refresh()
		olvZones.Refresh()
		olvSummaries.Refresh()

	End Sub
	''' <summary>
	''' Called from outside the UI thread, so it re-posts itself with BeginInvoke and returns.
	''' Records are fetched one at a time, and only those whose map_view_id matches this view are
	''' kept.
	''' </summary>
	Public Sub ListUpdatedHandler(sList As String, iCount As Integer, lstInserted As List(Of Integer), lstupdated As List(Of Integer), lstRemoved As List(Of Integer))
		If InvokeRequired Then
			BeginInvoke(New ListUpdatedHandlerDelegate(AddressOf ListUpdatedHandler), sList, iCount, lstInserted, lstupdated, lstRemoved)
			Exit Sub
		Else
			Dim sError As String = ""
			If sList = "map_view_objects" Then
				For Each i As Integer In lstInserted
					Dim m As MapViewObjectData = m_sharedAPI.GetRecord(Of MapViewObjectData)(i, "")
					If m IsNot Nothing AndAlso m.map_view_id = m_mapView.id Then
						m_htSelecteMapViewObjects(i) = m
					End If
				Next
				For Each i As Integer In lstupdated
					Dim m As MapViewObjectData = m_sharedAPI.GetRecord(Of MapViewObjectData)(i, "")
					If m IsNot Nothing AndAlso m.map_view_id = m_mapView.id Then
						m_htSelecteMapViewObjects(i) = m
					End If
				Next
				For Each i As Integer In lstRemoved

					If m_htSelecteMapViewObjects.ContainsKey(i) Then
						m_htSelecteMapViewObjects.Remove(i)
					End If
				Next
			ElseIf sList = "map_view_summaries" Then
				For Each i As Integer In lstInserted
					Dim m As MapViewSummaryData = m_sharedAPI.GetRecord(Of MapViewSummaryData)(i, "")
					If m IsNot Nothing AndAlso m.map_view_id = m_mapView.id Then
						m_htSelecteMapViewSummaries(i) = m
						' A summary row is added or updated only when its result is computed
						' successfully, but it is cached either way.
						If m_sharedAPI.GetMapViewSummaryResult(m, sError) Then
							olvSummaries.AddObject(m)
						End If
					End If
				Next
				For Each i As Integer In lstupdated
					Dim m As MapViewSummaryData = m_sharedAPI.GetRecord(Of MapViewSummaryData)(i, "")
					If m IsNot Nothing AndAlso m.map_view_id = m_mapView.id Then
						m_htSelecteMapViewSummaries(i) = m
						If m_sharedAPI.GetMapViewSummaryResult(m, sError) Then
							UpdateMapViewSummary(m)
						End If
					End If
				Next
				For Each i As Integer In lstRemoved

					RemoveMapViewSummary(i)
					If m_htSelecteMapViewSummaries.ContainsKey(i) Then
						m_htSelecteMapViewSummaries.Remove(i)
					End If
				Next
			ElseIf sList = "map_views" Then
				For Each i As Integer In lstupdated
					If i = m_mapView.id Then
						' If the fetch returns Nothing, the current view record is kept.
						m_mapView = If(m_sharedAPI.GetRecord(Of MapViewData)(i, ""), m_mapView)
						Me.Text = m_mapView.name
					End If
				Next
				For Each i As Integer In lstRemoved
					If i = m_mapView.id Then
						' The loop stops here because the form is closing once its map view has
						' been deleted.
						Me.Close()
						Exit Sub
					End If
				Next
			ElseIf sList = "muster_activities" Then
				Dim lstMusterActivities As List(Of MusterActivityData) = m_sharedAPI.GetMusterActivities(m_mapView.muster_site_id, sError)
				RefreshAllDataViews()
			End If

			' RecordData is looked up again for every cached object, so that inserted or updated
			' objects point at the latest reader or zone records.
			For Each m As MapViewObjectData In m_htSelecteMapViewObjects.Values
				If m IsNot Nothing Then
					If m.record_type = MapViewObjectData.RecordType.rtReader OrElse
						m.record_type = MapViewObjectData.RecordType.rtMusterReader Then
						m.RecordData = m_sharedAPI.htAllReaders(m.record_id)
					ElseIf m.record_type = MapViewObjectData.RecordType.rtZone Then
						m.RecordData = m_sharedAPI.htAllZones(m.record_id)
					End If
				End If
			Next


			If lstTablesForcingUpdates.Contains(sList) Then
				m_bDetailsChanged = True
			End If
			' Summaries are reloaded after every notice, whatever the table.
			m_bSummaryReload = True
			If sList = "muster_activities" Then
				RunMusterTimer()
			End If
		End If
	End Sub
	''' <summary>
	''' Applies the deferred reloads once a sync finishes, so several notices cause one rebuild.
	''' LoadAllDetails is passed False because the summary flag handles summaries on its own.
	''' </summary>
	Public Sub SynchDoneHandler()
		If InvokeRequired Then
			BeginInvoke(New SynchDoneHandlerdelegate(AddressOf SynchDoneHandler))
			Exit Sub
		Else
			If m_bDetailsChanged Then
				LoadAllDetails(False)
				m_bDetailsChanged = False
			End If
			If m_bSummaryReload Then
				UpdateAllSummaries()
				m_bSummaryReload = False
			End If
		End If

	End Sub
	''' <summary>
	''' The start time is set only when none is stored yet, so later refreshes during the same
	''' muster keep it. For example, activities at 10:05 and 09:50 give a start of 09:50. An empty
	''' or missing list stops the timer and clears the start.
	''' </summary>
	Private Sub RunMusterTimer()
		Dim sError As String = ""
		Dim lstMusterActivities As List(Of MusterActivityData) = m_sharedAPI.GetMusterActivities(m_mapView.muster_site_id, sError)
		If lstMusterActivities Is Nothing OrElse lstMusterActivities.Count = 0 Then
			StopMusterTimer()
		Else
			If m_musterStartTime Is Nothing Then
				Dim dtStart As Date
				dtStart = lstMusterActivities.First.timestamp
				For Each m As MusterActivityData In lstMusterActivities
					If m.timestamp < dtStart Then
						dtStart = m.timestamp
					End If
				Next
				m_musterStartTime = dtStart

				StartMusterTimer()
			End If
		End If
	End Sub
	Private Sub StartMusterTimer()
		btnFinishMuster.Enabled = True
		tmrMusterTimer.Enabled = True
	End Sub
	Private Sub StopMusterTimer()
		btnFinishMuster.Enabled = False
		tmrMusterTimer.Enabled = False
		' Clearing the start lets the next muster compute a new earliest timestamp.
		m_musterStartTime = Nothing
	End Sub

	''' <summary>
	''' Elapsed time is measured from the current UTC time. For example, 26.5 hours displays as "01
	''' days 02:30:00", and 3.25 hours as "03:15:00".
	''' </summary>
	Private Sub tmrMusterTimer_Tick(sender As Object, e As EventArgs) Handles tmrMusterTimer.Tick

		If m_musterStartTime Is Nothing = False Then
			Dim dtToday As Date = Now.ToUniversalTime
			Dim dtDiff As TimeSpan = dtToday - m_musterStartTime
			If dtDiff.TotalHours > 24 Then
				lblStopWatch.Text = dtDiff.ToString("dd\ \d\a\y\s\ hh\:mm\:ss")
			Else
				lblStopWatch.Text = dtDiff.ToString("hh\:mm\:ss")
			End If
		End If
	End Sub
	Private Sub btnFinishMuster_Click(sender As Object, e As EventArgs) Handles btnFinishMuster.Click
		RaiseEvent FinishMuster(Me.m_mapView.muster_site_id)
	End Sub

	Private Sub ResetMusterView()

	End Sub
	Private Sub olvZones_FormatCell(sender As Object, e As FormatCellEventArgs) Handles olvZones.FormatCell

	End Sub
	Private Sub olvMusterReaders_FormatCell(sender As Object, e As FormatCellEventArgs) Handles olvMusterReaders.FormatCell
		Dim ReaderObj As MusterReaderDisplayObject = e.Model
	End Sub
	Private Sub olvSummaries_FormatCell(sender As Object, e As FormatCellEventArgs) Handles olvSummaries.FormatCell

	End Sub

	Private Sub frmMapViewsDataView_Resize(sender As Object, e As EventArgs) Handles Me.Resize

	End Sub
	''' <summary>
	''' Spreads the list height across the rows, up to 256 pixels each. For example, 300 pixels with
	''' 4 rows gives 75. A result below 20 pixels, or an empty list, gives -1.
	''' </summary>
	Private Sub ResizeRowsToFit()
		Dim iHeight As Integer = -1
		If olvSummaries.Items.Count > 0 Then
			iHeight = olvSummaries.Height \ olvSummaries.Items.Count
		End If
		If iHeight < 20 Then
			iHeight = -1
		End If
		If iHeight > 256 Then
			iHeight = 256
		End If
		olvSummaries.RowHeight = iHeight
	End Sub
	''' <summary>
	''' The display is reset to zeros only while no muster is running.
	''' </summary>
	Private Sub lblStopWatch_DoubleClick(sender As Object, e As EventArgs) Handles lblStopWatch.DoubleClick
		If m_musterStartTime Is Nothing Then
			lblStopWatch.Text = "00:00:00"
		End If
	End Sub
	Private Sub olvSummaries_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles olvSummaries.MouseDoubleClick


	End Sub

	Private Sub olvMusterReaders_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles olvMusterReaders.MouseDoubleClick
		' Uses the selected row rather than the position that was clicked. Nothing happens when no
		' row is selected or its reader is missing.
		Dim DisplayObj As MusterReaderDisplayObject = CType(Me.olvMusterReaders.SelectedObject, MusterReaderDisplayObject)
		If DisplayObj IsNot Nothing AndAlso DisplayObj.reader IsNot Nothing Then
			RaiseEvent ShowRecordDetails(MapViewObjectData.RecordType.rtMusterReader, DisplayObj.reader.id)
		End If
	End Sub
	Private Sub olvZones_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles olvZones.MouseDoubleClick
		Dim DisplayObj As ZoneDisplayObject = Me.olvZones.SelectedObject
		If DisplayObj IsNot Nothing AndAlso DisplayObj.zone IsNot Nothing Then

			RaiseEvent ShowRecordDetails(MapViewObjectData.RecordType.rtZone, DisplayObj.zone.id)
		End If

	End Sub
End Class
