Namespace Routing
Partial Public Class DefaultOriginate

    ''' <summary>
    ''' "default-information originate" is configured (IsEnabled).
    ''' </summary>
    Public ReadOnly Property dos() As Boolean
        Get
            Return IsEnabled
        End Get
    End Property

    ''' <summary>
    ''' "always" is configured with it (AlwaysAdvertise).
    ''' </summary>
    Public ReadOnly Property dot() As Boolean
        Get
            Return AlwaysAdvertise
        End Get
    End Property

End Class
End Namespace
