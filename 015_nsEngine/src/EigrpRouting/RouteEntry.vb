Namespace EigrpRouting

    ''' <summary>
    ''' Represents an EIGRP route entry with its metric inputs.
    ''' </summary>
    Friend Class RouteEntry
        Inherits Routing2.RouteEntry
        Implements IEquatable(Of RouteEntry)

        ''' <summary>
        ''' Gets the routing protocol of the route.
        ''' </summary>
        ''' <value>The routing protocol.</value>
        Public Overrides Property Protocol As Routing2.RouteCode

        ''' <summary>
        ''' Gets the type of the route.
        ''' </summary>
        ''' <value>The route type.</value>
        Public Overrides Property Type As Routing2.RouteType2

        ''' <summary>
        ''' These metric inputs play no part in equality or hashing.
        ''' </summary>
        Public Property Load As Integer
        Public Property Mtu As Integer
        Public Property Delay As Integer
        Public Property Reliability As Integer

        ''' <summary>
        ''' Returns a hash code based on the network address.
        ''' </summary>
        ''' <returns>The hash code.</returns>
        Public Overrides Function GetHashCode() As Integer
            ' Hashing and Equals both use only the network address text, so they must change
            ' together. Two entries for the same network with different metrics count as equal,
            ' and a hash set keeps only one of them.
            Return NetworkAddress.ToString().GetHashCode()
        End Function

        ''' <summary>
        ''' Determines whether this entry and a specified object, which 
        ''' must also be a route entry, have the same value.
        ''' </summary>
        ''' <param name="other">An object to compare to this entry.</param>
        ''' <returns>Returns True if other is a route entry and its 
        ''' value is the same as this entry; otherwise, returns False.</returns>
        Public Overloads Overrides Function Equals(ByVal other As Object) As Boolean
            Dim idAsOtheridtype As RouteEntry = TryCast(other, RouteEntry)

            If idAsOtheridtype Is Nothing Then
                Return False
            Else
                Return Equals(idAsOtheridtype)
            End If
        End Function

        ' NOTE: Implement IEquatable(Of T) interface here.
        ' See http://msdn.microsoft.com/en-us/library/ms131190.aspx

        ''' <summary>
        ''' Determines whether this entry and a specified route entry 
        ''' have the same value.
        ''' </summary>
        ''' <param name="other">A route entry to compare to this entry.</param>
        ''' <returns>Returns True if the other parameter is equal to this entry;
        ''' otherwise, returns False.</returns>
        Public Overloads Function Equals(ByVal other As RouteEntry) As Boolean Implements IEquatable(Of RouteEntry).Equals
            ' Compares the string forms of the addresses, not the address objects.
            Return (NetworkAddress.ToString() = other.NetworkAddress.ToString())
        End Function

    End Class

End Namespace
