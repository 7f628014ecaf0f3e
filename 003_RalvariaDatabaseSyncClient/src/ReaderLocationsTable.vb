''' <summary>
''' Maps reader_locations, storing each reader's location_lat_lng as a single VARCHAR(255) string.
''' </summary>
<DBTableVersion(iTableVersion:=1)>
Public Class ReaderLocationsTable
    Inherits GenericTable

    <DBTypeInteger()> Public reader_id As Integer
    <DBTypeString()> Public location_lat_lng As String

    Public Overrides Function getTableName() As String
        Return "reader_locations"
    End Function

End Class
