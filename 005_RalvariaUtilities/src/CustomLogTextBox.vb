Namespace Ralvaria.Forms

    ''' <summary>A read-only log: each Log call appends a time-stamped line and scrolls to it.</summary>
    Public Class CustomLogTextBox
        Inherits RichTextBox

        Public Sub New()
            [ReadOnly] = True
        End Sub

        ''' <summary>iLevel 0 is an error and is shown in red.</summary>
        Public Sub Log(sMessage As String, iLevel As Integer)
            SelectionStart = TextLength
            SelectionColor = If(iLevel = 0, Color.Red, ForeColor)
            AppendText(Date.Now.ToString("HH:mm:ss") & "  " & sMessage & vbNewLine)
            ScrollToCaret()
        End Sub

    End Class

End Namespace
