Namespace Api
    ''' <summary>
    ''' Switch stack settings of a device (router_type.Stack).
    ''' </summary>
    Friend Class StackConfig
    End Class

    ''' <summary>
    ''' The "enable secret" of a device (router_type.secret_password); Nothing when none is set.
    ''' </summary>
    Friend Class Encryptor
    End Class
End Namespace
