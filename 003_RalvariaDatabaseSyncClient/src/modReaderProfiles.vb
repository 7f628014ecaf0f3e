' Loads a reader's profile by joining reader_profiles to readers on the reader ID held in
' settings. It decodes the base64 json_settings column as UTF-8 JSON and copies the websocket port
' and SSL flag into that same settings object. The typed helpers share one token lookup and fall
' back to -1, False or "" when a field is missing or has another type.
Imports System.Data.Common
Imports Newtonsoft.Json.Linq
Imports Ralvaria.Utilities

''' <summary>
''' Reader Profiles Module
''' </summary>
Public Module modReaderProfiles

    ''' <summary>
    ''' Returns False with sErr set only when an exception is caught, such as bad base64, invalid
    ''' JSON or a numeric overflow. When no row comes back, settings are left unchanged and the
    ''' result is True.
    ''' </summary>
    Public Function LoadReaderProfileFromDB(ByVal db As cDb, ByVal settings As cSettings, ByVal conn As DbConnection, ByVal trans As DbTransaction, ByRef sErr As String) As Object
        Dim bSuccess As Boolean = True
        Try
            Dim sSQL As String = String.Format("SELECT rp.json_settings FROM reader_profiles rp
                     LEFT JOIN readers r ON r.profile_id = rp.id 
                     WHERE r.id = {0}", settings.ReaderID)
            Dim dt As DataTable = db.GetDataTableBySQL(sSQL, conn, trans, sErr)
            If (dt IsNot Nothing) AndAlso (dt.Rows.Count > 0) Then
                ' A null column becomes "" and decodes to zero bytes; JObject.Parse then throws on
                ' the empty text, which lands in the Catch.
                Dim json_settings() As Byte = Convert.FromBase64String(NullToString(dt.Rows(0)("json_settings"), ""))
                Dim json As JObject = JObject.Parse(Text.Encoding.UTF8.GetString(json_settings))
                'Now Set DB vars based on fields
                settings.WebSocketPort = getIntSettingFromJson(json, "websocket_port")
                settings.SSLWebSocket = getBoolSettingFromJson(json, "websocket_ssl")
            End If
        Catch ex As Exception
            sErr = "Failed to Load Reader Profile: " & ex.Message
            bSuccess = False
        End Try
        Return bSuccess
    End Function

    Private Function getIntSettingFromJson(ByVal json As JObject, ByVal sFieldname As String) As Integer
        Dim iVal As Integer = -1
        Dim val As Object = getSettingFromJson(json, sFieldname)
        If (val IsNot Nothing) Then
            ' Json.NET holds JSON integers as Long, so an out-of-range value such as 3000000000
            ' throws OverflowException on this implicit narrowing.
            If TypeOf (val) Is Integer OrElse TypeOf (val) Is Long Then
                iVal = val
            ElseIf TypeOf (val) Is String Then
                ' TryParse writes 0 on failure, so "8443" gives 8443 but "abc" gives 0 rather than
                ' the -1 default.
                Integer.TryParse(val, iVal)
            End If
        End If
        Return iVal
    End Function
    Private Function getBoolSettingFromJson(ByVal json As JObject, ByVal sFieldname As String) As Boolean
        Dim bVal As Boolean = False
        Dim val As Object = getSettingFromJson(json, sFieldname)
        If (val IsNot Nothing) Then
            If TypeOf (val) Is Boolean Then
                bVal = val
            ElseIf TypeOf (val) Is String Then
                ' Accepts "true" or "False" in any case; unparsable text leaves False.
                Boolean.TryParse(val, bVal)
            End If
        End If
        Return bVal
    End Function
    Private Function getStringSettingFromJson(ByVal json As JObject, ByVal sFieldname As String) As String
        Dim sVal As String = ""
        Dim val As Object = getSettingFromJson(json, sFieldname)
        If (val IsNot Nothing) Then
            If TypeOf (val) Is String Then
                sVal = val
            End If
        End If
        Return sVal
    End Function
    Private Function getSettingFromJson(ByVal json As JObject, ByVal sFieldName As String) As Object
        Dim jToken As JToken = json.SelectToken(sFieldName)
        ' SelectToken takes a JSON path, so a dotted name can reach a nested field; floats, arrays
        ' and objects yield Nothing.
        If ((jToken IsNot Nothing) AndAlso (jToken.Type = JTokenType.Integer Or jToken.Type = JTokenType.Boolean)) Then
            Return CType(jToken, JValue).Value
        ElseIf ((jToken IsNot Nothing) AndAlso (jToken.Type = JTokenType.String)) Then
            Return CType(jToken, JValue).Value.ToString
        End If
        Return Nothing
    End Function

End Module
