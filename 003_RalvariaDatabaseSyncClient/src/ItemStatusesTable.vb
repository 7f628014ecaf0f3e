''' <summary>
''' Maps item_statuses: a name and a nullable okay BIT column.
''' </summary>
Public Class ItemStatusesTable
    Inherits GenericTable

    <DBTypeString()> Public name As String
    <DBTypeBoolean()> Public okay As Boolean

    Public Overrides Function getTableName() As String
        Return "item_statuses"
    End Function

End Class
