Imports System.Net.Http

Namespace Ralvaria.Utilities

    ''' <summary>Posts and gets over HTTP; failures come back as text.</summary>
    Public Class cHTTPClient
        Private Shared ReadOnly m_client As New HttpClient()

        ''' <summary>The body as text, or as a Byte array when bAsString is False; an error as text.</summary>
        Public Async Function HttpPost(sURL As String, sPostData As String, bAsString As Boolean) As Task(Of Object)
            Try
                Using content As New StringContent(sPostData, Text.Encoding.UTF8, "application/x-www-form-urlencoded")
                    Using response = Await m_client.PostAsync(sURL, content)
                        If Not response.IsSuccessStatusCode Then Return "HttpPost Error: " & CInt(response.StatusCode) & " " & response.ReasonPhrase
                        If bAsString Then Return Await response.Content.ReadAsStringAsync()
                        Return Await response.Content.ReadAsByteArrayAsync()
                    End Using
                End Using
            Catch ex As Exception
                Return "HttpPost Error: " & GetExceptionText(ex, 0)
            End Try
        End Function

        ''' <summary>The body, or text containing "HttpGet Error" on failure.</summary>
        Public Async Function HttpGet(sURL As String) As Task(Of String)
            Try
                Using response = Await m_client.GetAsync(sURL)
                    If Not response.IsSuccessStatusCode Then Return "HttpGet Error: " & CInt(response.StatusCode) & " " & response.ReasonPhrase
                    Return Await response.Content.ReadAsStringAsync()
                End Using
            Catch ex As Exception
                Return "HttpGet Error: " & GetExceptionText(ex, 0)
            End Try
        End Function

    End Class

End Namespace
