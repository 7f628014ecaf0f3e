Imports System.Globalization
Imports System.Threading
Imports Ralvaria.Models
Imports Xunit

Public Class ModelTests

    ' A row with the space-separated columns (all typed Object), the given name/value pairs set
    ' and every other column null.
    Private Shared Function Row(sColumns As String, ParamArray nv() As Object) As DataRow
        ' Every column is typed Object, so values are stored as given with no conversion by the
        ' DataTable.
        Dim dt As New DataTable()
        For Each c In sColumns.Split(" "c)
            dt.Columns.Add(c, GetType(Object))
        Next
        Dim dr As DataRow = dt.NewRow()
        ' Read two at a time, an even index being the column name and the next its value; columns
        ' never set stay DBNull.
        For i = 0 To nv.Length - 1 Step 2
            dr(CStr(nv(i))) = nv(i + 1)
        Next
        dt.Rows.Add(dr)
        Return dr
    End Function

    <Fact>
    Public Sub NullsBecomeTheDocumentedDefaults()
        ' All columns present but null: ids become -1 and text becomes empty.
        Dim r As New ReaderData(Row("id name guid door_id zone_id card_and_pin_mode"))
        Assert.Equal(-1, r.id)
        Assert.Equal("", r.name)
        Assert.Equal(-1, r.door_id)
        Assert.Equal(-1, r.card_and_pin_mode)
        ' An absent column keeps the initializer.
        Assert.Equal(0, New ReaderData(Row("id name guid door_id")).card_and_pin_mode)

        ' ba_image holds a string, not a byte array, and comes out as Nothing; the null height and
        ' meters_per_pixel become -1 as decimals.
        Dim m As New MapData(Row("id name description height width google_map_json reference_points clockwise_rotation_to_north_alignment meters_per_pixel ba_image", "ba_image", "not bytes"))
        Assert.Equal(-1D, m.height)
        Assert.Equal(-1D, m.meters_per_pixel)
        Assert.Null(m.ba_image)

        Dim s As New MapViewSummaryData(Row("id map_view_id name query_sql color child_map_view_id display_order", "name", "Lobby"))
        ' ToString joins id and name with a colon, the null id giving -1.
        Assert.Equal("-1:Lobby", s.ToString())

        ' Null role_id and encryption_method become -1, and the null is_revoked becomes False.
        Dim l As New LoginData(Row("id username email salt password encryption_method role_id user_id approved_by added_from user_added is_revoked is_denied pw_creation_date alerts_on_rfid alerts_on_muster alerts_on_data_manager alerts_on_panic"))
        Assert.Equal(-1, l.encryption_method)
        Assert.Equal(-1, l.role_id)
        Assert.False(l.is_revoked)
    End Sub

    <Fact>
    Public Sub FillKeepsFractionsAndOptionalColumns()
        ' width arrives as a Double, 640.25, and reaches the Decimal field unrounded.
        Dim m As New MapData(Row("id name description height width google_map_json reference_points clockwise_rotation_to_north_alignment meters_per_pixel ba_image", "meters_per_pixel", 0.5D, "width", 640.25))
        Assert.Equal(0.5D, m.meters_per_pixel)
        Assert.Equal(640.25D, m.width)
        ' application_id is read when its column exists and left at 0 when the column is absent.
        Assert.Equal(3, New UsersNTIDsData(Row("id user_id ntid sid application_id", "application_id", 3)).application_id)
        Assert.Equal(0, New UsersNTIDsData(Row("id user_id ntid sid")).application_id)
    End Sub

    <Fact>
    Public Sub ReaderProfileTakesColumnsThenJsonAndRoundTrips()
        Const cols As String = "id name mifare_key_a mifare_key_b json_settings disable_login freedom_access doors_selected"
        ' json_settings sets freedom_access false and a uhf_validation_code, while the columns set
        ' freedom_access true and disable_login false.
        Dim p As New ReaderProfileData(Row(cols, "name", "P", "mifare_key_a", "A",
            "json_settings", "{""freedom_access"":false,""uhf_validation_code"":""X""}",
            "disable_login", False, "freedom_access", True, "doors_selected", "5"))
        Assert.False(p.disable_login)            ' column over the initializer True
        Assert.False(p.freedom_access)           ' json over the column
        Assert.Equal("X", p.uhf_validation_code) ' not synchronized: json only
        Assert.Equal("-1", p.doors_selected)     ' not synchronized: column ignored
        Assert.Equal("A", p.mifare_key_a)

        p.visitor_profile_id = 12
        ' visitor_profile_id, set after reading, goes into SerializedJsonSettings; a profile built
        ' from that JSON alone gets it back along with disable_login and the validation code.
        Dim q As New ReaderProfileData(Row(cols, "json_settings", p.SerializedJsonSettings()))
        Assert.Equal(12, q.visitor_profile_id)
        Assert.False(q.disable_login)
        Assert.Equal("X", q.uhf_validation_code)

        ' No json_settings: it is built from the values read.
        Dim e As New ReaderProfileData(Row(cols, "disable_login", False))
        ' With json_settings null the JSON is written from the fields, so it holds disable_login
        ' as false.
        Assert.Contains("""disable_login"":false", e.json_settings)
    End Sub

    Private Shared Function Role(iDays As Integer, ParamArray nv() As Object) As LoggedInUserRoleData
        ' The column list is fixed and nv sets only the named ones; by the tests below, iDays acts
        ' as a password age limit in days, 0 meaning no limit.
        Return New LoggedInUserRoleData(Row("id username is_admin can_add_records can_delete_records can_edit_records can_view_records can_enter_exit_users can_set_badge_status activity_columns enabled_pages startup_page layout_locked enabled_reports can_print_badges enabled_bdf allow_update_badge user_id pw_creation_date is_revoked is_denied encryption_method", nv), iDays)
    End Function

    <Fact>
    Public Sub RolePermissionsAndPasswordExpiry()
        Dim editor = Role(0, "can_edit_records", True, "enabled_reports", "1;4", "enabled_bdf", "b", "encryption_method", 1)
        ' can_edit_records alone also yields CanView and CanSetBadgeStatus; And evaluates all
        ' three calls.
        Assert.True(editor.CanView() And editor.CanSetBadgeStatus() And editor.CanLogin())
        ' Or evaluates all three calls, so each must be False.
        Assert.False(editor.CanEnterExit() Or editor.CanPrintBadges() Or editor.CanAllowUpdateBadge())
        ' The stored "1;4" comes back with commas.
        Assert.Equal("1,4", editor.enabled_reports)
        Assert.Equal("b", editor.enabled_bdfs)
        Dim admin = Role(0, "is_admin", True, "is_denied", True)
        ' is_admin grants every permission checked, but is_denied still blocks CanLogin.
        Assert.True(admin.CanView() And admin.CanEdit() And admin.CanEnterExit() And admin.CanPrintBadges() And admin.CanAllowUpdateBadge())
        Assert.False(admin.CanLogin())
        ' A row with every flag null cannot view.
        Assert.False(Role(0).CanView())

        Dim old As Date = Date.UtcNow.AddDays(-100)
        ' A password 100 days old is past a 90-day limit but within 120, and a limit of 0 never
        ' expires it by age.
        Assert.True(Role(90, "encryption_method", 1, "pw_creation_date", old).expired)
        Assert.False(Role(120, "encryption_method", 1, "pw_creation_date", old).expired)
        Assert.False(Role(0, "encryption_method", 1, "pw_creation_date", old).expired)
        ' encryption_method 0 sets expired even with limit 0 and no creation date.
        Assert.True(Role(0, "encryption_method", 0).expired)
        Assert.False(Role(0).expired) ' a null method is -1, not 0
        Dim r = Role(0, "encryption_method", 0)
        r.encryption_method = 2
        ' Changing the method to 2 and checking again clears expired.
        r.CheckPasswordExpiration(0)
        Assert.False(r.expired)
    End Sub

    <Fact>
    Public Sub MusterActivityFillsUserBaseData()
        ' entry_granted is the Integer 1 and reads as True; last_name and came_from_zone_name stay
        ' null.
        Dim dr = Row("id entry_granted reader_id zone_start_id zone_end_id badge_no user_id timestamp muster_site_id first_name last_name picture_id company_name came_from_zone_name scanned_zone_name reader_name",
            "user_id", 9, "badge_no", "B1", "first_name", "Ann", "scanned_zone_name", "Yard", "entry_granted", 1)
        ' The True argument also builds the user object from the row's user columns.
        Dim m As New MusterActivityData(dr, True)
        Assert.True(m.entry_granted)
        Assert.Equal(-1, m.id)
        Assert.Equal(0, m.muster_id) ' absent optional column
        Assert.Null(m.status)
        Assert.Equal(9, m.user.id)
        Assert.Equal("B1", m.user.badge_no)
        Assert.Equal("Ann", m.user.first_name)
        Assert.Equal("", m.user.last_name)
        Assert.Equal(-1, m.user.picture_id)
        ' scanned_zone_name fills zone_end_name, and the null came_from_zone_name gives an empty
        ' zone_start_name.
        Assert.Equal("Yard", m.zone_end_name)
        Assert.Equal("", m.zone_start_name)

        ' Without the flag, user stays Nothing until FillUserBaseDataFromSelf runs.
        Dim s As New MusterActivityData(dr)
        Assert.Null(s.user)
        s.zone_end_name = "Kept"
        s.FillUserBaseDataFromSelf(dr)
        Assert.Equal(9, s.user.id)
        Assert.Equal("B1", s.user.badge_no)
        ' FillUserBaseDataFromSelf builds only the user; the zone_end_name set in between is kept.
        Assert.Equal("Kept", s.zone_end_name)
    End Sub

    <Fact>
    Public Sub ReaderLocationLatitudeAndLongitude()
        ' Stored text uses a dot, whatever the machine's decimal mark.
        Dim ci = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        ' The text separates latitude and longitude with a semicolon and uses a dot as decimal
        ' mark.
        Dim l As New ReaderLocationData(Row("id reader_id location_lat_lng", "reader_id", 4, "location_lat_lng", "51.5;-0.12"))
        Assert.Equal(4, l.reader_id)
        Try
            ' Under de-DE these still read as 51.5 and -0.12.
            Assert.Equal(51.5, l.GetLatitude())
            Assert.Equal(-0.12, l.GetLongitude())
        Finally
            Thread.CurrentThread.CurrentCulture = ci
        End Try
        Dim n As New ReaderLocationData(Row("id reader_id location_lat_lng"))
        Assert.Equal(-1, n.reader_id)
        ' With no location text GetLongitude throws; ThrowsAny accepts any exception type.
        Assert.ThrowsAny(Of Exception)(Function() n.GetLongitude())
    End Sub

End Class
