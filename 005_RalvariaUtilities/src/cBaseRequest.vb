Namespace Ralvaria.Utilities

    ''' <summary>A request queued for the server: its name and its message text.</summary>
    Public MustInherit Class cBaseRequest

        Public MustOverride Function GetRequestName() As String

        Public MustOverride Function GetMessageContent() As String

    End Class

End Namespace
