' Gives map screens one access layer over either the XPressEntry API or a direct database
' connection, chosen once in the constructor by whether an API object is supplied. The constructor
' fills in-memory caches of map views, readers, zones, reader locations and per-zone user sets.
' ListUpdatedHandler keeps those caches current from change notifications by re-reading each
' changed record through GetRecord. GetRecordList and GetRecord load records generically: they
' find the table through a ParentTable attribute on the model type and build each row with that
' type's DataRow constructor. Occupancy and muster counts are answered from the caches, and the
' muster counts read only the list stored by the last GetMusterActivities call, so they stay zero
' until that method runs.
Imports System.Data.Common
Imports System.Reflection
Imports Ralvaria.Controls
Imports Ralvaria.Models
Imports Ralvaria.Utilities
Imports XPressEntry



Public Class XPEAPIAndDatabaseInterface

    ''' <summary>
    ''' The constructor pairs this flag with whichever of m_db or m_api it assigns, and every data
    ''' method branches on it. Changing the flag afterward would point those methods at the field
    ''' that is still Nothing.
    ''' </summary>
    Public bUseAPI As Boolean = False
    Dim m_db As cDb = Nothing
    Dim m_api As IXPressEntryAPI = Nothing

    Public ReadOnly Property API() As IXPressEntryAPI
        Get
            Return m_api
        End Get
    End Property
    ''' <summary>
    ''' Readers and zones are keyed by id. Reader locations are keyed by reader_id, so only one
    ''' location per reader survives. userZones maps a zone id to a HashSet of the user ids
    ''' currently in that zone.
    ''' </summary>
    Public htAllReaders As New Hashtable(), htAllZones As New Hashtable(), htReaderLocations As New Hashtable(), userZones As New Hashtable()
    Public lstMapViewData As New List(Of MapViewData)
    Public lstAllMusterActivities As New List(Of MusterActivityData)
    ''' <summary>
    ''' Each lookup uses an empty list when GetRecordList returns Nothing, so a failed read leaves
    ''' that cache empty instead of throwing. sErr is reused by every call and is not returned.
    ''' </summary>
    Private Sub LoadLookupLists()
        Dim sErr As String = ""
        Dim lst As List(Of BaseData) = If(GetRecordList(Of MapViewData)(sErr), New List(Of BaseData))
        lstMapViewData = New List(Of MapViewData)

        For Each b As BaseData In lst
            lstMapViewData.Add(b)
        Next
        For Each p As BaseData In If(GetRecordList(Of ReaderData)(sErr), New List(Of BaseData))
            htAllReaders(p.id) = p
        Next
        For Each z As BaseData In If(GetRecordList(Of ZoneData)(sErr), New List(Of BaseData))
            htAllZones(z.id) = z
        Next
        For Each rl As ReaderLocationData In If(GetRecordList(Of ReaderLocationData)(sErr), New List(Of BaseData))
            htReaderLocations(rl.reader_id) = rl
        Next

        ' User last-zone rows are read from users_last_zone by override and folded into userZones
        ' one at a time, so each user ends up in the zone of its last row.
        Dim ut As List(Of BaseData) = If(GetRecordList(Of UserLastZoneData)(sErr, "users_last_zone"), New List(Of BaseData))
        For Each ulz As UserLastZoneData In ut
            UpdateUserZone(ulz)
        Next

    End Sub
    ''' <summary>
    ''' A non-Nothing api wins even when db is also given, and the db is then ignored.
    ''' LoadLookupLists runs last because it needs the chosen backend.
    ''' </summary>
    Public Sub New(db As cDb, api As IXPressEntryAPI)
        If api IsNot Nothing Then
            m_api = api
            bUseAPI = True
        Else
            m_db = db
            bUseAPI = False
        End If
        LoadLookupLists()
    End Sub

    ''' <summary>
    ''' On the database path, m is filled in place by writing its query_result_value. On the API
    ''' path, m and sErr go to GetMapViewSummary and its Boolean is returned. A Nothing request or
    ''' an empty query_sql fails before any backend call.
    ''' </summary>
    Public Function GetMapViewSummaryResult(ByRef m As MapViewSummaryData, ByRef sErr As String) As Boolean
        Dim bResult As Boolean = True
        If m Is Nothing Then
            sErr = "Empty Summary Request"
            Return False
        End If
        If String.IsNullOrEmpty(m.query_sql) Then
            sErr = "Empty Summary Query"
            Return False

        End If
        Try
            If bUseAPI = False Then

                m.query_result_value = m_db.ExecuteScalarQuery(m.query_sql, "", Nothing, Nothing, "")
            Else
                bResult = m_api.GetMapViewSummary(m, sErr)
            End If
        Catch ex As Exception
            sErr = GetExceptionText(ex, 25)
            bResult = False
        End Try
        Return bResult

    End Function

    ''' <summary>
    ''' Counts users in this zone plus, recursively, every zone whose parent_zone_id is this one.
    ''' Example: zone 1 with 3 users, child zone 2 with 2 users and grandchild zone 4 with 1 user
    ''' returns 3 + 2 + 1 = 6. A zone with no user set counts 0 but still recurses into its
    ''' children.
    ''' </summary>
    Public Function GetZoneOccupancyCount(iZoneID As Integer) As Integer
        Dim iCount As Integer = 0
        If userZones.ContainsKey(iZoneID) Then
            iCount = userZones.Item(iZoneID).Count
        End If

        For Each k As Object In htAllZones.Keys
            Dim zd As ZoneData = htAllZones.Item(k)
            ' Entries can be Nothing when a zone reload in ListUpdatedHandler failed to read, so
            ' they are skipped.
            If zd IsNot Nothing Then
                If zd.parent_zone_id = iZoneID Then
                    iCount += GetZoneOccupancyCount(zd.id)
                End If
            End If
        Next
        Return iCount
    End Function

    ''' <summary>
    ''' Counts granted scans at this reader in the cached muster list. The reject count below takes
    ''' the other branch of entry_granted, so the two sum to all cached scans for the reader.
    ''' </summary>
    Public Function GetMusterScanCountForReader(rdr As ReaderData) As Integer

        Dim iCount As Integer = 0
        For Each a As MusterActivityData In lstAllMusterActivities
            If a.reader_id = rdr.id AndAlso a.entry_granted Then iCount += 1
        Next

        Return iCount

    End Function
    Public Function GetMusterScanRejectCountForReader(rdr As ReaderData) As Integer

        Dim iCount As Integer = 0
        For Each a As MusterActivityData In lstAllMusterActivities
            If a.reader_id = rdr.id AndAlso Not a.entry_granted Then iCount += 1
        Next

        Return iCount


    End Function
    ''' <summary>
    ''' The database path returns the site's activities newest first, and an unreadable table gives
    ''' Nothing. The API path passes "" and -1 through to GetScannedMusterUsers and needs m_api to
    ''' also implement IXPressEntryMusterAPI, or CType throws.
    ''' </summary>
    Public Function GetMusterActivities(iSiteID As Integer, ByRef sErr As String) As List(Of MusterActivityData)
        Dim lst As List(Of MusterActivityData) = Nothing
        If bUseAPI = False Then
            Dim dt As DataTable = m_db.GetDataTableBySQL("SELECT * from muster_activities where muster_site_id=" & iSiteID & " order by timestamp DESC", Nothing, Nothing, "")
            If dt IsNot Nothing Then
                lst = New List(Of MusterActivityData)
                For Each row As DataRow In dt.Rows
                    Dim m As New MusterActivityData(row)
                    lst.Add(m)
                Next
            End If
        Else
            lst = CType(m_api, IXPressEntryMusterAPI).GetScannedMusterUsers(iSiteID, "", -1, sErr)
        End If

        ' Replaces the cached list used by the per-reader scan counts; a failed read leaves it empty.
        lstAllMusterActivities = If(lst, New List(Of MusterActivityData))
        Return lst
    End Function

    Public Function GetMapViewSummaries(iMapViewID As Integer, ByRef sErr As String) As List(Of MapViewSummaryData)
        Dim lst As List(Of MapViewSummaryData) = Nothing
        If bUseAPI = False Then
            ' Each summary's own query_sql is run as the row is read, so callers get values with
            ' the rows, ordered by display_order.
            Dim dt As DataTable = m_db.GetDataTableBySQL("SELECT * from map_view_summaries where map_view_id=" & iMapViewID & " order by display_order ASC", Nothing, Nothing, "")
            If dt IsNot Nothing Then
                lst = New List(Of MapViewSummaryData)
                For Each row As DataRow In dt.Rows
                    Dim m As New MapViewSummaryData(row)
                    m.query_result_value = m_db.ExecuteScalarQuery(m.query_sql, "", Nothing, Nothing, sErr)
                    lst.Add(m)
                Next
            End If
        Else
            lst = m_api.GetMapViewSummaries(iMapViewID, sErr)
        End If

        Return lst
    End Function

    ''' <summary>
    ''' Soft-deleted objects, those with deleted_at set, are excluded on both paths. On the database
    ''' path a failed read gives an empty list, not Nothing.
    ''' </summary>
    Public Function GetMapViewObjects(iMapViewID As Integer) As List(Of MapViewObjectData)

        Dim sErr As String = ""
        Dim mvol As New List(Of MapViewObjectData)
        If Not bUseAPI Then
            Dim dt As DataTable = m_db.GetDataTableBySQL("SELECT * from map_view_objects where deleted_at IS NULL and map_view_id=" & iMapViewID, Nothing, Nothing, "")
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    Dim D As MapViewObjectData = New MapViewObjectData(r)
                    mvol.Add(D)
                Next
            End If
        Else
            Dim lstObjects As List(Of BaseData) = m_api.FindDataObjects(modXPEModelDataTypes.ApplicationDataTypes.MapViewObject, "deleted_at IS NULl and map_view_id=" & iMapViewID, 0, 0, "", sErr)
            For Each obj As BaseData In lstObjects
                mvol.Add(CType(obj, MapViewObjectData))
            Next

        End If
        Return mvol


    End Function

    ''' <summary>
    ''' The table name and ORDER BY clause come from T's ParentTable attribute, and sTableOverride
    ''' replaces only the table, keeping the attribute's ordering. Example: an attribute naming
    ''' table t with order_by name gives "SELECT * from t ORDER BY name". Rows become T through a
    ''' constructor taking a DataRow, so T needs one and must derive from BaseData. Any exception
    ''' returns Nothing with sErr set.
    ''' </summary>
    Public Function GetRecordList(Of T)(ByRef sErr As String, Optional sTableOverride As String = "") As List(Of BaseData)

        Dim tt As Type = GetType(T)
        Dim lst As New List(Of BaseData)
        Dim sSQL As String = "", sOrder As String = ""
        Dim pt As ParentTable = Attribute.GetCustomAttribute(tt, GetType(ParentTable))
        If pt IsNot Nothing Then
            sSQL = pt.table_name
            If Not String.IsNullOrEmpty(pt.order_by) Then
                sOrder = " ORDER BY " & pt.order_by
            End If
        End If
        If Not String.IsNullOrEmpty(sTableOverride) Then
            sSQL = sTableOverride
        End If


        ' Resolved from the final table name, override included, and used only on the API path.
        Dim appt As modXPEModelDataTypes.ApplicationDataTypes = BaseData.GetXPETypeFromTableName(sSQL)
        Dim dt As DataTable
        Try
            If Not bUseAPI Then
                dt = m_db.GetDataTableBySQL("SELECT * from " & sSQL & sOrder, Nothing, Nothing, "")
                If dt IsNot Nothing Then
                    For Each row As DataRow In dt.Rows
                        Dim m As BaseData = Activator.CreateInstance(tt, (row))
                        lst.Add(m)
                    Next
                End If
            Else
                ' The API receives the whole " ORDER BY ..." text, leading space included, not
                ' just the column list.
                lst = m_api.FindDataObjects(appt, "", 0, 0, sOrder, sErr)

            End If
        Catch E As Exception
            lst = Nothing
            sErr = GetExceptionText(E, 25)
        End Try


        Return lst

    End Function

    ''' <summary>
    ''' Returns the first row with this id, or Nothing when the row is absent, unreadable or raises
    ''' any exception. The error text stays local and is not exposed.
    ''' </summary>
    Public Function GetRecord(Of T)(iID As Integer, Optional sTableOverride As String = "") As BaseData

        Dim sErr As String = ""
        Dim tt As Type = GetType(T)
        Dim rec As BaseData = Nothing
        Dim sSQL As String = ""
        Dim pt As ParentTable = Attribute.GetCustomAttribute(tt, GetType(ParentTable))
        If pt IsNot Nothing Then
            sSQL = pt.table_name
        End If
        ' A type mapped to user_occupancy is read from users_last_zone instead, and an explicit
        ' override still wins after this.
        If sSQL = "user_occupancy" Then sSQL = "users_last_zone"
        If Not String.IsNullOrEmpty(sTableOverride) Then
            sSQL = sTableOverride
        End If


        Dim appt As modXPEModelDataTypes.ApplicationDataTypes = BaseData.GetXPETypeFromTableName(sSQL)
        Try
            Dim dt As DataTable = Nothing
            If Not bUseAPI Then
                dt = m_db.GetDataTableBySQL("SELECT * from " & sSQL & " where id=" & iID, Nothing, Nothing, "")
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    rec = Activator.CreateInstance(tt, (dt.Rows(0)))
                End If
            Else
                rec = m_api.GetDataObject(appt, iID, sErr)
            End If
        Catch E As Exception
            rec = Nothing

        End Try

        Return rec

    End Function


    ''' <summary>
    ''' Inserted and updated ids for keyed lists both overwrite the cached entry by key. Map views
    ''' are appended on insert only if the id is absent, and replaced on update, or appended if
    ''' missing. A reader location or map view that can no longer be read is skipped.
    ''' </summary>
    Public Sub ListUpdatedHandler(sList As String, iCount As Integer, lstInserted As List(Of Integer), lstupdated As List(Of Integer), lstRemoved As List(Of Integer))
        ' Ids are those of changed records in the table named by sList. For reader locations that
        ' id differs from the reader_id key used in the cache.
        For Each i As Integer In lstInserted
            If sList = "readers" Then
                Dim p As ReaderData = GetRecord(Of ReaderData)(i)
                ' A failed read stores Nothing under the id rather than removing it.
                htAllReaders(i) = p
            ElseIf sList = "zones" Then
                Dim z As ZoneData = GetRecord(Of ZoneData)(i)
                htAllZones(i) = z
            ElseIf sList = "reader_locations" Then
                Dim rl As ReaderLocationData = GetRecord(Of ReaderLocationData)(i)
                If rl IsNot Nothing Then htReaderLocations(rl.reader_id) = rl
            ElseIf sList = "users_last_zone" Then
                Dim ulz As UserLastZoneData = GetRecord(Of UserLastZoneData)(i, "users_last_zone")
                UpdateUserZone(ulz)
            ElseIf sList = "map_views" Then
                Dim mv As MapViewData = GetRecord(Of MapViewData)(i)
                Dim b As Boolean = False
                For Each m As MapViewData In lstMapViewData
                    If m.id = i Then
                        b = True
                        Exit For
                    End If
                Next
                If b = False AndAlso mv IsNot Nothing Then lstMapViewData.Add(mv)
            End If
        Next

        For Each i As Integer In lstupdated
            If sList = "readers" Then
                Dim p As ReaderData = GetRecord(Of ReaderData)(i)
                htAllReaders(i) = p
            ElseIf sList = "zones" Then
                Dim z As ZoneData = GetRecord(Of ZoneData)(i)
                htAllZones(i) = z
            ElseIf sList = "reader_locations" Then
                Dim rl As ReaderLocationData = GetRecord(Of ReaderLocationData)(i)
                If rl IsNot Nothing Then htReaderLocations(rl.reader_id) = rl
            ElseIf sList = "users_last_zone" Then
                Dim ulz As UserLastZoneData = GetRecord(Of UserLastZoneData)(i, "users_last_zone")
                UpdateUserZone(ulz)
            ElseIf sList = "map_views" Then
                Dim b As Boolean = False
                Dim mv As MapViewData = GetRecord(Of MapViewData)(i)
                ' Unlike readers and zones, an unreadable map view leaves the cached entry as it
                ' was.
                If mv Is Nothing Then Continue For
                For x As Integer = 0 To lstMapViewData.Count - 1
                    If lstMapViewData(x).id = i Then
                        lstMapViewData(x) = mv
                        b = True
                        Exit For
                    End If
                Next
                If b = False Then lstMapViewData.Add(mv)

            End If
        Next

        For Each i As Integer In lstRemoved
            If sList = "readers" AndAlso htAllReaders.ContainsKey(i) Then
                htAllReaders.Remove(i)
            ElseIf sList = "zones" AndAlso htAllZones.ContainsKey(i) Then
                htAllZones.Remove(i)
            ElseIf sList = "reader_locations" Then
                ' Reader locations are cached by reader_id, so the removed location is re-read to
                ' learn which key to drop. If it can no longer be read, nothing is removed.
                Dim rl As ReaderLocationData = GetRecord(Of ReaderLocationData)(i)
                If rl IsNot Nothing AndAlso htReaderLocations.ContainsKey(rl.reader_id) Then
                    htReaderLocations.Remove(rl.reader_id)
                End If
            ElseIf sList = "users_last_zone" Then
                ' The removed id is treated as the user id held in the zone sets, matching
                ' UpdateUserZone's use of ulz.id.
                RemoveUserLastZone(i)

            ElseIf sList = "map_views" Then
                ' Scans from the end and stops at the first matching id.
                For x As Integer = lstMapViewData.Count - 1 To 0 Step -1
                    If lstMapViewData(x).id = i Then
                        lstMapViewData.RemoveAt(x)
                        Exit For
                    End If
                Next

            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes the user from every zone's set. Emptied sets stay in userZones and count as 0.
    ''' </summary>
    Private Sub RemoveUserLastZone(iUserID As Integer)
        For Each z As Integer In userZones.Keys
            Dim hs As HashSet(Of Integer) = CType(userZones(z), HashSet(Of Integer))
            If hs.Contains(iUserID) Then
                hs.Remove(iUserID)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Keeps each user id in at most one zone set: the id is removed from every other zone, then
    ''' added to the set for current_zone_id, which is created on first use. Example: user 7 in zone
    ''' 3 moving to zone 5 leaves zone 3's set without 7 and zone 5's set with 7. The new key is
    ''' added only after the loop, so userZones is not changed while its keys are enumerated.
    ''' </summary>
    Private Sub UpdateUserZone(ulz As UserLastZoneData)
        If ulz Is Nothing Then Exit Sub
        For Each z As Integer In userZones.Keys
            If z <> ulz.current_zone_id Then
                Dim hs As HashSet(Of Integer) = CType(userZones(z), HashSet(Of Integer))
                If hs.Contains(ulz.id) Then
                    hs.Remove(ulz.id)
                End If
            End If
        Next

        If userZones.ContainsKey(ulz.current_zone_id) Then
            Dim hs As HashSet(Of Integer) = CType(userZones(ulz.current_zone_id), HashSet(Of Integer))
            If Not hs.Contains(ulz.id) Then hs.Add(ulz.id)
        Else
            Dim hs As New HashSet(Of Integer)
            hs.Add(ulz.id)
            userZones(ulz.current_zone_id) = hs
        End If

    End Sub
End Class
