Namespace Licensing
    Partial Public Class ActivationManager
        ''' <summary>
        ''' The account e-mail stored in products.xml; "" when none is (Username then gives the
        ''' placeholder account).
        ''' </summary>
        Public Function GetUserEmail() As String
            Return If(mActivationData Is Nothing, String.Empty, DecryptPassword(mActivationData.Username))
        End Function

        ''' <summary>
        ''' The account password stored in products.xml; "" when none is.
        ''' </summary>
        Public Function GetUserPwd() As String
            Return If(mActivationData Is Nothing, String.Empty, DecryptPassword(mActivationData.Password))
        End Function
    End Class
End Namespace
