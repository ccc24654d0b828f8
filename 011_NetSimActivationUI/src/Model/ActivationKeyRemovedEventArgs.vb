Namespace Model
    ''' <summary>
    ''' Class that is used to transfer data during when removing an activation key
    ''' </summary>
    Public Class ActivationKeyRemovedEventArgs
        Inherits EventArgs
        ''' <returns>
        ''' The <see cref="ActivationKey"/> involved in the removal process
        ''' </returns>
        Public Property ActivationKey() As ActivationKey
    End Class
End Namespace
