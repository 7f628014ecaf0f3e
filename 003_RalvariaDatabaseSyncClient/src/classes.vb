Imports Ralvaria.Utilities.modGeneral

'Datatypes in Fields

'no need for a length for a string - is set in the table creation for the code

'Always stored as a number even though in the display it maybe a DDMMYYYY so a date combined with text
'int in the db
Public Class DBTypeInteger
    Inherits Attribute
End Class

'a boolean value - stored as number
'int in the db
Public Class DBTypeBoolean
    Inherits Attribute
    Public Property bDefault As Boolean
End Class

'a string - can be entered as "char(100)" in the table constructor
'text in the db
Public Class DBTypeString
    Inherits Attribute
    Public Property iSize As Integer
End Class

'multi-type 
'text in the db
Public Class DBTypeText
    Inherits Attribute
End Class

'a decimal and its details
'decimal in db
Public Class DBTypeDecimal
    Inherits Attribute
End Class

'a gis coordinate value Long Lat
'text in db
Public Class DBTypegishtml_coord_longlat
    Inherits Attribute
End Class

'specific for map references
'so not used just for linkage 
Public Class DBTypeBoundsNode
    Inherits Attribute
End Class

''' <summary>
''' Unlike the other marker attributes, this one is limited to fields and allowed once per field.
''' The others keep the default usage, which permits any target.
''' </summary>
<AttributeUsage(AttributeTargets.Field, AllowMultiple:=False)>
Public Class DBTypeImage
    Inherits Attribute
End Class

'a date and time
'datetime2 in the db
Public Class DBTypeDateTime
    Inherits Attribute
End Class

'the table's key; GenericTable writes the id column itself
Public Class DBTypePrimaryKey
    Inherits Attribute
End Class

'the version of a table's definition; a higher one makes cSyncDB rebuild the table
<AttributeUsage(AttributeTargets.Class)>
Public Class DBTableVersion
    Inherits Attribute
    Public Property iTableVersion As Integer
End Class
