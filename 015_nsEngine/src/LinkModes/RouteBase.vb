' Generic route records keyed by a network address of any address type: directly connected,
' auto-summary, learned and redistributed routes, each deriving from a shared base that holds the
' address. Each kind adds its own fields and overrides Equals and GetHashCode so routes compare by
' value. The Object overload of Equals casts to the same route kind and passes the result on to
' Equals, so routes of different kinds never compare equal. Each hash code is an XOR of the hashes
' of that kind's identifying fields.
Namespace LinkModes
Friend MustInherit Class RouteBase(Of TAddressFamily)
    ''' <summary>
    ''' The one field every route kind shares; every Equals and GetHashCode below reads it, so it
    ''' must be set before a route is compared or hashed.
    ''' </summary>
    Public Property NetworkAddress() As TAddressFamily
End Class

''' <summary>
''' Controls only how the route shows in the debugger, for example the address followed by "directly
''' connected" and the interface name.
''' </summary>
<System.Diagnostics.DebuggerDisplay("{NetworkAddress} directly connected, {ConnectedInterface}")>
Friend NotInheritable Class ConnectedRoute(Of TAddressFamily)
    Inherits RouteBase(Of TAddressFamily)
    Implements IEquatable(Of ConnectedRoute(Of TAddressFamily))

    Private [_ConnectedInterface] As String


    Public Property ConnectedInterface() As String
        Get
            Return Me.[_ConnectedInterface]
        End Get
        Set(value As String)
            Me.[_ConnectedInterface] = value
        End Set
    End Property

    ''' <summary>
    ''' A route equals itself at once; otherwise both the address and the interface name must match.
    ''' Each value's own Equals is called, so this route's NetworkAddress and ConnectedInterface
    ''' must not be Nothing.
    ''' </summary>
    Public Overloads Function Equals(other As ConnectedRoute(Of TAddressFamily)) As Boolean Implements IEquatable(Of ConnectedRoute(Of TAddressFamily)).Equals
        If ReferenceEquals(Me, other) Then Return True
        If ReferenceEquals(Me, Nothing) Then Return False
        If ReferenceEquals(other, Nothing) Then Return False
        Return Me.NetworkAddress().Equals(other.NetworkAddress()) AndAlso Me.ConnectedInterface().Equals(other.ConnectedInterface())
    End Function

    Public Overrides Function Equals(other As Object) As Boolean
        If other Is Nothing Then
            Return False
        End If
        ' TryCast yields Nothing for any other type, including other route kinds, so a
        ' ConnectedRoute and an AutoSummaryRoute with the same address are unequal.
        Dim objt = TryCast(other, ConnectedRoute(Of TAddressFamily))
        If objt Is Nothing Then
            Return False
        End If
        Return Equals(objt)
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Uses the same two fields as Equals, so equal routes hash alike. With hashes 5 and 3 the
        ' result is 5 Xor 3 = 6. Swapping the two values gives the same result, and a value equal
        ' to itself cancels to 0.
        Return Me.NetworkAddress().GetHashCode() Xor Me.ConnectedInterface().GetHashCode()
    End Function
End Class

<System.Diagnostics.DebuggerDisplay("{NetworkAddress} auto-summary")>
Friend NotInheritable Class AutoSummaryRoute(Of TAddressFamily)
    Inherits RouteBase(Of TAddressFamily)
    Implements IEquatable(Of AutoSummaryRoute(Of TAddressFamily))

    ''' <summary>
    ''' Only the address identifies an auto-summary route, so two of them with the same address are
    ''' equal.
    ''' </summary>
    Public Overloads Function Equals(other As AutoSummaryRoute(Of TAddressFamily)) As Boolean Implements IEquatable(Of AutoSummaryRoute(Of TAddressFamily)).Equals
        If ReferenceEquals(Me, other) Then Return True
        If ReferenceEquals(Me, Nothing) Then Return False
        If ReferenceEquals(other, Nothing) Then Return False
        Return Me.NetworkAddress().Equals(other.NetworkAddress())
    End Function

    Public Overrides Function Equals(other As Object) As Boolean
        If other Is Nothing Then
            Return False
        End If
        Dim objt = TryCast(other, AutoSummaryRoute(Of TAddressFamily))
        If objt Is Nothing Then
            Return False
        End If
        Return Equals(objt)
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Matches Equals by hashing the address alone.
        Return Me.NetworkAddress().GetHashCode()
    End Function

End Class

<System.Diagnostics.DebuggerDisplay("{NetworkAddress} learned, [{HopCount}] via {LearnedFromAddress}, {LearnedOnInterface}")>
Partial Friend NotInheritable Class LearnedRoute(Of TAddressFamily)
    Inherits RouteBase(Of TAddressFamily)
    Implements IEquatable(Of LearnedRoute(Of TAddressFamily))

    Private [_LearnedOnInterface] As String
    ''' <summary>
    ''' Read and written only through LearnedOnTime.
    ''' </summary>
    Private [_LearnedOnKrangTime] As Double
    Private [_LearnedFromAddress] As TAddressFamily
    Private [_HopCount] As Short


    Public Property LearnedOnInterface() As String
        Get
            Return Me.[_LearnedOnInterface]
        End Get
        Set(value As String)
            Me.[_LearnedOnInterface] = value
        End Set
    End Property


    Public Property LearnedOnTime() As Double
        Get
            Return Me.[_LearnedOnKrangTime]
        End Get
        Set(value As Double)
            Me.[_LearnedOnKrangTime] = value
        End Set
    End Property

    Public Property LearnedFromAddress() As TAddressFamily
        Get
            Return Me.[_LearnedFromAddress]
        End Get
        Set(value As TAddressFamily)
            Me.[_LearnedFromAddress] = value
        End Set
    End Property

    Public Property HopCount() As Short
        Get
            Return Me.[_HopCount]
        End Get
        Set(value As Short)
            Me.[_HopCount] = value
        End Set
    End Property

    ''' <summary>
    ''' Narrows the argument to LearnedRoute and passes it to Equals; Nothing and other types give
    ''' False.
    ''' </summary>
    Public Overrides Function Equals(other As Object) As Boolean
        If other Is Nothing Then
            Return False
        End If

        Dim objt = TryCast(other, LearnedRoute(Of TAddressFamily))
        If objt Is Nothing Then
            Return False
        End If

        Return Equals(objt)
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' LearnedOnTime is left out, so changing only a route's learned time leaves its hash
        ' unchanged. All four values used must be non-Nothing.
        Return Me.NetworkAddress().GetHashCode() Xor Me.HopCount().GetHashCode() Xor Me.LearnedOnInterface().GetHashCode() Xor Me.LearnedFromAddress().GetHashCode()
    End Function
End Class

<System.Diagnostics.DebuggerDisplay("{NetworkAddress} redistributed, [{HopCount}] via {LearnedFromAddress}")>
Partial Friend NotInheritable Class RedistributedRoute(Of TAddressFamily)
    Inherits RouteBase(Of TAddressFamily)
    Implements IEquatable(Of RedistributedRoute(Of TAddressFamily))

    ''' <summary>
    ''' An Integer here, while LearnedRoute keeps its hop count as a Short.
    ''' </summary>
    Private [_HopCount] As Integer
    Private [_LearnedFromAddress] As TAddressFamily

    Public Property HopCount() As Integer
        Get
            Return Me.[_HopCount]
        End Get
        Set(value As Integer)
            Me.[_HopCount] = value
        End Set
    End Property

    Public Property LearnedFromAddress() As TAddressFamily
        Get
            Return Me.[_LearnedFromAddress]
        End Get
        Set(value As TAddressFamily)
            Me.[_LearnedFromAddress] = value
        End Set
    End Property

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        End If

        ' Despite the variable's name, the cast is to RedistributedRoute; any other type gives
        ' False.
        Dim objAsAutoSummaryAddress = TryCast(obj, RedistributedRoute(Of TAddressFamily))
        If objAsAutoSummaryAddress Is Nothing Then
            Return False
        End If

        Return Equals(objAsAutoSummaryAddress)
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Hashes the address, hop count and source address together by XOR.
        Return Me.NetworkAddress().GetHashCode() Xor Me.HopCount().GetHashCode() Xor Me.LearnedFromAddress().GetHashCode()
    End Function
End Class

End Namespace
