Public Class CompaniesTable
    Inherits GenericTable

    <DBTypeString()> Public name As String
    ''' <summary>
    ''' No bDefault is given, so this BIT column gets no NOT NULL clause.
    ''' </summary>
    <DBTypeBoolean()> Public can_issue_to As Boolean

    Public Overrides Function getTableName() As String
        Return "companies"
    End Function

End Class
