' Keeps one version string per table name in the versions table. GetAllVersions joins the versions
' of every sync table into a query-string fragment, and CalculateListVersionHash turns that
' fragment into a base64 MD5 digest, so any version change alters the hash. GetTableVersion and
' SetTableVersion read and upsert single rows. Versions are trimmed of spaces and CR/LF when read
' and when written, which keeps comparisons and hashes stable.
Imports Ralvaria.Utilities

Public Module modVersions

    Public Function CalculateListVersionHash(ByVal db As cDb, ByVal lTables As List(Of GenericTable)) As String

        'Generate Hash for the download version of the list
        Return GenerateHash(GetAllVersions(db, lTables))

    End Function

    Public Function GetAllVersions(ByVal db As cDb, ByVal lTables As List(Of GenericTable)) As String

        'Build The current list based on the local versions table
        Dim AllLocalVersions As DataRowCollection = db.GetDataRowsBySQL("SELECT * FROM VERSIONS")
        Dim sUrlList As String = "" 'This should iterate through each table
        Dim ht As Hashtable = New Hashtable
        ' If two rows share a name, the later row overwrites the earlier one in the table.
        For Each vr As DataRow In AllLocalVersions
            ht(vr.Item("name")) = vr.Item("version").ToString.Trim().Trim(ControlChars.CrLf)
        Next vr
        For Each table As GenericTable In lTables
            'Only get versions of sync tables.
            If table.IsSyncTable() Then
                Dim sCurrentVersion As String = ""
                If (ht.Contains(table.getTableName)) Then
                    sCurrentVersion = ht(table.getTableName)
                End If
                ' With "items" at version 5 and "users" absent, the result is "&items=5&users=".
                ' Order follows lTables, so reordering the list changes the hash.
                sUrlList &= String.Format("&{0}={1}", table.getTableName, sCurrentVersion)
            End If
        Next

        'Return List
        Return sUrlList

    End Function

    ''' <summary>
    ''' A missing row and a failed query both yield "", so callers cannot tell them apart.
    ''' </summary>
    Public Function GetTableVersion(ByVal sTable As String, ByVal db As cDb) As String
        Dim sVersion As String = ""
        Try
            Dim AllVersions As DataRowCollection = db.GetDataRowsBySQL("Select * from versions where name='" & Replace(sTable, "'", "''") & "'")
            If (AllVersions IsNot Nothing) AndAlso (AllVersions.Count > 0) Then
                sVersion = AllVersions(0).Item("version")
                sVersion = sVersion.Trim()
                'Trim tailing carriage return
                sVersion = sVersion.Trim(ControlChars.CrLf)
            Else
                sVersion = ""
            End If
        Catch ex As Exception
            sVersion = ""
        End Try
        Return sVersion
    End Function

    Public Sub SetTableVersion(ByVal sList As String, ByVal sDownloadedVersion As String, ByVal db As cDb, Optional ByVal conn As Data.Common.DbConnection = Nothing, Optional ByVal trans As Data.Common.DbTransaction = Nothing)
        Dim sErr As String = ""
        ' The count decides between UPDATE and INSERT. The same conn and trans are passed to every
        ' query, so the check and the write share one transaction when one is supplied.
        Dim iRowCount As Integer = db.ExecuteScalarQuery("SELECT Count(*) from versions where name = '" & Replace(sList, "'", "''") & "'", "", conn, trans, sErr)
        sDownloadedVersion = sDownloadedVersion.Trim()
        sDownloadedVersion = sDownloadedVersion.Trim(ControlChars.CrLf)
        If (iRowCount > 0) Then
            'Update Existing Version Table
            db.ExecuteNonQuery("UPDATE versions set version = '" & Replace(sDownloadedVersion, "'", "''") & "' WHERE name='" & Replace(sList, "'", "''") & "'", sErr, conn, trans)
        Else
            'Insert NEW Version Table Row
            db.ExecuteNonQuery("Insert into versions (name, version) values('" & Replace(sList, "'", "''") & "','" & Replace(sDownloadedVersion, "'", "''") & "')", sErr, conn, trans)
        End If
    End Sub

    Public Function GenerateHash(ByVal SourceText As String) As String
        ' UnicodeEncoding produces UTF-16 little-endian bytes, so this digest differs from an MD5
        ' taken over the UTF-8 bytes of the same text.
        Return Convert.ToBase64String(cMD5Crypt.RunMd5HashAsByteArray(New System.Text.UnicodeEncoding().GetBytes(SourceText)))
    End Function

End Module
