Public Module modXPEModelDataTypes

    ''' <summary>
    ''' One member per model loaded by its table name; Unknown for any other table.
    ''' </summary>
    Public Enum ApplicationDataTypes
        Unknown = 0
        GroupZone
        Holiday
        LoggedInUserRole
        Login
        Map
        MapView
        MapViewObject
        MapViewSummary
        Muster
        MusterActivity
        Reader
        ReaderLocation
        ReaderProfile
        UserLastZone
        UsersNTID
        Zone
    End Enum

End Module
