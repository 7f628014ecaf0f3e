Namespace Ralvaria.Utilities

    ''' <summary>
    ''' Hashes bytes with MD5.
    ''' </summary>
    Public Class cMD5Crypt

        Public Shared Function RunMd5HashAsByteArray(abData As Byte()) As Byte()
            Using md5 = Security.Cryptography.MD5.Create()
                ' A fresh MD5 instance per call, disposed afterwards, returns the 16-byte digest.
                Return md5.ComputeHash(abData)
            End Using
        End Function

    End Class

End Namespace
