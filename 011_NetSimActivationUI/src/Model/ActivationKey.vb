Namespace Model
    ''' <summary>
    ''' A class containing the total context required as a key for activation
    ''' </summary>
    Public Class ActivationKey
        ''' <summary>
        ''' The string value of the Key
        ''' </summary>
        Public Property Key() As String

        ''' <summary>
        ''' The Sku name corresponding to the key
        ''' </summary>
        Public Property Sku() As String

        ''' <summary>
        ''' The activation status of the key
        ''' </summary>
        Public Property Status As ActivationKeyState

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New()
            ' None is the third member, with value 2. It has to be set explicitly, because the
            ' default enum value 0 is Activated.
            Status = ActivationKeyState.None
        End Sub

        ''' <summary>
        '''The possible values an activation key can have
        ''' </summary>
        Public Enum ActivationKeyState
            Activated
            Failed
            None
        End Enum
    End Class

End Namespace
