Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Ralvaria.Utilities

    ''' <summary>
    ''' General helpers shared by the Ralvaria libraries: null-safe conversions of database values,
    ''' Base64 serialization, exception text and the application data folder.
    ''' </summary>
    Public Module modGeneral

        Private Function IsNullValue(o As Object) As Boolean
            Return o Is Nothing OrElse IsDBNull(o)
        End Function

        Public Function NullToString(o As Object, Optional sDefault As String = "") As String
            If IsNullValue(o) Then Return sDefault
            Return o.ToString()
        End Function

        ''' <summary>Nothing, DBNull and text that is not a number give iDefault.</summary>
        Public Function NullToInteger(o As Object, iDefault As Integer) As Integer
            If IsNullValue(o) Then Return iDefault
            If TypeOf o Is Boolean Then Return If(CBool(o), 1, 0)
            Dim d As Double
            If Double.TryParse(o.ToString(), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, d) Then Return CInt(d)
            Return iDefault
        End Function

        ''' <summary>Nothing, DBNull and text that is not a number give dDefault; fractions are kept.</summary>
        Public Function NullToDecimal(o As Object, dDefault As Decimal) As Decimal
            If IsNullValue(o) Then Return dDefault
            Dim d As Decimal
            If Decimal.TryParse(Convert.ToString(o, Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, d) Then Return d
            Return dDefault
        End Function

        Public Function NullToInt(o As Object, iDefault As Integer) As Integer
            Return NullToInteger(o, iDefault)
        End Function

        ''' <summary>True for True, "true" and any non-zero number; Nothing and DBNull give bDefault.</summary>
        Public Function NullToBool(o As Object, bDefault As Boolean) As Boolean
            If IsNullValue(o) Then Return bDefault
            If TypeOf o Is Boolean Then Return CBool(o)
            Dim s As String = o.ToString().Trim()
            Dim d As Double
            If Double.TryParse(s, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, d) Then Return d <> 0
            Dim b As Boolean
            If Boolean.TryParse(s, b) Then Return b
            Return bDefault
        End Function

        Public Function NullToBoolean(o As Object) As Boolean
            Return NullToBool(o, False)
        End Function

        ''' <summary>Nothing, DBNull and text that is not a date give Date.MinValue.</summary>
        Public Function NullToDate(o As Object) As Date
            If IsNullValue(o) Then Return Date.MinValue
            If TypeOf o Is Date Then Return CDate(o)
            Dim dt As Date
            If Date.TryParse(o.ToString(), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dt) Then Return dt
            Return Date.MinValue
        End Function

        Public Function SerializeDatatoB64(o As Object) As String
            Using ms As New MemoryStream()
                Dim bf As New BinaryFormatter()
                bf.Serialize(ms, o)
                Return Convert.ToBase64String(ms.ToArray())
            End Using
        End Function

        Public Function DeSerializeDataFromB64(sB64 As String) As Object
            Using ms As New MemoryStream(Convert.FromBase64String(sB64))
                Dim bf As New BinaryFormatter()
                Return bf.Deserialize(ms)
            End Using
        End Function

        ''' <summary>The message of the exception and of each inner one, then at most iMaxStackLines lines of its stack trace.</summary>
        Public Function GetExceptionText(ex As Exception, iMaxStackLines As Integer) As String
            Dim sb As New Text.StringBuilder(ex.Message)
            Dim inner As Exception = ex.InnerException
            While inner IsNot Nothing
                sb.Append(" -> ").Append(inner.Message)
                inner = inner.InnerException
            End While
            If ex.StackTrace IsNot Nothing Then
                For Each sLine In ex.StackTrace.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).Take(iMaxStackLines)
                    sb.Append(vbNewLine).Append(sLine)
                Next
            End If
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' The application's folder under the user's application data, ending with a separator;
        ''' bCreate creates it when missing.
        ''' </summary>
        Public Function GetAndCreateAppDataPath(bCreate As Boolean) As String
            Dim sName As String = If(Reflection.Assembly.GetEntryAssembly()?.GetName().Name, "Ralvaria")
            Dim sPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Ralvaria", sName)
            If bCreate Then Directory.CreateDirectory(sPath)
            Return sPath & Path.DirectorySeparatorChar
        End Function

    End Module

End Namespace
