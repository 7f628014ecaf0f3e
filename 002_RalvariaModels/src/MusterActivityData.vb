' Extends activity records with muster fields, filled from a muster activity row. Fill reads the
' core activity columns and copies muster_id, status and user_name only when the row's table has
' those columns, so one class can load rows from queries with different column sets. The
' two-argument constructor can also build a UserData plus zone and reader names from joined
' columns. FillUserBaseDataFromSelf instead builds the user from ids already loaded and takes only
' name, picture and company from the row.
Imports System.Runtime.Serialization
<ParentTable("muster_activities", "id ASC", "name"), System.Runtime.Serialization.DataContract()>
Public Class MusterActivityData
    Inherits ActivityData

    <System.Runtime.Serialization.DataMember()>
    Public muster_id As Integer
    <System.Runtime.Serialization.DataMember()>
    Public status As String
    <System.Runtime.Serialization.DataMember()>
    Public muster_site_id As Integer
  
    <System.Runtime.Serialization.DataMember(), FieldNotSynchronized()>
    Public full_text As String
    <System.Runtime.Serialization.DataMember(), FieldNotSynchronized()>
    Public notes As String
  
    <System.Runtime.Serialization.DataMember(), FieldNotSynchronized()>
    Public door_id As Integer
    <System.Runtime.Serialization.DataMember(), FieldNotSynchronized()>
    Public reader_name As String

    ' Extra fields not contained in the db, but are used as extra data.
    <System.Runtime.Serialization.DataMember(), FieldNotSynchronized()>
    Public user As UserData ' used for entry_exit tracking

    Public Sub New()

    End Sub

    Public Sub New(ByVal drAct As DataRow)
        Fill(drAct)
    End Sub

    ''' <summary>
    ''' When bUserBase is True, the row must also hold the joined user, zone-name and reader-name
    ''' columns that FillUserBaseData reads.
    ''' </summary>
    Public Sub New(ByVal drAct As DataRow, ByVal bUserBase As Boolean)
        ' Fill base data.
        Fill(drAct)

        ' Should we fill the user base data?
        If bUserBase Then
            FillUserBaseData(drAct)
        End If
    End Sub

    ''' <summary>
    ''' Must run after Fill, since it copies user_id and badge_no from fields Fill set. The row
    ''' still needs first_name, last_name, picture_id and company_name.
    ''' </summary>
    Public Sub FillUserBaseDataFromSelf(ByVal drAct As DataRow)
        user = New UserData()
        user.id = user_id
        user.badge_no = badge_no
        user.first_name = NullToString(drAct("first_name"), "")
        user.last_name = NullToString(drAct("last_name"), "")
        user.picture_id = NullToInteger(drAct("picture_id"), -1)
        user.company_name = NullToString(drAct("company_name"), "")
        zone_start_name = zone_start_name
        zone_end_name = zone_end_name
        reader_name = reader_name
    End Sub

    Private Sub FillUserBaseData(ByVal drAct As DataRow)
        user = New UserData()
        user.id = NullToInteger(drAct("user_id"), -1)
        user.first_name = NullToString(drAct("first_name"), "")
        user.last_name = NullToString(drAct("last_name"), "")
        user.badge_no = NullToString(drAct("badge_no"), "")
        user.picture_id = NullToInteger(drAct("picture_id"), -1)
        user.company_name = NullToString(drAct("company_name"), "")
        ' The came_from_zone_name column feeds the start zone name, and scanned_zone_name feeds
        ' the end zone name.
        zone_start_name = NullToString(drAct("came_from_zone_name"), "")
        zone_end_name = NullToString(drAct("scanned_zone_name"), "")
        reader_name = NullToString(drAct("reader_name"), "")
    End Sub

    Public Overrides Sub Fill(drAct As DataRow)
        ' Fill the base model data.
        MyBase.Fill(drAct)

        ' Activity data.
        entry_granted = NullToBoolean(drAct("entry_granted"))
        ' When a guarded column is absent the field keeps its prior value, so on a new instance
        ' muster_id stays 0 rather than -1.
        If drAct.Table.Columns.Contains("muster_id") Then
            muster_id = NullToInt(drAct("muster_id"), -1)
        End If
        reader_id = NullToInt(drAct("reader_id"), -1)
        zone_start_id = NullToInt(drAct("zone_start_id"), -1)
        zone_end_id = NullToInt(drAct("zone_end_id"), -1)
        badge_no = NullToString(drAct("badge_no"), "")

        If drAct.Table.Columns.Contains("status") Then
            status = NullToString(drAct("status"), "")
        End If

        user_id = NullToInt(drAct("user_id"), -1)
        If drAct.Table.Columns.Contains("user_name") Then
            user_name = NullToString(drAct("user_name"), "")
        End If

        timestamp = NullToDate(drAct("timestamp"))
        ' id is assigned again after the base fill, so it always reflects this row's id column.
        id = NullToInteger(drAct("id"), -1)

        muster_site_id = NullToInteger(drAct("muster_site_id"), -1)
    End Sub

    Public Overrides Function GetSingularName() As String
        Return "Muster Activity"
    End Function

    Public Overrides Function GetPluralName() As String
        Return "Muster Activities"
    End Function
End Class
