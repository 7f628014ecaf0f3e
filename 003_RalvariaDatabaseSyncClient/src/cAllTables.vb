''' <summary>
''' Every table of the client database, one public field each, named as the table; cSyncDB.GetTables
''' enumerates these fields.
''' </summary>
Public Class cAllTables
    ''' <summary>
    ''' Each field is created with the instance, so a new cAllTables already holds one table object
    ''' per table. Since the fields are named as their tables, renaming one changes the table name
    ''' that GetTables finds.
    ''' </summary>
    Public activity_queue As New ActivityQueueTable
    Public badge_types As New BadgeTypesTable
    Public badges As New BadgesTable
    Public catalog_items_pictures As New CatalogItemsPicturesTable
    Public catalog_items As New CatalogItemsTable
    Public categories As New CategoriesTable
    Public companies As New CompaniesTable
    Public issued_items As New IssuedItemsTable
    Public item_statuses As New ItemStatusesTable
    Public items_pictures As New ItemsPicturesTable
    Public items As New ItemsTable
    Public items_zones As New ItemsZonesTable
    Public jobs As New JobsTable
    Public logins_ntids As New LoginsNtidsTable
    ''' <summary>
    ''' Holds the rows MapViewObjectData fills; its record_id points into readers or zones,
    ''' depending on record_type.
    ''' </summary>
    Public map_view_objects As New MapViewObjectsTable
    Public map_view_summaries As New MapViewSummariesTable
    Public map_views As New MapViewsTable
    Public maps As New MapsTable
    Public muster_activities As New MusterActivitiesTable
    Public muster_sites_monitored_zones As New MusterSitesMonitoredZonesTable
    Public muster_sites_muster_to_zones As New MusterSitesMusterToZonesTable
    Public muster_sites As New MusterSitesTable
    Public reader_locations As New ReaderLocationsTable
    Public reader_profiles As New ReaderProfilesTable
    Public readers As New ReadersTable
    Public roles As New RolesTable
    Public settings As New SettingsTable
    Public udfs As New UdfsTable
    ''' <summary>
    ''' Holds the UserLastZoneData records even though that model names user_occupancy.
    ''' GetXPETypeFromTableName maps both names to UserLastZone, and the zone_id column becomes
    ''' current_zone_id.
    ''' </summary>
    Public users_last_zone As New UsersLastZoneTable
    Public users_ntids As New UsersNtidsTable
    Public users_pictures As New UsersPicturesTable
    Public users As New UsersTable
    Public users_udfs As New UsersUdfsTable
    Public versions As New VersionsTable
    ''' <summary>
    ''' Holds the rows ZoneData fills, loaded ordered by name.
    ''' </summary>
    Public zones As New ZonesTable
End Class
