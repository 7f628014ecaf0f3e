' Describes the permissions and login state of the signed-in account, built from one row that
' carries both role flags and login columns. Fill copies the row into fields, and the two-argument
' constructor then runs CheckPasswordExpiration, which is the only code here that sets expired.
' The Can methods combine the raw flags, and is_admin grants most permissions on its own. Fields
' marked FieldNotSynchronized hold per-login state rather than role settings.
Imports System.Runtime.Serialization
<ParentTable("roles", "name DESC", "name"), System.Runtime.Serialization.DataContract()>
Public Class LoggedInUserRoleData
    Inherits BaseData

    ' Role properties
    ' Add any more permissions you want to record here
    <DataMember()>
    Public username As String
    <DataMember()>
    Public is_admin As Boolean
    <DataMember()>
    Public can_add_records As Boolean
    <DataMember()>
    Public can_delete_records As Boolean
    <DataMember()>
    Public can_edit_records As Boolean
    <DataMember()>
    Public can_view_records As Boolean
    <DataMember()>
    Public can_enter_exit_users As Boolean
    <DataMember()>
    Public can_set_badge_status As Boolean
    <DataMember()>
    Public activity_columns As String
    <DataMember()>
    Public enabled_pages As String
    <DataMember()>
    Public startup_page As Integer
    <DataMember()>
    Public layout_locked As Boolean
    <DataMember()>
    Public enabled_reports As String
    <DataMember()>
    Public can_print_badges As Boolean
    <DataMember()>
    Public enabled_bdfs As String
    <DataMember()>
    Public allow_update_badge As Boolean
    <DataMember()>
    Public user_id As Integer

    ''' <summary>
    ''' These fields come from the login columns of the same row; expired is not among the columns
    ''' Fill reads.
    ''' </summary>
    <DataMember(), FieldNotSynchronized()>
    Public pw_creation_date As Date
    <DataMember(), FieldNotSynchronized()>
    Public expired As Boolean
    <DataMember(), FieldNotSynchronized()>
    Public is_revoked As Boolean
    <DataMember(), FieldNotSynchronized()>
    Public is_denied As Boolean
    <DataMember(), FieldNotSynchronized()>
    Public encryption_method As Integer

    Public Sub New()

    End Sub

    Public Sub New(ByVal drPermissions As DataRow)
        Fill(drPermissions)
    End Sub

    ''' <summary>
    ''' Fill must run before the check, since the check reads encryption_method and pw_creation_date
    ''' from the filled fields.
    ''' </summary>
    Public Sub New(ByVal drPermissions As DataRow, ByVal iExpirationDays As Integer)
        Fill(drPermissions)
        CheckPasswordExpiration(iExpirationDays)
    End Sub

    Public Overrides Sub Fill(ByVal drPermissions As DataRow)
        MyBase.Fill(drPermissions)

        username = NullToString(drPermissions("username"), "")
        is_admin = NullToBoolean(drPermissions("is_admin"))
        can_add_records = NullToBoolean(drPermissions("can_add_records"))
        can_delete_records = NullToBoolean(drPermissions("can_delete_records"))
        can_edit_records = NullToBoolean(drPermissions("can_edit_records"))
        can_view_records = NullToBoolean(drPermissions("can_view_records"))
        can_enter_exit_users = NullToBoolean(drPermissions("can_enter_exit_users"))
        can_set_badge_status = NullToBoolean(drPermissions("can_set_badge_status"))
        activity_columns = NullToString(drPermissions("activity_columns"), "")
        enabled_pages = NullToString(drPermissions("enabled_pages"), "")
        ' A null startup_page or user_id yields -1 rather than 0.
        startup_page = NullToInteger(drPermissions("startup_page"), -1)
        layout_locked = NullToBoolean(drPermissions("layout_locked"))
        ' Semicolon separators in the stored report list become commas, so "3;7;9" is exposed as
        ' "3,7,9".
        enabled_reports = NullToString(drPermissions("enabled_reports"), "").Replace(";", ",")
        can_print_badges = NullToBoolean(drPermissions("can_print_badges"))
        enabled_bdfs = NullToString(drPermissions("enabled_bdf"), "")
        allow_update_badge = NullToBoolean(drPermissions("allow_update_badge"))
        user_id = NullToInteger(drPermissions("user_id"), -1)

        pw_creation_date = NullToDate(drPermissions("pw_creation_date"))
        is_revoked = NullToBoolean(drPermissions("is_revoked"))
        is_denied = NullToBoolean(drPermissions("is_denied"))
        encryption_method = NullToInteger(drPermissions("encryption_method"), -1)
    End Sub

    Public Function GetName() As String
        Return username
    End Function

    Public Function LoginID() As Integer
        Return id
    End Function

    Public Function UserID() As Integer
        Return user_id
    End Function

    Public Function IsAdmin() As Boolean
        Return is_admin
    End Function

    ''' <summary>
    ''' Recomputes expired from scratch on each call. An encryption_method of 0 marks the password
    ''' expired whatever days is. Otherwise, with days above zero, it expires once pw_creation_date
    ''' plus days is earlier than now: a password created ten days ago with days = 7 gives a date
    ''' three days in the past, so expired becomes True. With days = 0 or below it stays False. A
    ''' null encryption_method becomes -1 in Fill and does not meet the first rule.
    ''' </summary>
    Public Sub CheckPasswordExpiration(ByVal days As Integer)
        expired = False

        If encryption_method = 0 Then
            ' If they have a special encryption method series (not 1, or 2), we set it to also expire when expiration
            ' is set to be active (used for HWS backwards compatibility)
            expired = True
        End If

        If Not expired AndAlso days > 0 Then
            expired = pw_creation_date.AddDays(days) < Date.UtcNow
        End If
    End Sub

    Public Function IsRevoked() As Boolean
        Return is_revoked
    End Function

    Public Function IsDenied() As Boolean
        Return is_denied
    End Function

    Public Function CanView() As Boolean
        ' Viewing is granted to admins and to anyone who can edit, even without can_view_records.
        Return is_admin Or can_edit_records Or can_view_records
    End Function

    Public Function CanEnterExit() As Boolean
        Return is_admin Or can_enter_exit_users
    End Function

    Public Function CanLogin() As Boolean
        ' Revocation and denial each block login on their own; admin status does not override
        ' them.
        Return Not is_revoked And Not is_denied
    End Function

    Public Function CanEdit() As Boolean
        Return is_admin Or can_edit_records
    End Function

    Public Function CanSetBadgeStatus() As Boolean
        ' Goes through CanEdit, so admins and editors can also set badge status.
        Return can_set_badge_status Or CanEdit()
    End Function

    Public Function CanPrintBadges() As Boolean
        Return can_print_badges Or is_admin
    End Function

    Public Function CanAllowUpdateBadge() As Boolean
        Return allow_update_badge Or is_admin
    End Function

    Public Overrides Function ToString() As String
        Return username
    End Function

    Public Overrides Function GetSingularName() As String
        Return "Logged in Role"
    End Function

    Public Overrides Function GetPluralName() As String
        Return "Logged in Roles"
    End Function

End Class
