''' <summary>
''' Both DateTime fields become DATETIME2 columns, which cover the full .NET DateTime range,
''' including its default value, unlike the older DATETIME type.
''' </summary>
<DBTableVersion(iTableVersion:=1)>
Public Class UsersLastZoneTable
    Inherits GenericTable

    ''' <summary>
    ''' User this record applies to
    ''' </summary>
    <DBTypeInteger()> Public user_id As Integer

    ''' <summary>
    ''' Zone we saw this user in.
    ''' </summary>
    <DBTypeInteger()> Public zone_id As Integer

    ''' <summary>
    ''' When we saw this user in this zone.
    ''' </summary>
    <DBTypeDateTime()> Public current_zone_timestamp As DateTime

    ''' <summary>
    ''' Reader ID we saw this user in this zone.  We need this field to help us reset the zone when last_seen gets too old.
    ''' </summary>
    <DBTypeInteger()> Public last_seen_reader_id As Integer

    ''' <summary>
    ''' When we last saw this user on last_seen_reader.
    ''' </summary>
    ''' <remarks>
    ''' This field is needed to help for situations where we lose connection to the server for a long time. 
    ''' This will allow us to have separate thresholds for determining to reset the zone.  For example we may wish to lower the time. 
    ''' threshold when connected to the server and change it to a sufficiently large value when disconnected from the server.
    ''' </remarks>
    <DBTypeDateTime()> Public last_seen_timestamp As DateTime

    ''' <summary>
    ''' Indicates whether or not this record was created on this client and thus needs to be pushed to the server in the next call
    ''' </summary>
    <DBTypeBoolean()> Public created_locally As Boolean

    ''' <summary>
    ''' created_locally has no bDefault, so its BIT column gets no NOT NULL or DEFAULT clause.
    ''' </summary>
    Public Overrides Function getTableName() As String
        Return "users_last_zone"
    End Function

End Class
