Namespace Licensing
    Partial Public Class ActivationManager
        ''' <summary>
        ''' The activation service client of the single-user check (Nothing in licence-server mode).
        ''' </summary>
        Friend ReadOnly Property Activation As CytaFen.Activation
            Get
                Return mActivation
            End Get
        End Property
    End Class
End Namespace
