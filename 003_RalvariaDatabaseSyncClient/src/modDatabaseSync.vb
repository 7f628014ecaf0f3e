' Extracts one parameter's value from a query-style string; `Option Compare Text` makes the match
' case-insensitive.
Option Compare Text
Imports Ralvaria.Utilities

Public Module modDatabaseSync
    Public g_sApplicationVersion As String
    Public g_sINIPath As String
    Public Enum LOG_LEVEL
        [ERROR]
        SYNC
        WEBSOCKET
    End Enum

    Public objDBInfo As frmDBInfo = Nothing
    Public g_HttpClient As cHTTPClient = Nothing


    Public Function ParseURL(ByVal sURL As String, ByVal sSection As String) As String
        Dim Start As Integer, Ending As Integer
        Dim Output As String = ""
        ' Needs a leading `&`: for `"a=1&id=42&x=3"` and `"id"`, Start=4+4=8 and Ending=10, giving
        ' `"42"`; a first parameter, with no `&` before it, returns `""`.
        Start = InStr(sURL, "&" & sSection & "=")
        If Start > 0 Then
            Start += Len(sSection) + 2
            Ending = InStr(Start, sURL, "&")
            If Ending <= 0 Then
                Ending = Len(sURL) + 1
            End If
            Output = Mid(sURL, Start, Ending - Start)
        End If
        Return Output
    End Function
End Module
