Namespace nsEngine
Partial Module TrafficFunctions

    ''' <summary>
    ''' The interface bandwidth in kbit/s: the configured "bandwidth" value when one is set,
    ''' otherwise the default for the interface type.
    ''' </summary>
    Public Function GetBandwidthByInterface(ByRef pRouter As router_type, ByVal pInterfaceID As Integer) As Double
        Dim lConfigured As String = pRouter.interface(pInterfaceID).Bandwidth
        If Not String.IsNullOrEmpty(lConfigured) AndAlso IsNumeric(lConfigured) AndAlso Val(lConfigured) > 0 Then
            Return Val(lConfigured)
        End If
        Return GetDefaultBandwidthByInterface(pRouter, pInterfaceID)
    End Function

End Module
End Namespace
