Imports System.Reflection

''' <summary>
''' Base for every local table. BuildCreateTableStatement reads the derived type's public fields by
''' reflection, so each marked public field becomes a column.
''' </summary>
Public MustInherit Class GenericTable
    Public IsEnabled As Boolean 'Indicates whether or not this table data is enabled to be used (used for null checks when table is disabled)

    'Helper constants to avoid any long pains in the process of creating the table data
    Protected Const TABLE_HELPER_PRIMARY_KEY As String = "int NOT NULL IDENTITY(1,1) PRIMARY KEY"
    Protected Const TABLE_HELPER_STRING As String = "VARCHAR(255)"
    Protected Const TABLE_HELPER_SHORT_STRING As String = "VARCHAR(55)"
    Protected Const TABLE_HELPER_INTEGER As String = "INTEGER"
    Protected Const TABLE_HELPER_DATETIME As String = "DATETIME2"
    Protected Const TABLE_HELPER_TEXT As String = "TEXT"
    Protected Const TABLE_HELPER_BOOLEAN As String = "BIT"
    Protected Const TABLE_CONSTRAINT As String = "NOT NULL"
    Protected Const TABLE_DEFAULT As String = "DEFAULT {0}"

    ''' <summary>
    ''' Internal ID For table.  Required for all derived tables at a minimum.
    ''' </summary>
    <DBTypePrimaryKey()> Public id As Integer

    ''' <summary>
    ''' Indicates whether or not this record has been deleted
    ''' </summary>
    <DBTypeDateTime()> Public deleted_at As DateTime

    Public MustOverride Function getTableName() As String

    ''' <summary>
    ''' Tables start disabled; a derived constructor must set IsEnabled to True to turn one on.
    ''' </summary>
    Protected Sub New()
        IsEnabled = False
    End Sub

    ''' <summary>
    ''' Derived tables override this to return False when they are not synced.
    ''' </summary>
    Public Overridable Function IsSyncTable() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Emits SQL Server style DDL, with IDENTITY, DATETIME2 and bracketed names. The class-level
    ''' version attribute is not read here.
    ''' </summary>
    Public Function BuildCreateTableStatement(iConnType As Utilities.DB_TYPES) As String
        'Keep internal ID name consistent amoung all of the tables
        Dim sReturn As String
        sReturn = String.Format("CREATE TABLE {0} (", getTableName)

        Dim _t As Type = Me.GetType
        Dim sFieldList As String = ""
        ' Includes inherited public fields, so deleted_at gets a column; IsEnabled has no marker
        ' and adds nothing. Column order is whatever GetFields returns.
        Dim fis() As FieldInfo = _t.GetFields(BindingFlags.Public Or BindingFlags.Instance)

        ' id is written literally first and skipped in the loop, so its marker is never read.
        sFieldList += "id INT NOT NULL IDENTITY(1,1) PRIMARY KEY,"

        For Each fi As FieldInfo In fis
            If fi.Name <> "id" Then
                Dim attributes As IList(Of CustomAttributeData) = fi.GetCustomAttributesData()
                If Not attributes Is Nothing AndAlso attributes.Count > 0 Then

                    ' Only the first attribute on a field is used; any further marker is ignored.
                    Dim cAttrib As CustomAttributeData = attributes(0)

                    ' Matched by type name; a marker not listed below adds no column.
                    Select Case cAttrib.Constructor.DeclaringType.Name
                        Case "DBTypeBoolean"
                            ' The default comes from a named argument called bDefault; when one is
                            ' present, the column also gets NOT NULL.
                            Dim sDefaultValue As String = GetAttValue(cAttrib, "bDefault")
                            If Not String.IsNullOrEmpty(sDefaultValue) Then sDefaultValue = " NOT NULL DEFAULT " & If(CBool(sDefaultValue), 1, 0)
                            sFieldList &= "[" & fi.Name & "]" & " " & "BIT" & sDefaultValue & ", "

                        Case "DBTypeDateTime"
                            ' Names are bracketed so columns such as name, value or timestamp are
                            ' read as identifiers.
                            sFieldList &= "[" & fi.Name & "]" & " " & "DATETIME2" & ","

                        Case "DBTypeInteger"
                            Dim sDefaultValue As String = GetAttValue(cAttrib, "iDefault")
                            If Not String.IsNullOrEmpty(sDefaultValue) Then sDefaultValue = " DEFAULT " & sDefaultValue
                            sFieldList &= "[" & fi.Name & "]" & " " & "INT " & sDefaultValue & ", "

                        Case "DBTypeString"
                            ' Size falls back to 255 only when the marker has no named arguments;
                            ' for example, iSize:=55 yields "[name] VARCHAR(55),".
                            sFieldList &= "[" & fi.Name & "]" & " " & "VARCHAR" & "(" & GetAttValue(cAttrib, "iSize", "255") & "),"
                        Case "DBTypeText"
                            sFieldList &= "[" & fi.Name & "]" & " " & "TEXT" & ","
                        Case "DBTypeImage"
                            sFieldList &= "[" & fi.Name & "]" & " " & "IMAGE" & ","
                        Case "DBTypeDecimal"
                            sFieldList &= "[" & fi.Name & "]" & " " & "DECIMAL" & ","
                    End Select
                End If
            End If
        Next

        ' Trim removes comma characters only at the ends of the list, not spaces.
        sFieldList = sFieldList.Trim(","c)

        sReturn &= sFieldList & ");" & vbNewLine & vbNewLine

        Return sReturn
    End Function

    ''' <summary>
    ''' Returns the named argument's value as text. sDefault is used only when there are no named
    ''' arguments at all; a marker with other named arguments but not this one yields an empty
    ''' string.
    ''' </summary>
    Public Shared Function GetAttValue(a As CustomAttributeData, sPropertyName As String, Optional sDefault As String = "") As String
        Dim sReturn As String = ""
        If a.NamedArguments.Count > 0 Then
            For Each ca As CustomAttributeNamedArgument In a.NamedArguments
                If ca.MemberName = sPropertyName Then Return CStr(ca.TypedValue.Value)
            Next
        Else
            sReturn = sDefault
        End If

        Return sReturn

    End Function

End Class
