''' <summary>
''' Maps the jobs table: name, description, and two INT references, company_id and parent_job_id.
''' </summary>
Public Class JobsTable
    Inherits GenericTable

    <DBTypeString()> Public name As String
    <DBTypeString()> Public description As String
    <DBTypeInteger()> Public company_id As Integer
    <DBTypeInteger()> Public parent_job_id As Integer

    Public Overrides Function getTableName() As String
        Return "jobs"
    End Function

End Class
