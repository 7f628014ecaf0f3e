' Holds one holiday row, with a name, description, date range and yearly-repeat flag, filled from
' a DataRow after the base class fills its own fields. The ParentTable attribute ties it to the
' holidays table ordered by name, and ToString returns the name so lists can show it directly.
Imports System.Runtime.Serialization
<ParentTable("holidays", "name ASC", "name"), System.Runtime.Serialization.DataContract()>
Public Class HolidayData
    Inherits BaseData

    <NotEmpty(), NotDuplicate(), DataMember()>
    Public name As String
    <DataMember()>
    Public description As String
    <DataMember()>
    Public start_date As Date
    <DataMember()>
    Public end_date As Date
    <DataMember()>
    Public repeat_yearly As Boolean

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Fills at once from the row, so the row must carry every column that Fill reads.
    ''' </summary>
    Public Sub New(dr As DataRow)
        Fill(dr)
    End Sub

    Public Overrides Sub Fill(ByVal dr As DataRow)
        MyBase.Fill(dr)

        name = NullToString(dr("name"), "")
        description = NullToString(dr("description"), "")
        start_date = NullToDate(dr("start_date"))
        end_date = NullToDate(dr("end_date"))
        repeat_yearly = NullToBoolean(dr("repeat_yearly"))
    End Sub

    Public Overrides Function ToString() As String
        Return name
    End Function

    Public Overrides Function GetSingularName() As String
        Return "Holiday"
    End Function

    Public Overrides Function GetPluralName() As String
        Return "Holidays"
    End Function
End Class
