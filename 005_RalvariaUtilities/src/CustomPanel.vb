Namespace Ralvaria.Controls

    ''' <summary>A double-buffered panel that scrolls its contents.</summary>
    Public Class CustomPanel
        Inherits Panel

        Public Sub New()
            AutoScroll = True
            DoubleBuffered = True
        End Sub

    End Class

End Namespace
