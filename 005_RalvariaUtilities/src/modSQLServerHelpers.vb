Namespace Ralvaria.Utilities

    ''' <summary>
    ''' The parts are read only by these exact key names, which the builder compares without regard
    ''' to case.
    ''' </summary>
    Public Module modSQLServerHelpers

        ''' <summary>
        ''' Splits a SQL Server connection string ("Data Source=server\instance,port;Database=db;
        ''' Integrated Security=True" or "User ID=u;Password=p") into its parts.
        ''' </summary>
        Public Sub ParseSQLServerConnectionString(sConn As String, ByRef sServer As String, ByRef sInstance As String, ByRef sPort As String, ByRef sDatabase As String,
                                                  ByRef bWindowsAuth As Boolean, ByRef sUser As String, ByRef sPassword As String)
            ' An empty or Nothing string returns at once and leaves every ByRef argument as the
            ' caller passed it.
            If String.IsNullOrEmpty(sConn) Then Exit Sub
            Dim b As New Data.Common.DbConnectionStringBuilder()
            b.ConnectionString = sConn
            Dim o As Object = Nothing
            If b.TryGetValue("Data Source", o) Then
                Dim sSource As String = o.ToString()
                sPort = ""
                ' The port is cut off before the instance so the instance never includes it:
                ' "srv\SQLEXPRESS,1433" gives port "1433", then instance "SQLEXPRESS", then server
                ' "srv".
                If sSource.Contains(",") Then
                    sPort = sSource.Substring(sSource.IndexOf(",") + 1)
                    sSource = sSource.Substring(0, sSource.IndexOf(","))
                End If
                sInstance = ""
                If sSource.Contains("\") Then
                    sInstance = sSource.Substring(sSource.IndexOf("\") + 1)
                    sSource = sSource.Substring(0, sSource.IndexOf("\"))
                End If
                sServer = sSource
            End If
            If b.TryGetValue("Database", o) Then sDatabase = o.ToString()
            ' NullToBool treats "True" as true, but "SSPI" is neither a number nor a Boolean, so
            ' it gives False.
            bWindowsAuth = b.TryGetValue("Integrated Security", o) AndAlso modGeneral.NullToBool(o, False)
            ' A missing key leaves that argument's earlier value in place.
            If b.TryGetValue("User ID", o) Then sUser = o.ToString()
            If b.TryGetValue("Password", o) Then sPassword = o.ToString()
        End Sub

    End Module

End Namespace
