''' <summary>
''' Maps the activity_queue table and reports it as not a sync table; its constructor turns
''' IsEnabled on, overriding the base default of False.
''' </summary>
Public Class ActivityQueueTable
    Inherits GenericTable

    Public Sub New()
        IsEnabled = True
    End Sub

    <DBTypeString()> Public request As String
    ''' <summary>
    ''' The attribute, not the String field type, picks the column type, so this becomes an INT
    ''' column.
    ''' </summary>
    <DBTypeInteger()> Public reader_id As String
    <DBTypeDateTime()> Public timestamp As DateTime
    <DBTypeText()> Public message_content As String

    Public Overrides Function getTableName() As String
        Return "activity_queue"
    End Function

    Public Overrides Function IsSyncTable() As Boolean
        Return False
    End Function

End Class
