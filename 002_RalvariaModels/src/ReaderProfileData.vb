' Holds one reader profile's settings as public fields and loads them from a database row in
' layers. Field initializers give the defaults. A reflective pass then copies same-named columns
' into JsonProperty fields that lack FieldNotSynchronized, and the two Mifare key columns are read
' directly. Last, the json_settings column is parsed, and each JsonProperty key it contains
' overwrites the matching field. SerializedJsonSettings is the reverse step: it gathers each
' non-null JsonProperty field into one JSON object string, and Fill calls it to seed json_settings
' when that column is empty. Because later layers win, a json_settings value beats a column of the
' same name, and a field found in neither keeps its initializer value.
Imports System.Reflection
Imports System.Runtime.Serialization
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json

''' <summary>
''' DataMember puts a field into DataContractSerializer output, while JsonProperty is the marker
''' Fill and SerializedJsonSettings look for by reflection. A new setting therefore needs
''' JsonProperty to travel inside json_settings, and adding FieldNotSynchronized as well keeps it
''' out of the column-copy pass in Fill. Of the fields declared here, only name, json_settings,
''' mifare_key_a and mifare_key_b lack JsonProperty.
''' </summary>
<DataContract()>
<ParentTable("reader_profiles", "name ASC", "name")>
Public Class ReaderProfileData
    Inherits BaseData

    ''' <summary>
    ''' Fill reads name explicitly from the "name" column, because it carries no JsonProperty and so
    ''' is ignored by both reflective passes and left out of SerializedJsonSettings. ToString
    ''' returns it.
    ''' </summary>
    <DataMember()>
    <NotEmpty()>
    Public name As String

    ' Json settings separated into their own column in the db. This allows additional settings
    ' to be added with changes to the client code and would be automatically added to the DB,
    ' rather than requiring a DB change.
    <DataMember()>
    Public json_settings As String

    ''' <summary>
    ''' This field starts a run of FieldNotSynchronized fields. Fill skips them when copying
    ''' same-named columns, but SerializedJsonSettings still writes them and the JSON pass in Fill
    ''' still reads them. Their value therefore comes only from json_settings, or else stays at the
    ''' initializer, here the string "-1".
    ''' </summary>
    <DataMember()>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public doors_selected As String = "-1"

    <DataMember()>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public uhf_validation As Boolean = False

    <DataMember()>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public uhf_validation_code As String = ""

    <DataMember()>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public uhf_epc_parse As Boolean = False

    <DataMember()>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public multi_user_submit_from_external As Boolean = False

    <DataMember()>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public device_time_sync_max_difference As Integer = 60000

    <DataMember()>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public enable_entry_exit_item As Boolean = False

    <DataMember()>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public set_doors_based_on_handheld_gps_location As Boolean = False

    <DataMember()>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public enable_location_tracking As Boolean = False

    <DataMember()>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public override_denied_access_in_events As Boolean = False

    <DataMember()>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public confirm_reader_logout As Boolean = False

    <DataMember()>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public allow_change_muster_site As Boolean = False

    <DataMember()>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public max_activity_size As Integer = 100000

    <DataMember()>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public server_connection_check_time_interval As Integer = 10

    <DataMember>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public zkteco_enabled As Boolean = False

    <DataMember>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public zkteco_debug As Boolean = False

    <DataMember>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public zkteco_min_face_quality As Integer = 50

    <DataMember>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public zkteco_liveness_score As Integer = 70

    <DataMember>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public zkteco_1n_match_threshold As Integer = 70

    <DataMember>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public send_full_pictures As Boolean = False

    <DataMember>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public keep_device_screen_on As Boolean = False

    <DataMember>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public server_offline_display_buffer_time As Integer = 0

    <DataMember>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public server_connection_status_colors As String = ""

    ''' <summary>
    ''' JObject lookups in Fill are case-sensitive and use the field name as written, so this
    ''' setting's JSON key must keep the capital S in "_Status". A key spelled all lower-case would
    ''' be ignored and the field would stay False.
    ''' </summary>
    <DataMember>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public use_custom_colors_for_server_connection_Status As Boolean = False

    <DataMember>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public enable_panic_alert As Boolean = False

    <DataMember>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public panic_alert_settings As String = ""

    <DataMember>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public user_access_count_validation_settings As String = ""

    ''' <summary>
    ''' With no list assigned, this field is Nothing. SerializedJsonSettings drops null values, so
    ''' no key for it appears in the JSON until a list is set. When a key is present, the JSON pass
    ''' converts it with ToObject(field.FieldType), which builds the List(Of CompanyColors).
    ''' </summary>
    <DataMember>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public company_validation_colors As List(Of CompanyColors) = Nothing

    ''' <summary>
    ''' This is the first field in a while without FieldNotSynchronized. Fields like it are copied
    ''' from a same-named column when the row has one. The JSON pass can then overwrite them, so a
    ''' stale column value is hidden by a json_settings key of the same name.
    ''' </summary>
    <DataMember()>
    <JsonProperty()>
    Public disable_when_not_connected As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public report_non_employee_badges As Boolean = False

    ''' <summary>
    ''' This integer setting goes through the Integer case of the column pass. A stored 2 becomes 2,
    ''' while a value that cannot convert is caught and leaves 0 in place.
    ''' </summary>
    <DataMember()>
    <JsonProperty()>
    Public report_non_employee_badge_action As Integer = 0

    <DataMember()>
    <JsonProperty()>
    Public disable_server_comms As Boolean = False

    <DataMember()>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public send_only_sha256_credential As Boolean = False

    <DataMember()>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public enable_gender_filter As Boolean = False

    ''' <summary>
    ''' Initializers such as this True matter twice. They are the value whenever neither a column
    ''' nor the JSON supplies one, and they are what SerializedJsonSettings writes when Fill has to
    ''' seed an empty json_settings.
    ''' </summary>
    <DataMember()>
    <JsonProperty()>
    Public disable_login As Boolean = True

    <DataMember()>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public reader_login_by_group As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public freedom_access As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public activity_view As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public occupancy_view As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public activity_photos As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public fingerprint_lookup As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public iris_lookup As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public visitor_name_entry As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public enable_enrollment As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public use_barcode As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public hide_taskbar As Boolean = True

    <DataMember()>
    <JsonProperty()>
    Public allow_user_toggle_taskbar As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public use_smartcard As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public daily_handheld_update As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public enable_verification As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public enable_events As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public enable_entry_exit As Boolean = True

    <DataMember()>
    <JsonProperty()>
    Public enable_auto_entry_exit As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public enable_musters As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public enable_biometric As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public anti_passback_enabled As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public anti_passback_ignore_exit As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public use_big_keyboard As Boolean = True

    <DataMember()>
    <JsonProperty()>
    Public encrypt_database As Boolean = True

    <DataMember()>
    <JsonProperty()>
    Public encrypt_database_with_password As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public enable_reader_stream As Boolean = True

    <DataMember()>
    <JsonProperty()>
    Public show_search_users As Boolean = True

    <DataMember()>
    <JsonProperty()>
    Public lookup_user_by_badge_and_facility As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public update_lists_on_double_click As Boolean = True

    <DataMember()>
    <JsonProperty()>
    Public send_xpe_to_xpress_freedom As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public auto_search_users As Boolean = False

    <DataMember()>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public show_search_filter As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public disable_launcher As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public swipe_to_muster As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public enable_grabba As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public use_ocr_scan As Boolean = False

    <DataMember()>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public use_mrz_scan As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public activity_on_guard_log_in_out As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public disable_exit_mode As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public enable_form_field_on_entry As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public enable_form_field_on_exit As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public enable_multi_user_entry_exit As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public soft_anti_passback_enabled As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public enable_multi_user_temperature_scan As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public enable_external_devices_setup As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public use_timekeeping As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public use_fp_for_verify As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public use_fp_for_enroll As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public muster_antipassback As Boolean = False

    ''' <summary>
    ''' The bio_*_index fields here and the bio_matcher_type group below all start at -1. Fill
    ''' replaces that only when a column or a JSON key supplies a value that converts to Integer.
    ''' </summary>
    <DataMember()>
    <JsonProperty()>
    Public bio_match_to_index As Integer = -1

    <DataMember()>
    <JsonProperty()>
    Public bio_engine_index As Integer = -1

    <DataMember()>
    <JsonProperty()>
    Public bio_sensor_index As Integer = -1

    <DataMember()>
    <JsonProperty()>
    Public bio_match_type_index As Integer = -1

    <DataMember()>
    <JsonProperty()>
    Public bio_template_type_index As Integer = -1

    <DataMember()>
    <JsonProperty()>
    Public bio_credential_index As Integer = -1

    <DataMember()>
    <JsonProperty()>
    Public bio_read_key As String = ""

    <DataMember()>
    <JsonProperty()>
    Public bio_write_key As String = ""

    <DataMember()>
    <JsonProperty()>
    Public bio_starting_page As Integer = 0

    <DataMember()>
    <JsonProperty()>
    Public bio_application_id As Integer = 0

    <DataMember()>
    <JsonProperty()>
    Public bio_number_of_pages As Integer = 0

    <DataMember()>
    <JsonProperty()>
    Public bio_number_of_bytes As Integer = 0

    <DataMember()>
    <JsonProperty()>
    Public bio_match_quality As Integer = 0

    <DataMember()>
    <JsonProperty()>
    Public bio_require_pin As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public bio_scramble_pin As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public fp_max_retries As Integer = 0

    <DataMember()>
    <JsonProperty()>
    Public require_biometric_on_exit As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public fingerprint_timeout As Integer = 10000

    ''' <summary>
    ''' The attributes are listed in a different order here, which makes no difference. Fill and
    ''' SerializedJsonSettings scan every custom attribute of the field and compare types, not
    ''' positions.
    ''' </summary>
    <FieldNotSynchronized()>
    <JsonProperty()>
    <DataMember()>
    Public bio_matcher_type As Integer = -1

    <FieldNotSynchronized()>
    <JsonProperty()>
    <DataMember()>
    Public bio_extractor_type As Integer = -1

    <FieldNotSynchronized()>
    <JsonProperty()>
    <DataMember()>
    Public bio_algorithm As Integer = -1

    <DataMember()>
    <JsonProperty()>
    Public allow_finishing_muster As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public muster_remain_in_zone As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public muster_enable_missing_search As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public mustering_group_id As Integer = -1

    <DataMember()>
    <JsonProperty()>
    Public auto_exit_after_not_seen As Integer = 0

    <DataMember()>
    <JsonProperty()>
    Public show_and_sort_by_last_reader_scan As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public muster_custom_list_sql As String = ""

    <DataMember()>
    <JsonProperty()>
    Public muster_custom_display_sql As String = ""

    <DataMember()>
    <JsonProperty()>
    Public muster_custom_list_alignment As String = ""

    <DataMember()>
    <JsonProperty()>
    Public muster_custom_list_size As String = ""

    <FieldNotSynchronized()>
    <DataMember()>
    <JsonProperty()>
    Public muster_auto_logout_enabled As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public default_wiegand_format As String = "Wiegand26"

    <DataMember()>
    <JsonProperty()>
    Public default_facility_code As String = "1"

    <DataMember()>
    <JsonProperty()>
    Public require_scan_for_badges As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public barcode_only_numeric As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public fascn_format As String = ""

    <DataMember()>
    <JsonProperty()>
    Public allow_expiration_dates_in_format As String = ""

    <DataMember()>
    <JsonProperty()>
    Public barcode_lookup_field As String = ""

    <DataMember()>
    <JsonProperty()>
    Public display_employee_no_instead As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public allow_search_of_invalid_badge As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public validate_biometric_from_card As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public search_employee_no_instead_of_badge_no As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public ocr_read_single_line As Boolean = True

    <DataMember()>
    <JsonProperty()>
    Public barcode_prefix As String = ""

    <DataMember()>
    <JsonProperty()>
    Public barcode_postfix As String = ""

    <DataMember()>
    <JsonProperty()>
    Public ocr_prefix As String = ""

    <DataMember()>
    <JsonProperty()>
    Public ocr_postfix As String = ""

    <DataMember()>
    <JsonProperty()>
    Public ocr_character_type_regex As String = ""

    <DataMember()>
    <JsonProperty()>
    Public barcode_regex As String = ""

    <FieldNotSynchronized()>
    <DataMember()>
    <JsonProperty()>
    Public require_badge_on_enroll As Boolean = True

    <FieldNotSynchronized()>
    <DataMember()>
    <JsonProperty()>
    Public require_valid_badge_for_access As Boolean = True

    <DataMember()>
    <JsonProperty()>
    Public startup_mode As String = "ENTRY"

    <DataMember()>
    <JsonProperty()>
    Public inactivity_time As Integer = 0

    ''' <summary>
    ''' As a Double field, this takes the Double case in the column pass. An integer column value of
    ''' 5 therefore arrives as 5.0 rather than failing conversion.
    ''' </summary>
    <DataMember()>
    <JsonProperty()>
    Public data_update_freq As Double = 0

    <DataMember()>
    <JsonProperty()>
    Public check_wireless As Boolean = True

    <DataMember()>
    <JsonProperty()>
    Public check_power_status As Boolean = True

    <DataMember()>
    <JsonProperty()>
    Public enable_quitting As Boolean = True

    <DataMember()>
    <JsonProperty()>
    Public allow_user_set_manway As Boolean = True

    <DataMember()>
    <JsonProperty()>
    Public set_manway_from_tags As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public power_off_interval As Integer = 0

    <DataMember()>
    <JsonProperty()>
    Public soft_anti_passback_interval As Integer = 0

    <DataMember()>
    <JsonProperty()>
    <FieldNotSynchronized()>
    Public hard_anti_passback_interval As Integer = 0

    <DataMember()>
    <JsonProperty()>
    Public images_storage_location As String = ""

    <DataMember()>
    <JsonProperty()>
    Public culture_code As String = ""

    <DataMember()>
    <JsonProperty()>
    Public lock_device_after_minutes_not_connected_to_server As Integer = 0

    <DataMember()>
    <JsonProperty()>
    Public reauthentication_time As Integer = 0

    <DataMember()>
    <JsonProperty()>
    Public notify_last_sync_mins As Integer = 0

    <DataMember()>
    <JsonProperty()>
    Public disable_scan_mins As Integer = 0

    <DataMember()>
    <JsonProperty()>
    Public wipe_handheld_mins As Integer = 0

    <FieldNotSynchronized()>
    <DataMember()>
    <JsonProperty()>
    Public activity_wipe_time As Integer = 0

    <DataMember()>
    <JsonProperty()>
    Public sync_device_time_to_server As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public reader_validation_sounds As String = "1;2;3"

    <DataMember()>
    <JsonProperty()>
    Public custom_access_granted_sound As String = ""

    <DataMember()>
    <JsonProperty()>
    Public custom_access_denied_sound As String = ""

    <DataMember()>
    <JsonProperty()>
    Public custom_user_not_found_sound As String = ""

    <DataMember()>
    <JsonProperty()>
    Public custom_exit_granted_sound As String = ""

    <DataMember()>
    <JsonProperty()>
    Public enable_validation_tts As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public custom_display_sql1_enabled As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public custom_display_sql2_enabled As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public use_logo_file As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public display_images As Boolean = True

    ''' <summary>
    ''' This value is kept as a String even though its default is numeric text. A numeric column
    ''' value is turned into its text by ToObject(Of String); for example, 8000 becomes "8000".
    ''' </summary>
    <DataMember()>
    <JsonProperty()>
    Public result_display_time As String = "8000"

    <DataMember()>
    <JsonProperty()>
    Public logo_height As Integer = 0

    ''' <summary>
    ''' There is no initializer, so this stays Nothing and SerializedJsonSettings leaves it out
    ''' until a logo is assigned. Once set, Newtonsoft writes the bytes as a base64 string, and
    ''' ToObject(Byte()) in the JSON pass turns that string back into bytes. In the column pass it
    ''' takes the Case Else branch.
    ''' </summary>
    <DataMember()>
    <JsonProperty()>
    Public logo_file As Byte()

    <DataMember()>
    <JsonProperty()>
    Public manual_search_default As String = "Last Name"

    <DataMember()>
    <JsonProperty()>
    Public status_access_granted_exit As String = ""

    <DataMember()>
    <JsonProperty()>
    Public status_access_granted_entry As String = ""

    <DataMember()>
    <JsonProperty()>
    Public status_access_denied As String = ""

    <DataMember()>
    <JsonProperty()>
    Public status_user_not_found As String = ""

    <DataMember()>
    <JsonProperty()>
    Public status_anti_passback As String = ""

    <DataMember()>
    <JsonProperty()>
    Public status_soft_anti_passback As String = ""

    <FieldNotSynchronized()>
    <DataMember()>
    <JsonProperty()>
    Public custom_present_badge As String = ""

    <FieldNotSynchronized()>
    <DataMember()>
    <JsonProperty()>
    Public max_scan_history_count As Integer = 0

    <DataMember()>
    <JsonProperty()>
    Public custom_colors As String = ""

    <DataMember()>
    <JsonProperty()>
    Public invalid_colors As String = ""

    <DataMember()>
    <JsonProperty()>
    Public custom_display_sql1 As String = ""

    <DataMember()>
    <JsonProperty()>
    Public custom_display_sql2 As String = ""

    <DataMember()>
    <JsonProperty()>
    Public use_text_size As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public text_size As Integer = 1

    <DataMember()>
    <JsonProperty()>
    Public first_name_first As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public last_name_first As Boolean = True

    <DataMember()>
    <JsonProperty()>
    Public custom_badge_layouts As String = ""

    <FieldNotSynchronized()>
    <DataMember()>
    <JsonProperty()>
    Public enable_small_img As Boolean = False

    <FieldNotSynchronized()>
    <DataMember()>
    <JsonProperty()>
    Public small_img_size As Integer = 200

    <DataMember()>
    <JsonProperty()>
    Public form_fields_displayed As String = ""

    <DataMember()>
    <JsonProperty()>
    Public form_field_title As String = "Questionnaire"

    <DataMember()>
    <JsonProperty()>
    Public disable_form_field_prompt_hours As Integer = 0

    <DataMember()>
    <JsonProperty()>
    Public prompt_form_field_once_daily As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public trend_evaluation_method As Integer = 0

    <DataMember()>
    <JsonProperty()>
    Public rfid_download_interval As Integer = 5

    <DataMember()>
    <JsonProperty()>
    Public rfid_trend_interval_timeout As Integer = 4000

    <DataMember()>
    <JsonProperty()>
    Public rfid_evaluation_interval As Integer = 1830

    <DataMember()>
    <JsonProperty()>
    Public rfid_trend_threshold_min_scans As Integer = 50

    <DataMember()>
    <JsonProperty()>
    Public rfid_number_of_null_values_to_average_scans As Integer = 2

    <DataMember()>
    <JsonProperty()>
    Public rfid_number_of_trailing_null_values_to_cut As Integer = 1

    <DataMember()>
    <JsonProperty()>
    Public minimum_seconds_between_activities As Integer = 60

    <DataMember()>
    <JsonProperty()>
    Public rfid_require_activity_from_both_entry_and_exit As Boolean = True

    <DataMember()>
    <JsonProperty()>
    Public rfid_debug_rfid As Boolean = False

    ''' <summary>
    ''' Double settings such as this one and rfid_smoothing_coefficient convert through ToObject(Of
    ''' Double). A decimal column value like 0.3 keeps its value, and JSON numbers are read the same
    ''' way.
    ''' </summary>
    <DataMember()>
    <JsonProperty()>
    Public difference_required_to_process As Double = 0.3

    <DataMember()>
    <JsonProperty()>
    Public rfid_same_side_entry_check_under As Double = 0.5

    <DataMember()>
    <JsonProperty()>
    Public rfid_outside_scans_to_average_for_same_side As Integer = 2

    <DataMember()>
    <JsonProperty()>
    Public image_row_height As Integer = 65

    <DataMember()>
    <JsonProperty()>
    Public grid_row_height As Integer = 25

    <DataMember()>
    <JsonProperty()>
    Public max_users_on_grid As Integer = 250

    <DataMember()>
    <JsonProperty()>
    Public rfid_smoothing_coefficient As Double = 0.8

    <DataMember()>
    <JsonProperty()>
    Public rfid_trend_percentage_threshold As Integer = 75

    <DataMember()>
    <JsonProperty()>
    Public override_intervals As String = ""

    <DataMember()>
    <JsonProperty()>
    Public need_pass_set_door As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public need_pass_occupancy As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public need_pass_activity As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public need_pass_entry_exit As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public need_pass_muster As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public need_pass_verification As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public need_pass_enroll As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public need_pass_set_zone As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public need_pass_freedom As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public need_pass_search_users As Boolean = False

    ''' <summary>
    ''' These need_pass_* and pass_* entries marked FieldNotSynchronized behave like the block at
    ''' the top of the class. Columns are ignored for them, and only json_settings or the
    ''' initializer decides their value.
    ''' </summary>
    <FieldNotSynchronized()>
    <DataMember()>
    <JsonProperty()>
    Public need_pass_settings As Boolean = False

    <FieldNotSynchronized()>
    <DataMember()>
    <JsonProperty()>
    Public need_pass_exit_app As Boolean = False

    <FieldNotSynchronized()>
    <DataMember()>
    <JsonProperty()>
    Public need_pass_lockscreen As Boolean = False

    <FieldNotSynchronized()>
    <DataMember()>
    <JsonProperty()>
    Public need_pass_lock_mode As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public setup_password As String = ""

    <DataMember()>
    <JsonProperty()>
    Public pass_set_door As String = ""

    <DataMember()>
    <JsonProperty()>
    Public pass_occupancy As String = ""

    <DataMember()>
    <JsonProperty()>
    Public pass_activity As String = ""

    <DataMember()>
    <JsonProperty()>
    Public pass_entry_exit As String = ""

    <DataMember()>
    <JsonProperty()>
    Public pass_muster As String = ""

    <DataMember()>
    <JsonProperty()>
    Public pass_verification As String = ""

    <DataMember()>
    <JsonProperty()>
    Public pass_enroll As String = ""

    <DataMember()>
    <JsonProperty()>
    Public pass_set_zone As String = ""

    <DataMember()>
    <JsonProperty()>
    Public pass_freedom As String = ""

    <DataMember()>
    <JsonProperty()>
    Public pass_search_users As String = ""

    <FieldNotSynchronized()>
    <DataMember()>
    <JsonProperty()>
    Public pass_settings As String = ""

    <FieldNotSynchronized()>
    <DataMember()>
    <JsonProperty()>
    Public pass_exit_app As String = ""

    <FieldNotSynchronized()>
    <DataMember()>
    <JsonProperty()>
    Public pass_lockscreen As String = ""

    <FieldNotSynchronized()>
    <DataMember()>
    <JsonProperty()>
    Public pass_lock_mode As String = ""

    <DataMember()>
    <JsonProperty()>
    Public event_duration_hours As Integer = 0

    <DataMember()>
    <JsonProperty()>
    Public event_error_message As String = ""

    <DataMember()>
    <JsonProperty()>
    Public check_date_field As String = ""

    <DataMember()>
    <JsonProperty()>
    Public check_date_message As String = ""

    <DataMember()>
    <JsonProperty()>
    Public verification_methods As String = "door_reader"

    <FieldNotSynchronized()>
    <DataMember()>
    <JsonProperty()>
    Public enable_random_challenge As Boolean = False

    <FieldNotSynchronized()>
    <DataMember()>
    <JsonProperty()>
    Public random_challenge_pct As Integer = 0

    <FieldNotSynchronized()>
    <DataMember()>
    <JsonProperty()>
    Public enable_vehicle_multi_scan As Boolean = False

    ''' <summary>
    ''' The lack of JsonProperty keeps both Mifare keys out of every reflective step: they are
    ''' neither copied in the column pass, nor written by SerializedJsonSettings, nor read back from
    ''' the JSON. Fill assigns them directly from their own columns.
    ''' </summary>
    <DataMember()>
    Public mifare_key_a As String = ""

    <DataMember()>
    Public mifare_key_b As String = ""

    ''' <summary>
    ''' Unlike the two key fields above, this one carries JsonProperty and so travels inside
    ''' json_settings.
    ''' </summary>
    <DataMember()>
    <JsonProperty()>
    Public mifare_settings As String = ""

    <DataMember()>
    <JsonProperty()>
    Public smartcard_type As Integer = 0

    <DataMember()>
    <JsonProperty()>
    Public ssl_protocol As Integer = -1

    <DataMember()>
    <JsonProperty()>
    Public allow_users_to_trust_certificates As Boolean = True

    <DataMember()>
    <JsonProperty()>
    Public parse_identiv_card_number As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public identiv_formats As String = ""

    <DataMember()>
    <JsonProperty()>
    Public destination_entry As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public multiple_occupancy As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public enable_idscan_dotnet As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public assign_temp_visitor_badges As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public extended_visitor_fields As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public visitor_profile_id As Integer = -1

    <DataMember()>
    <JsonProperty()>
    Public check_watch_lists_for_address As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public check_watch_lists_for_name As Boolean = False

    <DataMember()>
    <JsonProperty()>
    Public visitor_badge_types As String = ""

    ''' <summary>
    ''' Creates a profile in which every field holds its initializer default. Calling
    ''' SerializedJsonSettings on such an instance gives the default settings JSON.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The base parameterless constructor and the field initializers run before Fill. Every default
    ''' is therefore in place first, and only the values found in the row overlay them.
    ''' </summary>
    Public Sub New(ByVal dr As DataRow)
        Fill(dr)
    End Sub

    ''' <summary>
    ''' The order of steps decides precedence. Base fields load first, then name, then same-named
    ''' columns, then the Mifare keys, and finally json_settings. A later step overwrites an earlier
    ''' one for the same field.
    ''' </summary>
    Public Overrides Sub Fill(dr As DataRow)

        ' The base values are filled first. GetFields also returns public fields inherited from
        ' the base, so the reflective passes below see any inherited field that carries
        ' JsonProperty.
        MyBase.Fill(dr)

        name = NullToString(dr("name"))

        ' Get all the items that can be found as columns in the database
        Dim fields As FieldInfo() = Me.GetType().GetFields()
        ' GetFields with no arguments returns public fields only, which is why every setting is
        ' declared Public.
        For Each field As FieldInfo In fields

            ' Find out if this field is a JSON propety 
            Dim isJsonProperty As Boolean = False
            ' Both flags are reset for each field so that one field's attributes cannot carry over
            ' to the next.
            Dim fieldNotSynchronized As Boolean = False
            ' Attribute types are compared with Is, which is an exact type match. An attribute
            ' derived from JsonPropertyAttribute would not set the flag.
            For Each customAttribute In field.CustomAttributes

                If customAttribute.AttributeType Is GetType(JsonPropertyAttribute) Then
                    isJsonProperty = True
                ElseIf customAttribute.AttributeType Is GetType(FieldNotSynchronized) Then
                    fieldNotSynchronized = True
                End If
            Next

            ' If it is a JSON propert and exists in the DB...
            If isJsonProperty AndAlso Not fieldNotSynchronized AndAlso dr.Table.Columns(field.Name) IsNot Nothing Then
                ' Then try to find it, and cast it to the correct type
                Try
                    ' The If above needs the column to exist; DataColumnCollection's indexer
                    ' returns Nothing for an unknown name, so a missing column is skipped without
                    ' an exception. The raw cell is wrapped as a JToken and then converted to the
                    ' field's declared type. Any exception from the conversion is swallowed by the
                    ' empty Catch, which leaves the field at the value it already had.
                    Dim tok As JToken = JToken.FromObject(dr(field.Name))

                    ' To get a compiler error if the type changes:
                    ' field.SetValue(Me, [THIS CAST...])
                    Select Case field.FieldType
                        ' Each Case converts through the typed ToObject call. For example, an
                        ' integer column value 1 for a Boolean field gives True, and 0 gives
                        ' False.
                        Case GetType(String)
                            field.SetValue(Me, tok.ToObject(Of String)())
                            Exit Select
                        Case GetType(Boolean)
                            field.SetValue(Me, tok.ToObject(Of Boolean)())
                            Exit Select
                        Case GetType(Double)
                            field.SetValue(Me, tok.ToObject(Of Double)())
                            Exit Select
                        Case GetType(Long)
                            field.SetValue(Me, tok.ToObject(Of Long)())
                            Exit Select
                        ' A stored value outside the Integer range, such as 3000000000 from a
                        ' bigint column, fails here. The Catch then keeps the field's earlier
                        ' value.
                        Case GetType(Integer)
                            field.SetValue(Me, tok.ToObject(Of Integer)())
                            Exit Select
                        ' Other types, such as Byte() or the CompanyColors list, go through the
                        ' non-generic ToObject with the field's runtime type.
                        Case Else
                            field.SetValue(Me, tok.ToObject(field.FieldType))
                    End Select
                Catch ex As Exception

                End Try
            End If

        Next

        ' Some older records just have these columns
        mifare_key_a = NullToString(dr("mifare_key_a"))
        ' These assignments run after the column pass. Because neither key field carries
        ' JsonProperty, the JSON pass below never overwrites them.
        mifare_key_b = NullToString(dr("mifare_key_b"))

        ' Originally all "extensions" were added into this json setup.
        ' New columns can now be added, as all old columns have now been added.
        ' Collect all the older settings from json 
        json_settings = NullToString(dr("json_settings"))

        ' Sometimes the settings are not yet being stored in the json setup, so refresh them
        If String.IsNullOrEmpty(json_settings) Then
            ' When the column holds no JSON, the current state is serialized instead: defaults
            ' overlaid with any column values. The JSON pass below then reapplies those same
            ' values, so fields end unchanged but json_settings now holds a full settings string.
            json_settings = SerializedJsonSettings()
        End If

        ' For example, the text {"enable_musters":true} here sets enable_musters to True even if
        ' the column pass set it to False.
        If Not String.IsNullOrEmpty(json_settings) Then

            Dim obj As Newtonsoft.Json.Linq.JObject = Nothing

            ' DeserializeObject returns a general object. Text that is not valid JSON, or JSON
            ' that is not an object (for example an array), fails either here or at the assignment
            ' to JObject. Both cases are caught and leave obj as Nothing, so the JSON pass is
            ' skipped and the column values stand.
            Try
                obj = Newtonsoft.Json.JsonConvert.DeserializeObject(json_settings)
            Catch ex As Exception

            End Try

            If obj IsNot Nothing Then
                ' This pass checks only for JsonPropertyAttribute and never for
                ' FieldNotSynchronized. It is therefore the step that fills the fields the column
                ' pass skipped.
                For Each field As FieldInfo In Me.GetType().GetFields()
                    Dim isJsonProperty As Boolean = False
                    For Each customAttribute In field.CustomAttributes
                        If customAttribute.AttributeType Is GetType(JsonPropertyAttribute) Then
                            isJsonProperty = True
                            Exit For
                        End If
                    Next

                    ' The JObject indexer returns Nothing for an absent key, so only settings
                    ' present in the stored JSON are touched. A profile saved before a setting
                    ' existed keeps that setting's default.
                    If isJsonProperty AndAlso obj(field.Name) IsNot Nothing Then
                        Dim tok As JToken = obj(field.Name)
                        ' This conversion is not wrapped in a Try. A key whose value cannot
                        ' convert to the field type, such as "abc" for an Integer field, throws
                        ' out of Fill to its caller.
                        field.SetValue(Me, tok.ToObject(field.FieldType))
                    End If

                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds one JSON object keyed by field name from every field that carries
    ''' JsonPropertyAttribute, FieldNotSynchronized fields included. name, json_settings and the two
    ''' Mifare keys are never written because they lack the attribute. The result is what Fill
    ''' parses back, so a round trip through json_settings restores each non-null field.
    ''' </summary>
    Public Function SerializedJsonSettings() As String

        Dim jo As JObject = New JObject()
        For Each field As FieldInfo In Me.GetType().GetFields()

            ' The attribute test is the same exact-type check that Fill uses. That keeps the set
            ' of keys written here in line with the set of keys read back.
            Dim isJsonProperty As Boolean = False
            For Each customAttribute In field.CustomAttributes
                If customAttribute.AttributeType Is GetType(JsonPropertyAttribute) Then
                    isJsonProperty = True
                    Exit For
                End If
            Next

            If isJsonProperty Then
                Dim fieldValue As Object = field.GetValue(Me)
                ' Null values are left out rather than written as JSON null; for example,
                ' logo_file and company_validation_colors are omitted while unset. On reload, the
                ' missing key leaves such a field at its initializer.
                If fieldValue IsNot Nothing Then
                    ' JObject.Add throws if a name is already present, so each name returned by
                    ' GetFields must occur only once. Byte arrays become base64 strings here.
                    jo.Add(field.Name, JToken.FromObject(fieldValue))
                End If
            End If
        Next
        ' Serializing a JObject with default settings gives compact single-line text, for example
        ' {"doors_selected":"-1","uhf_validation":false,...}.
        Return JsonConvert.SerializeObject(jo)
    End Function

    ''' <summary>
    ''' Returns name unchanged, so the string form of a profile is whatever Fill or a caller last
    ''' put in name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return name
    End Function

    ''' <summary>
    ''' Fixed singular and plural display names for this record type override the base members.
    ''' </summary>
    Public Overrides Function GetSingularName() As String
        Return "Reader Profile"
    End Function

    Public Overrides Function GetPluralName() As String
        Return "Reader Profiles"
    End Function
End Class
