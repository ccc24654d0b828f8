Namespace Api
    ''' <summary>
    ''' Both flags start as False.
    ''' </summary>
    Public Class FlagSet
        Public Property IsEnabled As Boolean
        Public Property IsVisible As Boolean
    End Class
End Namespace
