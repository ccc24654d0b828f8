''' <summary>
''' One activation as the NetsimAccess service takes it (XML-serialized): the account, and the
''' product named by its key or its sku.
''' </summary>
Public Class ActivationData
    Public Enum ProductIdentifierEnum
        ActivationKey = 1
        Sku = 2
    End Enum

    Public Property Username As String
    Public Property UserPass As String
    Public Property ActivationKey As String
    Public Property ProductSku As String
    Public Property ProductIdentifier As ProductIdentifierEnum = ProductIdentifierEnum.ActivationKey
End Class

''' <summary>The service's answer to one ActivationData.</summary>
Public Class ActivationResponse
    Public Property ActivationKey As String
    Public Property ProductSku As String
    Public Property ResponseCode As Activation.NetsimActivationResponseCodes
End Class
