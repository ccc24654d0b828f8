Namespace Forwarding
    ''' <summary>
    ''' A list (access list, prefix list) that says whether a subnet passes it.
    ''' </summary>
    Friend Interface ISubnetFilter(Of TSubnet)
        Function IsSubnetIncluded(ByVal subnet As TSubnet) As Boolean
    End Interface
End Namespace
