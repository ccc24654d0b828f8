Namespace netsimAccess

    ''' <summary>
    ''' Reply of the activateProductNonBEE operations of this proxy: the service's message and the
    ''' unlock code (Nothing when the reply carries none).
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/Selnero.TE.Services/NetsimAccess")> _
    Public Class ActivationResponse
        Public Property Message As String
        Public Property UnlockCode As String
    End Class

End Namespace
