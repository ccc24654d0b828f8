Namespace Model
    ''' <summary>
    ''' A class which is used to transfer data during the <see cref="ActivationModel.ActivationStatusChanged"/> Event.
    ''' </summary>
    Public NotInheritable Class ActivationStatusChangedEventArgs
        Inherits EventArgs

#Region " Properties "

        ''' <summary>
        ''' Set only by the constructor. The event carries just the new status, not the previous
        ''' one.
        ''' </summary>
        Private _Status As ActivationStatus
        ''' <summary>
        ''' New value of the <see cref="ActivationStatus"/> of the <see cref="ActivationModel"/>.
        ''' </summary>
        Public ReadOnly Property Status() As ActivationStatus
            Get
                Return _Status
            End Get
        End Property

#End Region

#Region " Constructor "

        Public Sub New(ByVal status As ActivationStatus)
            _Status = status
        End Sub

#End Region

    End Class
End Namespace
