Namespace NetSim
''' <summary>
''' One message of the engine's OutputMessage event, which has the form
''' "device/$/KEY/$/text", e.g. "2/$/KEY/$/R2#". Device -1 is a message for no device.
''' </summary>
Public Class NetSimResponse

    ''' <summary>
    ''' The device the message came from; -1 when it names none.
    ''' </summary>
    Public Property DeviceId As Integer = -1

    Public Shared Function ParseResponse(ByVal message As String) As NetSimResponse
        Dim response As New NetSimResponse
        Dim id As Integer
        If message IsNot Nothing AndAlso message.Contains("/$/") AndAlso
           Integer.TryParse(message.Substring(0, message.IndexOf("/$/")), id) Then
            response.DeviceId = id
        End If
        Return response
    End Function

End Class
End Namespace
