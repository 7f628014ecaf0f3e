' Holds one reader record for serialization and fills it from a DataRow. The one-argument Fill
' reads name, guid and door_id unconditionally, and every other column only when the row's table
' has it. Rows from narrower queries therefore still load, and each missing column leaves its
' field at its initializer value. The two-argument Fill runs the first one and then, when asked,
' reads four more columns that it does not check for. Nulls become an empty string or -1, and
' dates and booleans go through the NullToDate and NullToBoolean helpers.
Imports System.Runtime.Serialization

<ParentTable("readers", "name ASC", "name")>
<DataContract()>
Public Class ReaderData
    Inherits BaseData

    <NotEmpty(), DataMember(), MaxStringLength(max_length:=255)> Public name As String

    ''' <summary>
    ''' -1 is the unset value here: the initializer, the parameterless constructor and Fill on a
    ''' null column all give -1.
    ''' </summary>
    <NotEmpty(), DataMember()> Public door_id As Integer = -1
    <DataMember()> Public zone_id As Integer = -1
    <DataMember()> Public rfid_reader_id As Integer = -1
    <DataMember()> Public guid As String = ""
    ''' <summary>
    ''' Has no initializer, so when the row lacks this column the field keeps DateTime's default
    ''' value.
    ''' </summary>
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public last_synced_at As DateTime
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public last_sync_version As String = ""
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public last_ip_address As String = ""
    <NotEmpty(), DataMember()> Public profile_id As Integer = -1
    <DataMember()> Public external_data_2 As String
    <DataMember()> Public external_data_3 As String
    ''' <summary>
    ''' The initializer gives 0 but Fill stores -1 for a null column, so a row without the column
    ''' yields 0 while a row with a null yields -1. The same split holds for rfid_entry_mode,
    ''' antenna_port, external_muster_reader_id and muster_to_zone, which start at 0 because they
    ''' have no initializer.
    ''' </summary>
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public card_and_pin_mode As Integer = 0
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public timezone_info As String
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public daylight_savings As Boolean
    ''' <summary>
    ''' current_user_id, inactivity_time, last_checked_in_at and logged_in_user_name are set only by
    ''' the two-argument Fill when bFillAdditionalData is True; otherwise they stay 0 or Nothing.
    ''' </summary>
    <DataMember(), FieldNotSynchronized()> Public current_user_id As Integer
    <DataMember(), FieldNotSynchronized()> Public inactivity_time As Integer
    <DataMember(), FieldNotSynchronized()> Public last_checked_in_at As String
    <DataMember(), FieldNotSynchronized()> Public logged_in_user_name As String
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public freedom_name As String = ""
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public freedom_key As String = ""
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public freedom_ip As String = ""
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public freedom_port As String = ""
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public freedom_success As String = ""
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public freedom_response_type As String = ""
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public freedom_relay_sense As Boolean
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public freedom_debug As Boolean
    <DataMember(), FieldNotSynchronized()> Public freedom_enqueue_requests As Boolean
    <DataMember(), FieldNotSynchronized()> Public switch_to_muster As Boolean
    <DataMember(), FieldNotSynchronized()> Public muster_mode As Boolean
    <DataMember(), FieldNotSynchronized()> Public server_reader As Boolean
    <DataMember(), FieldNotSynchronized()> Public external_reader As Boolean
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public enable_same_zone_entry As Boolean
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public rfid_entry_mode As Integer
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public antenna_port As Integer
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public external_muster_reader_id As Integer
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public is_external_muster_reader As Boolean
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public muster_to_zone As Integer
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public id_scan_license As String
    <DataMember(), FieldNotSynchronized(useInSDK:=True)> Public credential As String = ""
    <DataMember(), FieldNotSynchronized()> Public update_credential As Boolean
    <DataMember(), FieldNotSynchronized()> Public clear_credential As Boolean


    ''' <summary>
    ''' Every other field keeps its initializer. String fields without one, such as name, stay
    ''' Nothing, so ToString returns Nothing until Fill runs.
    ''' </summary>
    Public Sub New()
        door_id = -1
    End Sub
    ''' <summary>
    ''' Fill is overridable, so the call dispatches to the most derived override.
    ''' </summary>
    Public Sub New(ByVal drReader As DataRow)
        Fill(drReader)
    End Sub
    Public Sub New(ByVal drReader As DataRow, ByVal bFillAdditionalData As Boolean)
        Fill(drReader, bFillAdditionalData)
    End Sub

    ''' <summary>
    ''' Base fields load first. Each Columns.Contains guard lets a partial row through. A guarded
    ''' column that is absent leaves its field untouched, so when an instance is refilled from a
    ''' narrower row the old value survives.
    ''' </summary>
    Public Overrides Sub Fill(ByVal drReader As DataRow)
        MyBase.Fill(drReader)

        name = NullToString(drReader("name"), "")
        guid = NullToString(drReader("guid"), "")
        ' name, guid and door_id are read without a guard, so the row must carry these columns or
        ' the DataRow indexer throws.
        door_id = NullToInteger(drReader("door_id"), -1)
        If drReader.Table.Columns.Contains("zone_id") Then zone_id = NullToInteger(drReader("zone_id"), -1)
        If drReader.Table.Columns.Contains("rfid_reader_id") Then rfid_reader_id = NullToInteger(drReader("rfid_reader_id"), -1)
        If drReader.Table.Columns.Contains("rfid_entry_mode") Then rfid_entry_mode = NullToInteger(drReader("rfid_entry_mode"), -1)
        If drReader.Table.Columns.Contains("external_data_2") Then external_data_2 = NullToString(drReader("external_data_2"), "")
        If drReader.Table.Columns.Contains("external_data_3") Then external_data_3 = NullToString(drReader("external_data_3"), "")
        If drReader.Table.Columns.Contains("last_synced_at") Then last_synced_at = NullToDate(drReader("last_synced_at"))
        If drReader.Table.Columns.Contains("last_sync_version") Then last_sync_version = NullToString(drReader("last_sync_version"), "")
        If drReader.Table.Columns.Contains("last_ip_address") Then last_ip_address = NullToString(drReader("last_ip_address"), "")
        If drReader.Table.Columns.Contains("profile_id") Then profile_id = NullToInteger(drReader("profile_id"), -1)
        If drReader.Table.Columns.Contains("timezone_info") Then timezone_info = NullToString(drReader("timezone_info"), "")
        If drReader.Table.Columns.Contains("daylight_savings") Then daylight_savings = NullToBoolean(drReader("daylight_savings"))
        If drReader.Table.Columns.Contains("freedom_name") Then freedom_name = NullToString(drReader("freedom_name"), "")
        If drReader.Table.Columns.Contains("freedom_key") Then freedom_key = NullToString(drReader("freedom_key"), "")
        If drReader.Table.Columns.Contains("freedom_ip") Then freedom_ip = NullToString(drReader("freedom_ip"), "")
        If drReader.Table.Columns.Contains("freedom_port") Then freedom_port = NullToString(drReader("freedom_port"), "")
        If drReader.Table.Columns.Contains("freedom_success") Then freedom_success = NullToString(drReader("freedom_success"), "")
        If drReader.Table.Columns.Contains("freedom_response_type") Then freedom_response_type = NullToString(drReader("freedom_response_type"), "")
        If drReader.Table.Columns.Contains("freedom_relay_sense") Then freedom_relay_sense = NullToBoolean(drReader("freedom_relay_sense"))
        If drReader.Table.Columns.Contains("freedom_debug") Then freedom_debug = NullToBoolean(drReader("freedom_debug"))
        If drReader.Table.Columns.Contains("freedom_enqueue_requests") Then freedom_enqueue_requests = NullToBoolean(drReader("freedom_enqueue_requests"))
        If drReader.Table.Columns.Contains("switch_to_muster") Then switch_to_muster = NullToBoolean(drReader("switch_to_muster"))
        If drReader.Table.Columns.Contains("muster_mode") Then muster_mode = NullToBoolean(drReader("muster_mode"))
        If drReader.Table.Columns.Contains("server_reader") Then server_reader = NullToBoolean(drReader("server_reader"))
        If drReader.Table.Columns.Contains("external_reader") Then external_reader = NullToBoolean(drReader("external_reader"))
        If drReader.Table.Columns.Contains("credential") Then credential = NullToString(drReader("credential"), "")
        If drReader.Table.Columns.Contains("enable_same_zone_entry") Then enable_same_zone_entry = NullToBoolean(drReader("enable_same_zone_entry"))
        If drReader.Table.Columns.Contains("external_muster_reader_id") Then external_muster_reader_id = NullToInteger(drReader("external_muster_reader_id"), -1)
        If drReader.Table.Columns.Contains("is_external_muster_reader") Then is_external_muster_reader = NullToBoolean(drReader("is_external_muster_reader"))
        If drReader.Table.Columns.Contains("muster_to_zone") Then muster_to_zone = NullToInteger(drReader("muster_to_zone"), -1)
        If drReader.Table.Columns.Contains("card_and_pin_mode") Then card_and_pin_mode = NullToInteger(drReader("card_and_pin_mode"), -1)
        If drReader.Table.Columns.Contains("antenna_port") Then antenna_port = NullToInteger(drReader("antenna_port"), -1)
        If drReader.Table.Columns.Contains("id_scan_license") Then id_scan_license = NullToString(drReader("id_scan_license"), "")

    End Sub

    ''' <summary>
    ''' Declared Overloads rather than Overrides, so it is a separate entry point that is not
    ''' reached through the base class's Fill. It runs the one-argument Fill first, so all regular
    ''' fields are set before the extras.
    ''' </summary>
    Public Overloads Sub Fill(ByVal drReader As DataRow, ByVal bFillAdditionalData As Boolean)
        Fill(drReader)

        ' The four extra columns are read without a guard. Passing True for a row that lacks any
        ' of them throws from the DataRow indexer after the regular fields have already been
        ' filled, which leaves the instance partly updated.
        If bFillAdditionalData Then
            current_user_id = NullToInteger(drReader("current_user_id"), -1)
            inactivity_time = NullToInteger(drReader("inactivity_time"), -1)
            last_checked_in_at = NullToString(drReader("last_checked_in_at"), "")
            logged_in_user_name = NullToString(drReader("logged_in_user_name"), "")
        End If

    End Sub

    ''' <summary>
    ''' Returns name, which Fill never leaves Nothing because a null column becomes an empty string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return name
    End Function

    Public Overrides Function GetSingularName() As String
        Return "Reader"
    End Function

    Public Overrides Function GetPluralName() As String
        Return "Readers"
    End Function

End Class
