Namespace Ralvaria.Utilities

    ''' <summary>Measures the time since it was created.</summary>
    Public Class HiResTimer
        Private ReadOnly m_sw As Stopwatch = Stopwatch.StartNew()

        Public ReadOnly Property ElapsedMilliseconds As Long
            Get
                Return m_sw.ElapsedMilliseconds
            End Get
        End Property

    End Class

End Namespace
