' Maps an IP version mode to a new address-family configurator built from the given number, and
' throws NotImplementedException for any other mode value.
Namespace EigrpRouting
    Friend Class AddressFactory

        Public Shared Function Create(ByVal number As Integer _
          , ByVal mode As nsEngine.Common.ChecksumMode) As IRouterConfigurator

            Select Case mode
                Case nsEngine.Common.ChecksumMode.IPv4
                    Return New Ipv4Family(number)

                Case nsEngine.Common.ChecksumMode.IPv6
                    Return New Ipv6Family(number)

                Case Else
                    Throw New System.NotImplementedException("Unknown IPVersionEnum")
            End Select
        End Function

    End Class
End Namespace
