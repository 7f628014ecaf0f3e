' Holds a muster's name and description, read from a musters row.
Imports System.Runtime.Serialization
<ParentTable("musters", "name ASC", "name"), System.Runtime.Serialization.DataContract()>
Public Class MusterData
    Inherits BaseData

    <NotEmpty(), DataMember()>
    Public name As String
    <DataMember()>
    Public description As String

    Public Sub New()

    End Sub

    Public Sub New(dr As DataRow)
        Fill(dr)
    End Sub

    ''' <summary>
    ''' Sets id itself and does not call the base Fill, so the row only needs the id, name and
    ''' description columns.
    ''' </summary>
    Public Overrides Sub Fill(ByVal dr As DataRow)
        id = NullToInteger(dr("id"), -1)
        name = NullToString(dr("name"), "")
        description = NullToString(dr("description"), "")
    End Sub

    Public Overrides Function GetSingularName() As String
        Return "Muster"
    End Function

    Public Overrides Function GetPluralName() As String
        Return "Musters"
    End Function
End Class
