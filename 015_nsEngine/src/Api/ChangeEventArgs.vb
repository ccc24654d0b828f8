' Event arguments carrying a single text message set at construction.
Namespace Api
Friend Class ChangeEventArgs
    Inherits EventArgs
    Public Property Message As String
    Public Sub New(messageText As String)
        Me.Message = messageText
    End Sub
End Class
End Namespace
