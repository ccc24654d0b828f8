Namespace nsEngine
    Partial Friend Class NbarProtocolDiscovery
        ''' <summary>
        ''' Protocol discovery follows every protocol of the eleven baseline classes, as AutoQoS
        ''' discovery does.
        ''' </summary>
        Private Function GetDiscoveryTrafficToTrack() As IList(Of String)
            Return AutoDiscoveryQoS.GetDiscoveryTrafficToTrack()
        End Function
    End Class
End Namespace
