Namespace Ralvaria.Forms

    ''' <summary>A list or combo box entry: the text shown and the ID it stands for.</summary>
    Public Class ItemWithID
        Public Text As String
        Public ID As Object

        Public Sub New(sText As String, oID As Object)
            Text = sText
            ID = oID
        End Sub

        Public Overrides Function ToString() As String
            Return Text
        End Function

        ''' <summary>Selects the entry of cbo whose ID equals oID; when none does, bClearIfNotFound clears the selection.</summary>
        Public Shared Sub SetComboEntry(cbo As ComboBox, oID As Object, bClearIfNotFound As Boolean)
            For i As Integer = 0 To cbo.Items.Count - 1
                Dim item As ItemWithID = TryCast(cbo.Items(i), ItemWithID)
                If item IsNot Nothing AndAlso Object.Equals(CLng(item.ID), CLng(oID)) Then
                    cbo.SelectedIndex = i
                    Exit Sub
                End If
            Next
            If bClearIfNotFound Then cbo.SelectedIndex = -1
        End Sub

    End Class

End Namespace
