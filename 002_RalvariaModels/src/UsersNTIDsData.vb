Option Strict On
Option Explicit On

<ParentTable("users_ntids", "created_at ASC", "name")>
<Runtime.Serialization.DataContract()> Public Class UsersNTIDsData : Inherits BaseData

    <Runtime.Serialization.DataMember()> Public user_id As Integer
    <Runtime.Serialization.DataMember()> Public ntid As String
    <Runtime.Serialization.DataMember()> Public sid As String
    <Runtime.Serialization.DataMember()> Public application_id As Integer

    Public Sub New()
    End Sub

    Public Sub New(dr As DataRow)
        MyBase.New
        Call Fill(dr)
    End Sub

    Public Overrides Sub Fill(dr As DataRow)
        ' Base columns are filled first, then the fields declared in this class.
        Call MyBase.Fill(dr)
        ' A database null user_id or application_id becomes -1, and null ntid or sid values
        ' become empty strings. application_id is read only where the row has that column.
        Me.user_id = NullToInteger(dr.Item("user_id"), -1)
        Me.ntid = NullToString(dr.Item("ntid"), "")
        Me.sid = NullToString(dr.Item("sid"), "")
        If dr.Table.Columns.Contains("application_id") Then Me.application_id = NullToInteger(dr.Item("application_id"), -1)
    End Sub

    Public Overrides Function GetSingularName() As String
        Return "User NTID"
    End Function

    Public Overrides Function GetPluralName() As String
        Return "User NTIDs"
    End Function

End Class
