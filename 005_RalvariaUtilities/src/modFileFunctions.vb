Namespace Ralvaria.Utilities

    Public Module modFileFunctions

        ''' <summary>Writes (or with bAppend appends) sText to sFullPath; False with sErr set on failure.</summary>
        Public Function SaveTextToFile(sText As String, sFullPath As String, Optional ByRef sErr As String = "", Optional bAppend As Boolean = False) As Boolean
            Try
                If bAppend Then
                    IO.File.AppendAllText(sFullPath, sText)
                Else
                    IO.File.WriteAllText(sFullPath, sText)
                End If
                Return True
            Catch ex As Exception
                sErr = ex.Message
                Return False
            End Try
        End Function

    End Module

End Namespace
