Namespace Routing
    ''' <summary>
    ''' Where a routing protocol writes its console messages, by severity.
    ''' </summary>
    Public Interface OutputStream
        Sub OutputDebug(ByVal pMessage As String)
        Sub OutputDebug(ByVal pMessages() As String)
        Sub OutputInformation(ByVal pMessage As String)
        Sub OutputNotification(ByVal pMessage As String)
        Sub OutputWarning(ByVal pMessage As String)
    End Interface
End Namespace
