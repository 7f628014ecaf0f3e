''' <summary>
''' Maps muster_sites_monitored_zones, a link table whose two String fields are generated as INT
''' columns.
''' </summary>
Public Class MusterSitesMonitoredZonesTable
    Inherits GenericTable

    <DBTypeInteger()> Public muster_site_id As String
    <DBTypeInteger()> Public zone_id As String

    Public Overrides Function getTableName() As String
        Return "muster_sites_monitored_zones"
    End Function

End Class
