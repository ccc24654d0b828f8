Namespace Model
    ''' <summary>
    ''' A class used to transfer data during the <see cref="ActivationModel.ActivationFinished"/> Event.
    ''' </summary>
    Public NotInheritable Class ActivationFinishedEventArgs
        Inherits EventArgs

#Region " Constructor "

        ''' <param name="activationMode">The <see cref="ActivationMode"/> of the <see cref="ActivationModel"/>.</param>
        ''' <param name="isActivated">Whether Activation was successful</param>
        Public Sub New(activationMode As ActivationMode, isActivated As Boolean)
            ' Both values are fixed here and have no setters. Every handler of the event sees the
            ' same mode and outcome.
            _ActivationMode = activationMode
            _IsActivated = isActivated
        End Sub

#End Region

#Region " Properties "

        Private _ActivationMode As ActivationMode

        ''' <summary>
        ''' The ActivationMode of the <see cref="ActivationModel"/>.
        ''' </summary>
        Public ReadOnly Property ActivationMode() As ActivationMode
            Get
                Return _ActivationMode
            End Get
        End Property


        ''' <summary>
        ''' False means activation did not succeed. The mode alone says nothing about the outcome.
        ''' </summary>
        Private _IsActivated As Boolean

        ''' <summary>
        ''' Returns whether or not Activation was succesful.
        ''' </summary>
        Public ReadOnly Property IsActivated() As Boolean
            Get
                Return _IsActivated
            End Get
        End Property

#End Region

    End Class
End Namespace
