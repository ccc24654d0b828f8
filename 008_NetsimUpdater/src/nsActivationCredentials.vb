''' <summary>
''' The user name, password and activation key that the command-set updater sends with its
''' authorization and download calls.
''' </summary>
Public Class nsActivationCredentials
    Public Property Username As String
    Public Property Password As String
    Public Property ActivationKey As String
End Class
