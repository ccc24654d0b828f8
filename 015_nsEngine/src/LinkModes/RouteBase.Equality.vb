Namespace LinkModes
Partial Friend NotInheritable Class LearnedRoute(Of TAddressFamily)
    ''' <summary>
    ''' Equal on the fields GetHashCode uses: address, hop count, interface and source address.
    ''' </summary>
    Public Overloads Function Equals(other As LearnedRoute(Of TAddressFamily)) As Boolean Implements IEquatable(Of LearnedRoute(Of TAddressFamily)).Equals
        If ReferenceEquals(Me, other) Then Return True
        If ReferenceEquals(other, Nothing) Then Return False
        Return Me.NetworkAddress().Equals(other.NetworkAddress()) AndAlso Me.HopCount() = other.HopCount() AndAlso Me.LearnedOnInterface() = other.LearnedOnInterface() AndAlso Me.LearnedFromAddress().Equals(other.LearnedFromAddress())
    End Function
End Class

Partial Friend NotInheritable Class RedistributedRoute(Of TAddressFamily)
    ''' <summary>
    ''' Equal on the fields GetHashCode uses: address, hop count and source address.
    ''' </summary>
    Public Overloads Function Equals(other As RedistributedRoute(Of TAddressFamily)) As Boolean Implements IEquatable(Of RedistributedRoute(Of TAddressFamily)).Equals
        If ReferenceEquals(Me, other) Then Return True
        If ReferenceEquals(other, Nothing) Then Return False
        Return Me.NetworkAddress().Equals(other.NetworkAddress()) AndAlso Me.HopCount() = other.HopCount() AndAlso Me.LearnedFromAddress().Equals(other.LearnedFromAddress())
    End Function
End Class
End Namespace
