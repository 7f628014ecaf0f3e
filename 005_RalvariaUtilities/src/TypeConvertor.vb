Namespace Ralvaria.Utilities

    Public Class TypeConvertor

        ''' <summary>The DbType for a column's .NET type; unknown types are DbType.Object.</summary>
        Public Shared Function ToDbType(t As Type) As DbType
            ' Type.GetTypeCode gives an enum its underlying type's code, so an Int32-based enum
            ' maps to DbType.Int32. A Nullable type, a Char or an unsigned integer falls through
            ' to DbType.Object.
            Select Case Type.GetTypeCode(t)
                Case TypeCode.Boolean : Return DbType.Boolean
                Case TypeCode.Byte : Return DbType.Byte
                Case TypeCode.Int16 : Return DbType.Int16
                Case TypeCode.Int32 : Return DbType.Int32
                Case TypeCode.Int64 : Return DbType.Int64
                Case TypeCode.Single : Return DbType.Single
                Case TypeCode.Double : Return DbType.Double
                Case TypeCode.Decimal : Return DbType.Decimal
                Case TypeCode.DateTime : Return DbType.DateTime
                Case TypeCode.String : Return DbType.String
            End Select
            ' Byte() and Guid both have TypeCode.Object, so they can only be told apart here,
            ' after the Select Case.
            If t Is GetType(Byte()) Then Return DbType.Binary
            If t Is GetType(Guid) Then Return DbType.Guid
            Return DbType.Object
        End Function

    End Class

End Namespace
