''' <summary>
''' Raised when a lab tree runs a search; Terms is the text searched for.
''' </summary>
Public Class SearchExecutedEventArgs
    Inherits EventArgs

    Public Property Terms As String
End Class
