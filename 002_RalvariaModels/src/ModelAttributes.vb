''' <summary>
''' Names the table a model's rows are read from and the ORDER BY text used when all of them are
''' loaded ("" for none). The third argument ("name" in every use) is not kept: nothing reads it.
''' </summary>
Public Class ParentTable
    Inherits Attribute

    Public table_name As String
    Public order_by As String

    Public Sub New(ByVal table_name As String, ByVal order_by As String, ByVal name_column As String)
        Me.table_name = table_name
        Me.order_by = order_by
    End Sub
End Class

''' <summary>
''' The field is not read from a same-named column when a record is synchronized. useInSDK marks
''' the ones the SDK still exposes.
''' </summary>
Public Class FieldNotSynchronized
    Inherits Attribute

    Public Property useInSDK As Boolean
End Class

''' <summary>
''' The field must hold a value.
''' </summary>
Public Class NotEmpty
    Inherits Attribute
End Class

''' <summary>
''' No two records may hold the same value in this field.
''' </summary>
Public Class NotDuplicate
    Inherits Attribute
End Class

''' <summary>
''' The longest text the field's column takes.
''' </summary>
Public Class MaxStringLength
    Inherits Attribute

    Public Property max_length As Integer
End Class
