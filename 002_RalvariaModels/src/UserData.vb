Imports System.Runtime.Serialization

''' <summary>
''' The user of an activity, as far as the activity models fill it.
''' </summary>
<DataContract()>
Public Class UserData
    Inherits BaseData

    <DataMember()> Public badge_no As String
    <DataMember()> Public first_name As String
    <DataMember()> Public last_name As String
    <DataMember()> Public picture_id As Integer
    <DataMember()> Public company_name As String

    Public Sub New()
    End Sub

End Class
