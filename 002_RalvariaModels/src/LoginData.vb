' Represents one stored login account: identity, password material, approval and role links,
' access flags and alert preferences, filled from a logins row. Most fields carry
' FieldNotSynchronized, many with useInSDK set, while username and email are marked NotDuplicate.
' Field initializers give a new login role 1, user_added 1 and encryption method 1, but Fill
' replaces them with the row values, using -1 where those columns are null. Equality depends on
' username alone.
Imports System.Runtime.Serialization
<ParentTable("logins", "username ASC", "name"), System.Runtime.Serialization.DataContract()>
Public Class LoginData
    Inherits BaseData

    <NotDuplicate(), DataMember()>
    Public username As String
    <NotDuplicate(), DataMember()>
    Public email As String
    <DataMember(), FieldNotSynchronized(useInSDK:=True)>
    Public salt As String
    <DataMember(), FieldNotSynchronized(useInSDK:=True)>
    Public password As String
    <DataMember(), FieldNotSynchronized()>
    Public update_password As Boolean
    ''' <summary>
    ''' Fill does not read new_password, so it keeps whatever a caller assigns.
    ''' </summary>
    <DataMember(), FieldNotSynchronized()>
    Public new_password As String
    <DataMember(), FieldNotSynchronized(useInSDK:=True)>
    Public encryption_method As Integer = 1
    <DataMember(), FieldNotSynchronized(useInSDK:=True)>
    Public approved_by As Integer = -1
    <DataMember(), FieldNotSynchronized(useInSDK:=True)>
    Public added_from As String
    <NotEmpty(), DataMember(), FieldNotSynchronized(useInSDK:=True)>
    Public role_id As Integer = 1
    <DataMember(), FieldNotSynchronized(useInSDK:=True)>
    Public user_added As Integer = 1
    <DataMember(), FieldNotSynchronized(useInSDK:=True)>
    Public is_revoked As Boolean = False
    <DataMember(), FieldNotSynchronized(useInSDK:=True)>
    Public is_denied As Boolean = False
    <DataMember(), FieldNotSynchronized(useInSDK:=True)>
    Public pw_creation_date As Date
    <DataMember(), FieldNotSynchronized(useInSDK:=True)>
    Public alerts_on_data_manager As Boolean = False
    <DataMember(), FieldNotSynchronized(useInSDK:=True)>
    Public alerts_on_muster As Boolean = False
    <DataMember(), FieldNotSynchronized(useInSDK:=True)>
    Public alerts_on_panic As Boolean = False
    <DataMember(), FieldNotSynchronized(useInSDK:=True)>
    Public alerts_on_rfid As Boolean = False
    <DataMember()>
    Public user_id As Integer

    Public Sub New()

    End Sub

    Public Sub New(dr As DataRow)
        Fill(dr)
    End Sub

    Public Overrides Sub Fill(ByVal dr As DataRow)
        MyBase.Fill(dr)

        username = NullToString(dr("username"), "")
        email = NullToString(dr("email"), "")
        salt = NullToString(dr("salt"), "")
        password = NullToString(dr("password"), "")
        ' update_password is cleared on every fill, whatever the row holds, so it is True only
        ' after a caller sets it.
        update_password = False
        encryption_method = NullToInteger(dr("encryption_method"), -1)
        role_id = NullToInteger(dr("role_id"), -1)
        user_id = NullToInteger(dr("user_id"), -1)
        approved_by = NullToInteger(dr("approved_by"), -1)
        added_from = NullToString(dr("added_from"), "")
        user_added = NullToInteger(dr("user_added"), -1)
        is_revoked = NullToBoolean(dr("is_revoked"))
        is_denied = NullToBoolean(dr("is_denied"))
        pw_creation_date = NullToDate(dr("pw_creation_date"))
        alerts_on_rfid = NullToBoolean(dr("alerts_on_rfid"))
        alerts_on_muster = NullToBoolean(dr("alerts_on_muster"))
        alerts_on_data_manager = NullToBoolean(dr("alerts_on_data_manager"))
        alerts_on_panic = NullToBoolean(dr("alerts_on_panic"))
    End Sub

    Public Overrides Function ToString() As String
        Return username
    End Function

    ''' <summary>
    ''' Two logins are equal when their usernames match, even if every other field differs. Any
    ''' argument that is not a LoginData, including Nothing, returns False.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If TypeOf obj IsNot LoginData Then
            Return False
        End If
        Return Me.username = obj.username
    End Function

    Public Overrides Function GetSingularName() As String
        Return "Login"
    End Function

    Public Overrides Function GetPluralName() As String
        Return "Logins"
    End Function
End Class
