''' <summary>
''' Maps muster_activities, one row per badge read carrying reader, zone start and end, user and
''' site ids.
''' </summary>
<DBTableVersion(iTableVersion:=3)>
Public Class MusterActivitiesTable
    Inherits GenericTable

    ''' <summary>
    ''' The empty body still runs the base constructor, so IsEnabled stays False here.
    ''' </summary>
    Public Sub New()

    End Sub

    <DBTypeString()> Public badge_no As String
    <DBTypeString()> Public timestamp As String
    ''' <summary>
    ''' Becomes BIT NOT NULL DEFAULT 0 even though the field is a String.
    ''' </summary>
    <DBTypeBoolean(bDefault:=False)> Public visible As String
    <DBTypeInteger()> Public reader_id As Integer
    <DBTypeInteger()> Public zone_start_id As Integer
    <DBTypeInteger()> Public zone_end_id As Integer
    <DBTypeInteger()> Public user_id As Integer
    <DBTypeString()> Public host_name As String
    <DBTypeBoolean(bDefault:=False)> Public created_locally As Boolean
    <DBTypeInteger()> Public muster_site_id As Integer
    ''' <summary>
    ''' bDefault:=True gives BIT NOT NULL DEFAULT 1.
    ''' </summary>
    <DBTypeBoolean(bDefault:=True)> Public entry_granted As Boolean

    Public Overrides Function getTableName() As String
        Return "muster_activities"
    End Function

End Class
