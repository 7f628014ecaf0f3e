Imports System.Runtime.Serialization

''' <summary>
''' Fields shared by the activity models. The derived model's Fill reads them from its row.
''' </summary>
<DataContract()>
Public MustInherit Class ActivityData
    Inherits BaseData

    <DataMember()> Public entry_granted As Boolean
    <DataMember()> Public reader_id As Integer
    <DataMember()> Public zone_start_id As Integer
    <DataMember()> Public zone_end_id As Integer
    <DataMember()> Public badge_no As String
    <DataMember()> Public user_id As Integer
    <DataMember()> Public user_name As String
    <DataMember()> Public timestamp As Date
    <DataMember()> Public zone_start_name As String
    <DataMember()> Public zone_end_name As String

End Class
