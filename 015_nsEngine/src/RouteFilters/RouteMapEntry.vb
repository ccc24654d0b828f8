' Holds one sequenced entry of a route map: a group of match criteria plus attribute changes, used
' for IGP route entries, BGP paths and simulated packets. Configure methods take parsed commands
' that carry a Negated flag, add to or remove from the match sets, and set or clear the nullable
' set values; the IRouteOptions properties expose that state for display. Matches and Handle serve
' Routing2.RouteEntry, MatchRoute and ApplySetActions serve BgpRib.BgpPath, and
' MatchAclsAndPrefixes and ApplyNextHop act on packets. In every match method an empty set means
' that criterion is not checked, and each configured kind must hit at least once, so kinds combine
' as AND and values within one kind as OR. Named ACL and prefix-list lookups go through query
' objects stored by the list Configure methods, so those calls must come before any matching on
' named lists.
Imports nsEngine

Namespace RouteFilters
Friend Class RouteMapEntry
    Implements Callbacks.IHandler(Of Routing2.RouteEntry), Callbacks.IFilter(Of Routing2.RouteEntry), IRouteFilter, IRouteActionSource, IRouteOptions

#Region "Variables"

    ''' <summary>
    ''' Route map name from the constructor, returned by RouteName.
    ''' </summary>
    Private _AclIdentity As String
    ''' <summary>
    ''' Always within 0 to 65535, enforced by the constructor.
    ''' </summary>
    Private _SequenceNumber As Integer
    Private _type As RouteAction
    Private _Description As String
    ''' <summary>
    ''' Both counters grow only in MatchAclsAndPrefixes when an address ACL permits a packet, and
    ''' nothing in this class resets them.
    ''' </summary>
    Private _MatchCount As Integer
    Private _MatchScore As Integer
    ''' <summary>
    ''' Match sets: an empty set switches that criterion off, and a non-empty one needs at least one
    ''' member to hit the route.
    ''' </summary>
    Private _Tags As SortedSet(Of Integer)
    Private _Metrics As SortedSet(Of RouteMetric)
    Private _RouteTypes As SortedSet(Of Routing2.RouteType2)
    Private _InterfaceNames As SortedSet(Of String)
    ''' <summary>
    ''' ACL and prefix-list sets come in pairs for address, next hop and source, and UpdateNameSet
    ''' refuses to add to one side of a pair while the other side holds names.
    ''' </summary>
    Private _AddressAcls As SortedSet(Of String)
    Private _AddressPrefixLists As SortedSet(Of String)
    Private _NextHopAcls As SortedSet(Of String)
    Private _NextHopPrefixLists As SortedSet(Of String)
    Private _SourceAcls As SortedSet(Of String)
    Private _SourcePrefixLists As SortedSet(Of String)
    ''' <summary>
    ''' A single lookup object serves address, next-hop and source ACL checks, and the most recent
    ''' ACL Configure call replaces it.
    ''' </summary>
    Private _AclQuery As Api.IPacketSink
    ''' <summary>
    ''' Likewise shared by all three prefix-list kinds and replaced by the most recent prefix-list
    ''' Configure call.
    ''' </summary>
    Private _PrefixListQuery As Api.IInterfaceEvents2
    ''' <summary>
    ''' Set values: Nothing means the action is off and the target attribute is left as it is.
    ''' </summary>
    Private _SetTag As Nullable(Of Integer)
    Private _SetMetric As Nullable(Of Integer)
    ''' <summary>
    ''' Exclusive with _SetMetric: setting either one clears the other.
    ''' </summary>
    Private _SetInterfaceMetrics As EigrpRouting.InterfaceMetrics
    Private _InterfaceName As String
    Private _DefaultInterfaceName As String
    ''' <summary>
    ''' MetricKind.None stands for no metric type set.
    ''' </summary>
    Private _SetMetricType As MetricKind
    ''' <summary>
    ''' Written into packets by ApplyNextHop and into BGP paths by ApplySetActions.
    ''' </summary>
    Private _SetNextHopAddress As IPv4Address
    Private _TrackSequenceNumber As Integer
    Private _VerifyAvailability As Boolean
    ''' <summary>
    ''' While held, the tracker carries the hostname "ROUTE-MAP 0", and ConfigureNextHop removes
    ''' that registration before dropping or replacing it.
    ''' </summary>
    Private _Tracker As Monitoring.IHostnameSink
    Private _SetAddress As IPv4Address
    Private _AsPathLists As AccessLists.AsPathListTable
    ''' <summary>
    ''' BGP-only match sets, filled through IRouteActionSource and tested only by MatchRoute.
    ''' </summary>
    Private _AsPathListNumbers As SortedSet(Of Integer)
    Private _LocalPreferences As SortedSet(Of Integer)
    Private _SetWeight As Nullable(Of Integer)
    Private _SetLocalPreference As Nullable(Of Integer)
    Private _SetAsPathPrepend As Nullable(Of Integer)
    Private _SetOrigin As Nullable(Of BgpAttributes.BgpOrigin)

#End Region

#Region "Property accessors"

    Public Property Action As RouteAction
        Get
            Return Me._type

        End Get
        Set(ByVal value As RouteAction)
            If value <> Me._type Then
                Me._type = value

            End If
        End Set
    End Property

    Public ReadOnly Property MatchCount As Integer Implements IRouteOptions.MatchCount
        Get
            Return Me._MatchCount
        End Get
    End Property

    Public ReadOnly Property MatchScore As Integer Implements IRouteOptions.MatchScore
        Get
            Return Me._MatchScore
        End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Shore necessary initialization routine for RouteMapACL instances
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal sequenceNumber As Integer, ByVal type As RouteAction)

        ' Input is checked before any state is stored, so an empty name or a sequence such as
        ' 70000 throws and no entry is built.
        If String.IsNullOrEmpty(name) Then Throw New ArgumentNullException("name")
        If sequenceNumber < 0 OrElse sequenceNumber > &HFFFF Then Throw New ArgumentOutOfRangeException("sequenceNumber")

        Me._AclIdentity = name
        Me._SequenceNumber = sequenceNumber
        Me._type = type

        Me._Tags = New SortedSet(Of Integer)

        ' RouteMetricComparer sets both the order and which metrics count as equal for UnionWith
        ' and ExceptWith.
        Me._Metrics = New SortedSet(Of RouteMetric)(New RouteMetricComparer())

        Me._RouteTypes = New SortedSet(Of Routing2.RouteType2)

        Me._InterfaceNames = New SortedSet(Of String)

        Me._LocalPreferences = New SortedSet(Of Integer)
        Me._AsPathListNumbers = New SortedSet(Of Integer)

        Me._AddressAcls = New SortedSet(Of String)
        Me._AddressPrefixLists = New SortedSet(Of String)
        Me._NextHopAcls = New SortedSet(Of String)
        Me._NextHopPrefixLists = New SortedSet(Of String)
        Me._SourceAcls = New SortedSet(Of String)
        Me._SourcePrefixLists = New SortedSet(Of String)

    End Sub
    ''' <summary>
    ''' The two-argument form defaults the action to Permit.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal sequenceNumber As Integer)
        Me.New(name, sequenceNumber, RouteAction.Permit)
    End Sub

#End Region

#Region "Packet behaviors"

    ''' <summary>
    ''' Only the address ACL set is consulted here; with none configured the packet matches and the
    ''' counters stay unchanged. The first permitting ACL ends the search, so one packet raises the
    ''' counters at most once.
    ''' </summary>
    Friend Function MatchAclsAndPrefixes(ByRef packet As nsEngine.[global].packet_type) As Boolean

        Dim result As Boolean = True

        If Me._AddressAcls.Count > 0 Then

            result = False

            For Each aclName As String In Me._AddressAcls

                ' The result is used without a Nothing check, so _AclQuery must already be set and
                ' every stored name must resolve to a list.
                Dim acl As nsEngine.[global].AccessList = Me._AclQuery.FindAclByIdentity(aclName)

                If acl.IsPacketPermitted(packet) Then

                    result = True

                    ' A layer-4 protocol text beginning with "PING" adds a fixed 5 to the count
                    ' and 390 to the score; any other adds 1 and a value from cmds_show.Rand(1000,
                    ' 155). One PING match and one other match leave the count at 6.
                    If packet.layer4_protocol.StartsWith("PING") Then
                        Me._MatchCount += 5
                        Me._MatchScore += 390
                    Else
                        Me._MatchCount += 1
                        Me._MatchScore += CInt(nsEngine.cmds_show.Rand(1000, 155))
                    End If

                    Exit For

                End If

            Next

        End If

        Return result

    End Function

    ''' <summary>
    ''' Writes the configured next hop into the packet as text and returns True. With availability
    ''' verification on, it does so only while the tracker reports Up, and otherwise returns False
    ''' with the packet untouched; a next hop must be configured before calling.
    ''' </summary>
    Friend Function ApplyNextHop(ByRef packet As nsEngine.[global].packet_type) As Boolean

        If Me._VerifyAvailability Then

            ' With _VerifyAvailability True, _Tracker must be set, since Kind is read without a
            ' Nothing check.
            If Me._Tracker.Kind = Monitoring.InterfaceKind.Up Then

                packet.next_hop_ip = Me._SetNextHopAddress.ToString_Renamed()
                Return True

            Else

                Return False

            End If

        Else

            packet.next_hop_ip = Me._SetNextHopAddress.ToString_Renamed()
            Return True

        End If

    End Function

#End Region

#Region "Population aggregative statement routines"

    ''' <summary>
    ''' Negation stores an empty string rather than Nothing; an empty name without negation is
    ''' refused with False and the old name is kept.
    ''' </summary>
    Public Function ConfigureInterface(ByVal value As InterfaceBinding) As Boolean Implements IRouteFilter.ConfigureInterface
        If value.Negated Then
            Me._InterfaceName = String.Empty
        Else
            If String.IsNullOrEmpty(value.InterfaceName) Then Return False
            Me._InterfaceName = value.InterfaceName
        End If
        Return True
    End Function

    ''' <summary>
    ''' Text is cut to 100 characters, so a 130-character description keeps its first 100.
    ''' </summary>
    Public Function ConfigureDescription(ByVal value As PolicyDescription) As Boolean Implements IRouteFilter.ConfigureDescription
        If value.Negated Then
            Me._Description = String.Empty
        Else
            If String.IsNullOrEmpty(value.Description) Then Return False
            Me._Description = value.Description.Substring(0, Math.Min(value.Description.Length, 100))
        End If
        Return True
    End Function

    ''' <summary>
    ''' Setting interface metrics clears any plain metric, so at most one metric form is active;
    ''' negation clears only the interface metrics.
    ''' </summary>
    Public Function ConfigureInterfaceMetrics(ByVal value As EigrpRouting.InterfaceMetrics) As Boolean Implements IRouteFilter.ConfigureInterfaceMetrics
        If value.Negated Then
            Me._SetInterfaceMetrics = Nothing
        Else
            Me._SetInterfaceMetrics = value
            Me._SetMetric = Nothing
        End If
        Return True
    End Function

    ''' <summary>
    ''' Negated with no names empties the set, negated with names removes only those, otherwise
    ''' names are merged with duplicates collapsing. For example {A, B} negated with [B] leaves {A}.
    ''' </summary>
    Public Function ConfigureMatchInterfaces(ByVal value As InterfacePolicy) As Boolean Implements IRouteFilter.ConfigureMatchInterfaces
        If value.Negated Then
            If value.InterfaceNames.Count = 0 Then
                Me._InterfaceNames.Clear()
            Else
                Me._InterfaceNames.ExceptWith(value.InterfaceNames)
            End If
        Else
            Me._InterfaceNames.UnionWith(value.InterfaceNames)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Follows the same rules as ConfigureInterface, applied to the default interface.
    ''' </summary>
    Public Function ConfigureDefaultInterface(ByVal value As InterfaceBinding) As Boolean Implements IRouteFilter.ConfigureDefaultInterface
        If value.Negated Then
            Me._DefaultInterfaceName = String.Empty
        Else
            If String.IsNullOrEmpty(value.InterfaceName) Then Return False
            Me._DefaultInterfaceName = value.InterfaceName
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same add/remove rules as the other match sets, with equality taken from RouteMetricComparer.
    ''' </summary>
    Public Function ConfigureMatchMetrics(ByVal value As MetricPolicy) As Boolean Implements IRouteFilter.ConfigureMatchMetrics
        If value.Negated Then
            If value.Metrics.Count = 0 Then
                Me._Metrics.Clear()
            Else
                Me._Metrics.ExceptWith(value.Metrics)
            End If
        Else
            Me._Metrics.UnionWith(value.Metrics)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Values outside 0 to 4294967295 return False before anything is stored; an accepted metric
    ''' clears the interface metrics.
    ''' </summary>
    Public Function ConfigureMetric(ByVal value As MetricSetting) As Boolean Implements IRouteFilter.ConfigureMetric
        If value.Negated Then
            Me._SetMetric = Nothing
        Else
            If value.Metric < 0 OrElse value.Metric > 4294967295L Then Return False
            Me._SetMetric = value.Metric
            Me._SetInterfaceMetrics = Nothing
        End If
        Return True
    End Function

    ''' <summary>
    ''' None cannot be set explicitly because it marks the unset state; negation returns to it.
    ''' </summary>
    Public Function ConfigureMetricType(ByVal value As MetricTypePolicy) As Boolean Implements IRouteFilter.ConfigureMetricType
        If value.Negated Then
            Me._SetMetricType = MetricKind.None
        Else
            If value.MetricType = MetricKind.None Then Return False
            Me._SetMetricType = value.MetricType
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same add/remove rules as ConfigureMatchInterfaces, applied to route types.
    ''' </summary>
    Public Function ConfigureMatchRouteTypes(ByVal value As RouteTypePolicy) As Boolean Implements IRouteFilter.ConfigureMatchRouteTypes
        If value.Negated Then
            If value.RouteTypes.Count = 0 Then
                Me._RouteTypes.Clear()
            Else
                Me._RouteTypes.ExceptWith(value.RouteTypes)
            End If
        Else
            Me._RouteTypes.UnionWith(value.RouteTypes)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same add/remove rules, applied to match tags; MatchRoute and Matches compare these against
    ''' the route's tag.
    ''' </summary>
    Public Function ConfigureMatchTags(ByVal value As TagPolicy) As Boolean Implements IRouteFilter.ConfigureMatchTags
        If value.Negated Then
            If value.Tags.Count = 0 Then
                Me._Tags.Clear()
            Else
                Me._Tags.ExceptWith(value.Tags)
            End If
        Else
            Me._Tags.UnionWith(value.Tags)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Values outside 0 to 4294967295 are refused with False; negation returns the tag to Nothing.
    ''' </summary>
    Public Function ConfigureTag(ByVal value As TagSetting) As Boolean Implements IRouteFilter.ConfigureTag
        If value.Negated Then
            Me._SetTag = Nothing
        Else
            If value.Tag < 0 OrElse value.Tag > 4294967295L Then Return False
            Me._SetTag = value.Tag
        End If
        Return True
    End Function

    ''' <summary>
    ''' A Nothing address is refused; negation clears it, after which ConfiguredAddress returns
    ''' Nothing.
    ''' </summary>
    Public Function ConfigureAddress(ByVal value As TrackedAddress) As Boolean Implements IRouteFilter.ConfigureAddress
        If value.Negated Then
            Me._SetAddress = Nothing
        Else
            If value.Address Is Nothing Then Return False
            Me._SetAddress = value.Address
        End If
        Return True
    End Function

    ''' <summary>
    ''' Shared by the six ACL and prefix-list methods. Adding is refused with False while the paired
    ''' set is non-empty, so one attribute cannot be matched by ACL and prefix list at once; removal
    ''' never checks the pair. For example, with address prefix list "A" present, adding address ACL
    ''' "10" returns False and the ACL set stays empty until "A" is removed.
    ''' </summary>
    Private Function UpdateNameSet(ByVal flag As Api.NegatableFlag, ByVal names As IEnumerable(Of String), ByVal target As SortedSet(Of String), ByVal conflicting As SortedSet(Of String)) As Boolean
        If flag.Negated Then
            ' Count() enumerates names, and a negation with no names clears the whole target set.
            If names.Count() = 0 Then
                target.Clear()
            Else
                target.ExceptWith(names)
            End If
        Else
            If conflicting.Count <> 0 Then Return False
            target.UnionWith(names)
        End If
        Return True
    End Function

    ''' <summary>
    ''' The query object is stored before UpdateNameSet runs, so it is replaced even when the add is
    ''' refused.
    ''' </summary>
    Public Function ConfigureAddressAcls(ByVal value As AclPolicy) As Boolean Implements IRouteFilter.ConfigureAddressAcls
        Me._AclQuery = value.AclQuery
        Return Me.UpdateNameSet(value, value.AclNames, Me._AddressAcls, Me._AddressPrefixLists)
    End Function

    Public Function ConfigureAddressPrefixLists(ByVal value As PrefixListPolicy) As Boolean Implements IRouteFilter.ConfigureAddressPrefixLists
        Me._PrefixListQuery = value.PrefixListQuery
        Return Me.UpdateNameSet(value, value.PrefixListNames, Me._AddressPrefixLists, Me._AddressAcls)
    End Function

    ''' <summary>
    ''' Shares _AclQuery with the address and source ACL methods.
    ''' </summary>
    Public Function ConfigureNextHopAcls(ByVal value As AclPolicy) As Boolean Implements IRouteFilter.ConfigureNextHopAcls
        Me._AclQuery = value.AclQuery
        Return Me.UpdateNameSet(value, value.AclNames, Me._NextHopAcls, Me._NextHopPrefixLists)
    End Function

    ''' <summary>
    ''' Negation drops the tracker registration, the address and verification together. Setting
    ''' requires an address, keeps value.SequenceNumber for TrackerSequenceNumber and takes the
    ''' tracker from value, which may be Nothing.
    ''' </summary>
    Public Function ConfigureNextHop(ByVal value As TrackedAddress) As Boolean Implements IRouteFilter.ConfigureNextHop
        If value.Negated Then
            If Me._Tracker IsNot Nothing Then
                Me._Tracker.RemoveHostname("ROUTE-MAP 0")
                Me._Tracker = Nothing
            End If
            Me._SetNextHopAddress = Nothing
            Me._VerifyAvailability = False
        Else
            If value.Address Is Nothing Then Return False
            Me._SetNextHopAddress = value.Address
            Me._VerifyAvailability = value.VerifyAvailability
            Me._TrackSequenceNumber = value.SequenceNumber
            ' The old tracker is deregistered first so it does not keep "ROUTE-MAP 0" after being
            ' replaced.
            If Me._Tracker IsNot Nothing Then
                Me._Tracker.RemoveHostname("ROUTE-MAP 0")
            End If
            Me._Tracker = value.Tracker
            ' A plain next hop (no verify-availability) comes without a tracker.
            If Me._Tracker IsNot Nothing Then
                Me._Tracker.SetHostname("ROUTE-MAP 0")
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Shares _PrefixListQuery with the address and source prefix-list methods.
    ''' </summary>
    Public Function ConfigureNextHopPrefixLists(ByVal value As PrefixListPolicy) As Boolean Implements IRouteFilter.ConfigureNextHopPrefixLists
        Me._PrefixListQuery = value.PrefixListQuery
        Return Me.UpdateNameSet(value, value.PrefixListNames, Me._NextHopPrefixLists, Me._NextHopAcls)
    End Function

    Public Function ConfigureSourceAcls(ByVal value As AclPolicy) As Boolean Implements IRouteFilter.ConfigureSourceAcls
        Me._AclQuery = value.AclQuery
        Return Me.UpdateNameSet(value, value.AclNames, Me._SourceAcls, Me._SourcePrefixLists)
    End Function

    Public Function ConfigureSourcePrefixLists(ByVal value As PrefixListPolicy) As Boolean Implements IRouteFilter.ConfigureSourcePrefixLists
        Me._PrefixListQuery = value.PrefixListQuery
        Return Me.UpdateNameSet(value, value.PrefixListNames, Me._SourcePrefixLists, Me._SourceAcls)
    End Function

#End Region

#Region "IGPAccessors"

    ''' <summary>
    ''' Any action other than Deny is shown as "permit".
    ''' </summary>
    Public ReadOnly Property ActionText As String Implements IRouteOptions.ActionText
        Get
            If Me.Action = RouteAction.Deny Then
                Return "deny"
            Else
                Return "permit"
            End If
        End Get
    End Property

    Public ReadOnly Property InterfaceName As String Implements IRouteOptions.InterfaceName
        Get
            Return Me._InterfaceName
        End Get
    End Property

    Public ReadOnly Property Description As String Implements IRouteOptions.Description
        Get
            Return Me._Description
        End Get
    End Property

    Public ReadOnly Property InterfaceMetrics As EigrpRouting.InterfaceMetrics Implements IRouteOptions.InterfaceMetrics
        Get
            Return Me._SetInterfaceMetrics
        End Get
    End Property

    Public ReadOnly Property InterfaceNames As IEnumerable(Of String) Implements IRouteOptions.InterfaceNames
        Get
            Return Me._InterfaceNames
        End Get
    End Property

    Public ReadOnly Property DefaultInterfaceName As String Implements IRouteOptions.DefaultInterfaceName
        Get
            Return Me._DefaultInterfaceName
        End Get
    End Property

    Public ReadOnly Property AddressAclNames As IEnumerable(Of String) Implements IRouteOptions.AddressAclNames
        Get
            Return Me._AddressAcls
        End Get
    End Property

    Public ReadOnly Property AddressPrefixListNames As IEnumerable(Of String) Implements IRouteOptions.AddressPrefixListNames
        Get
            Return Me._AddressPrefixLists
        End Get
    End Property

    Public ReadOnly Property ConfiguredAddress As IPv4Address Implements IRouteOptions.ConfiguredAddress
        Get
            Return Me._SetAddress
        End Get
    End Property

    Public ReadOnly Property NextHopAddress As IPv4Address Implements IRouteOptions.NextHopAddress
        Get
            Return Me._SetNextHopAddress
        End Get
    End Property

    Public ReadOnly Property VerifyAvailability As Boolean Implements IRouteOptions.VerifyAvailability
        Get
            Return Me._VerifyAvailability
        End Get
    End Property

    ''' <summary>
    ''' Reports the tracker's Identifier, or "0" when no tracker is held.
    ''' </summary>
    Public ReadOnly Property RouteMapName As String Implements IRouteOptions.RouteMapName
        Get
            If Me._Tracker IsNot Nothing Then
                Return Me._Tracker.Identifier.ToString()
            Else
                Return "0"
            End If
        End Get
    End Property

    ''' <summary>
    ''' None when no tracker is held, including plain next hops without verification.
    ''' </summary>
    Public ReadOnly Property TrackerKind As Monitoring.InterfaceKind Implements IRouteOptions.TrackerKind
        Get
            If Me._Tracker IsNot Nothing Then
                Return Me._Tracker.Kind
            Else
                Return Monitoring.InterfaceKind.None
            End If
        End Get
    End Property

    ''' <summary>
    ''' Holds the sequence from the last accepted ConfigureNextHop as text; negation does not reset
    ''' it, and it reads "0" before any call.
    ''' </summary>
    Public ReadOnly Property TrackerSequenceNumber As String Implements IRouteOptions.TrackerSequenceNumber
        Get
            Return Me._TrackSequenceNumber.ToString()
        End Get
    End Property

    Public ReadOnly Property NextHopPrefixListNames As IEnumerable(Of String) Implements IRouteOptions.NextHopPrefixListNames
        Get
            Return Me._NextHopPrefixLists
        End Get
    End Property

    Public ReadOnly Property NextHopAclNames As IEnumerable(Of String) Implements IRouteOptions.NextHopAclNames
        Get
            Return Me._NextHopAcls
        End Get
    End Property

    Public ReadOnly Property SourceAclNames As IEnumerable(Of String) Implements IRouteOptions.SourceAclNames
        Get
            Return Me._SourceAcls
        End Get
    End Property

    Public ReadOnly Property SourcePrefixListNames As IEnumerable(Of String) Implements IRouteOptions.SourcePrefixListNames
        Get
            Return Me._SourcePrefixLists
        End Get
    End Property

    Public ReadOnly Property Metrics As IEnumerable(Of RouteMetric) Implements IRouteOptions.Metrics
        Get
            Return Me._Metrics
        End Get
    End Property

    ''' <summary>
    ''' Nothing unless ConfigureMetric accepted a value after the last interface-metrics setting.
    ''' </summary>
    Public ReadOnly Property Metric As Integer? Implements IRouteOptions.Metric
        Get
            Return Me._SetMetric
        End Get
    End Property

    Public ReadOnly Property MetricType As MetricKind Implements IRouteOptions.MetricType
        Get
            Return Me._SetMetricType
        End Get
    End Property

    Public ReadOnly Property RouteName As String Implements IRouteOptions.RouteName
        Get
            Return Me._AclIdentity
        End Get
    End Property

    Public ReadOnly Property RouteTypes As IEnumerable(Of Routing2.RouteType2) Implements IRouteOptions.RouteTypes
        Get
            Return Me._RouteTypes
        End Get
    End Property

    Public ReadOnly Property SequenceNumber As Integer Implements IRouteOptions.SequenceNumber
        Get
            Return Me._SequenceNumber
        End Get
    End Property

    Public ReadOnly Property Tags As IEnumerable(Of Integer) Implements IRouteOptions.Tags
        Get
            Return Me._Tags
        End Get
    End Property

    Public ReadOnly Property Tag As Integer? Implements IRouteOptions.Tag
        Get
            Return Me._SetTag
        End Get
    End Property

    Public ReadOnly Property LocalPreferences As IEnumerable(Of Integer) Implements IRouteOptions.LocalPreferences
        Get
            Return Me._LocalPreferences
        End Get
    End Property

    Public ReadOnly Property AsPathListNumbers As IEnumerable(Of Integer) Implements IRouteOptions.AsPathListNumbers
        Get
            Return Me._AsPathListNumbers
        End Get
    End Property

    Public ReadOnly Property LocalPreference As Integer? Implements IRouteOptions.LocalPreference
        Get
            Return Me._SetLocalPreference
        End Get
    End Property

    Public ReadOnly Property Weight As Integer? Implements IRouteOptions.Weight
        Get
            Return Me._SetWeight
        End Get
    End Property

    ''' <summary>
    ''' Exposes the configured BGP origin.
    ''' </summary>
    Public ReadOnly Property SetLevel As BgpAttributes.BgpOrigin? Implements IRouteOptions.SetLevel
        Get
            Return Me._SetOrigin
        End Get
    End Property

    Public ReadOnly Property AsPathPrepend As Integer? Implements IRouteOptions.AsPathPrepend
        Get
            Return Me._SetAsPathPrepend
        End Get
    End Property

#End Region

#Region "Behaviors"

    ''' <summary>
    ''' Route entries are checked on tags, metrics, route types, outgoing interfaces, next-hop ACLs,
    ''' address ACLs, address prefix lists, source ACLs, next-hop prefix lists and source prefix
    ''' lists, in that order. Once one kind fails, the
    ''' later ones are skipped, so no ACL or prefix-list lookup happens after an earlier miss.
    ''' </summary>
    Public Function Matches(ByVal route As Routing2.RouteEntry) As Boolean Implements Callbacks.IFilter(Of Routing2.RouteEntry).Matches

        ' Starts as True, so an entry with no match criteria matches every route.
        Dim result As Boolean = True

        If Me._Tags.Count > 0 Then
            result = False
            ' An untagged route fails whenever tags are configured; tags {10, 20} match a route
            ' tagged 20 but not one without a tag.
            For Each tagValue As Integer In Me._Tags
                If route.Tag.HasValue AndAlso route.Tag.Value = tagValue Then
                    result = True
                    Exit For
                End If
            Next
        End If

        If result AndAlso Me._Metrics.Count > 0 Then
            result = False
            For Each metricEntry As RouteMetric In Me._Metrics
                ' Each RouteMetric decides how it compares with the route's metric.
                If metricEntry.Matches(route.Metric) Then
                    result = True
                    Exit For
                End If
            Next
        End If

        If result AndAlso Me._RouteTypes.Count > 0 Then
            result = False
            For Each routeType As Routing2.RouteType2 In Me._RouteTypes
                If route.Type = routeType Then
                    result = True
                    Exit For
                End If
            Next
        End If

        If result AndAlso Me._InterfaceNames.Count > 0 Then
            result = False
            For Each interfaceEntry As String In Me._InterfaceNames
                If route.OutInterfaceName = interfaceEntry Then
                    result = True
                    Exit For
                End If
            Next
        End If

        Dim acl As nsEngine.[global].AccessList

        ' The next hop is tested as a /32 host subnet, and like the later list checks it uses the
        ' stored query objects without Nothing checks.
        If result AndAlso Me._NextHopAcls.Count > 0 Then
            result = False
            For Each aclName As String In Me._NextHopAcls
                acl = Me._AclQuery.FindAclByIdentity(aclName)
                If acl.IsSubnetIncluded(New IPv4Subnet(route.NextHopAddress, 32)) Then
                    result = True
                    Exit For
                End If
            Next
        End If

        If result AndAlso Me._AddressAcls.Count > 0 Then
            result = False
            For Each aclName As String In Me._AddressAcls
                acl = Me._AclQuery.FindAclByIdentity(aclName)
                ' Address ACLs test the route's whole network subnet, not a single host.
                If acl.IsSubnetIncluded(route.NetworkAddress) Then
                    result = True
                    Exit For
                End If
            Next
        End If

        If result AndAlso Me._AddressPrefixLists.Count > 0 Then
            result = False
            For Each prefixListName As String In Me._AddressPrefixLists
                Dim prefixList As PrefixFilters.IPv4PrefixList = Me._PrefixListQuery.FindPrefixListByName(prefixListName)
                If prefixList.IsSubnetIncluded(route.NetworkAddress) Then
                    result = True
                    Exit For
                End If
            Next
        End If

        If result AndAlso Me._SourceAcls.Count > 0 Then
            result = False
            For Each aclName As String In Me._SourceAcls
                acl = Me._AclQuery.FindAclByIdentity(aclName)
                ' Source matching uses the address the route was learned from as a /32.
                If acl.IsSubnetIncluded(New IPv4Subnet(route.LearnedFromAddress, 32)) Then
                    result = True
                    Exit For
                End If
            Next
        End If

        If result AndAlso Me._NextHopPrefixLists.Count > 0 Then
            result = False
            For Each prefixListName As String In Me._NextHopPrefixLists
                Dim prefixList As PrefixFilters.IPv4PrefixList = Me._PrefixListQuery.FindPrefixListByName(prefixListName)
                If prefixList.IsSubnetIncluded(New IPv4Subnet(route.NextHopAddress, 32)) Then
                    result = True
                    Exit For
                End If
            Next
        End If

        If result AndAlso Me._SourcePrefixLists.Count > 0 Then
            result = False
            For Each prefixListName As String In Me._SourcePrefixLists
                Dim prefixList As PrefixFilters.IPv4PrefixList = Me._PrefixListQuery.FindPrefixListByName(prefixListName)
                If prefixList.IsSubnetIncluded(New IPv4Subnet(route.LearnedFromAddress, 32)) Then
                    result = True
                    Exit For
                End If
            Next
        End If

        Return result

    End Function

    ''' <summary>
    ''' Applies only the tag and plain metric; next hop, interface metrics and BGP values are not
    ''' written here. A Nothing route is ignored.
    ''' </summary>
    Public Sub Handle(ByVal route As Routing2.RouteEntry) Implements Callbacks.IHandler(Of Routing2.RouteEntry).Handle

        If route IsNot Nothing Then

            If Me._SetTag.HasValue Then
                route.Tag = Me._SetTag.Value
            End If

            If Me._SetMetric.HasValue Then
                route.Metric = Me._SetMetric.Value
            End If

        End If

    End Sub

    ''' <summary>
    ''' A Nothing list is ignored, and duplicates collapse in the set.
    ''' </summary>
    Public Sub AddAsPathLists(ByVal listNumbers As IList(Of Integer)) Implements IRouteActionSource.AddAsPathLists
        If listNumbers IsNot Nothing Then
            Me._AsPathListNumbers.UnionWith(listNumbers)
        End If
    End Sub

    ''' <summary>
    ''' Nothing or an empty list clears every number; any other list removes only its members.
    ''' </summary>
    Public Sub RemoveAsPathLists(ByVal listNumbers As IList(Of Integer)) Implements IRouteActionSource.RemoveAsPathLists
        If listNumbers IsNot Nothing AndAlso listNumbers.Count > 0 Then
            Me._AsPathListNumbers.ExceptWith(listNumbers)
        Else
            Me._AsPathListNumbers.Clear()
        End If
    End Sub

    ''' <summary>
    ''' A Nothing list is ignored, and duplicates collapse in the set.
    ''' </summary>
    Public Sub AddLocalPreferences(ByVal values As IList(Of Integer)) Implements IRouteActionSource.AddLocalPreferences
        If values IsNot Nothing Then
            Me._LocalPreferences.UnionWith(values)
        End If
    End Sub

    ''' <summary>
    ''' Nothing or an empty list clears every value; any other list removes only its members.
    ''' </summary>
    Public Sub RemoveLocalPreferences(ByVal values As IList(Of Integer)) Implements IRouteActionSource.RemoveLocalPreferences
        If values IsNot Nothing AndAlso values.Count > 0 Then
            Me._LocalPreferences.ExceptWith(values)
        Else
            Me._LocalPreferences.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Each Set/Clear pair holds a value that ApplySetActions writes until the matching Clear
    ''' returns it to Nothing.
    ''' </summary>
    Public Sub SetWeight(ByVal val As Integer) Implements IRouteActionSource.SetWeight
        Me._SetWeight = val
    End Sub

    Public Sub ClearWeight() Implements IRouteActionSource.ClearWeight
        Me._SetWeight = Nothing
    End Sub

    Public Sub SetLocalPreference(ByVal val As Integer) Implements IRouteActionSource.SetLocalPreference
        Me._SetLocalPreference = val
    End Sub

    Public Sub ClearLocalPreference() Implements IRouteActionSource.ClearLocalPreference
        Me._SetLocalPreference = Nothing
    End Sub

    Public Sub SetAsPathPrepend(ByVal val As Integer) Implements IRouteActionSource.SetAsPathPrepend
        Me._SetAsPathPrepend = val
    End Sub

    Public Sub ClearAsPathPrepend() Implements IRouteActionSource.ClearAsPathPrepend
        Me._SetAsPathPrepend = Nothing
    End Sub

    Public Sub SetOrigin(ByVal val As BgpAttributes.BgpOrigin) Implements IRouteActionSource.SetOrigin
        Me._SetOrigin = val
    End Sub

    Public Sub ClearOrigin() Implements IRouteActionSource.ClearOrigin
        Me._SetOrigin = Nothing
    End Sub

    ''' <summary>
    ''' BGP counterpart of Matches with the same start-True and skip-after-miss rules, using MED for
    ''' metric, Destination/Mask as the network, NextHop as next hop and LearnedFromPeer.Neighbor as
    ''' source, followed by local-preference and AS-path checks.
    ''' </summary>
    Public Function MatchRoute(ByVal path As BgpRib.BgpPath) As Boolean

        Dim result As Boolean = True

        If Me._Tags.Count > 0 Then
            result = False
            For Each tagValue As Integer In Me._Tags
                If path.Tag.HasValue AndAlso path.Tag.Value = tagValue Then
                    result = True
                    Exit For
                End If
            Next
        End If

        If result AndAlso Me._Metrics.Count > 0 Then
            result = False
            For Each metricEntry As RouteMetric In Me._Metrics
                If metricEntry.Matches(path.Med) Then
                    result = True
                    Exit For
                End If
            Next
        End If

        If result AndAlso Me._RouteTypes.Count > 0 Then
            result = False
            For Each routeType As Routing2.RouteType2 In Me._RouteTypes
                If routeType = Routing2.RouteType2.External AndAlso Not path.StatusCodes.Contains(BgpAttributes.BgpStatusCode.Internal) Then
                    result = True
                    Exit For
                End If
                If routeType = Routing2.RouteType2.Internal AndAlso path.StatusCodes.Contains(BgpAttributes.BgpStatusCode.Internal) Then
                    result = True
                    Exit For
                End If
                If routeType = Routing2.RouteType2.Local AndAlso path.NextHop.ToString() = "0.0.0.0" Then
                    result = True
                    Exit For
                End If
            Next
        End If

        Dim acl As nsEngine.[global].AccessList

        If result AndAlso Me._NextHopAcls.Count > 0 Then
            result = False
            For Each aclName As String In Me._NextHopAcls
                acl = Me._AclQuery.FindAclByIdentity(aclName)
                If acl.IsSubnetIncluded(New IPv4Subnet(path.NextHop, 32)) Then
                    result = True
                    Exit For
                End If
            Next
        End If

        If result AndAlso Me._AddressAcls.Count > 0 Then
            result = False
            For Each aclName As String In Me._AddressAcls
                acl = Me._AclQuery.FindAclByIdentity(aclName)
                ' The network is built from the path's Destination and Mask and tested as a whole
                ' subnet.
                If acl.IsSubnetIncluded(New IPv4Subnet(path.Destination, path.Mask)) Then
                    result = True
                    Exit For
                End If
            Next
        End If

        If result AndAlso Me._AddressPrefixLists.Count > 0 Then
            result = False
            For Each prefixListName As String In Me._AddressPrefixLists
                Dim prefixList As PrefixFilters.IPv4PrefixList = Me._PrefixListQuery.FindPrefixListByName(prefixListName)
                If prefixList.IsSubnetIncluded(New IPv4Subnet(path.Destination, path.Mask)) Then
                    result = True
                    Exit For
                End If
            Next
        End If

        If result AndAlso Me._SourceAcls.Count > 0 Then
            result = False
            For Each aclName As String In Me._SourceAcls
                acl = Me._AclQuery.FindAclByIdentity(aclName)
                ' Source checks test the peer's Neighbor address as a /32.
                If acl.IsSubnetIncluded(New IPv4Subnet(path.LearnedFromPeer.Neighbor, 32)) Then
                    result = True
                    Exit For
                End If
            Next
        End If

        If result AndAlso Me._NextHopPrefixLists.Count > 0 Then
            result = False
            For Each prefixListName As String In Me._NextHopPrefixLists
                Dim prefixList As PrefixFilters.IPv4PrefixList = Me._PrefixListQuery.FindPrefixListByName(prefixListName)
                If prefixList.IsSubnetIncluded(New IPv4Subnet(path.NextHop, 32)) Then
                    result = True
                    Exit For
                End If
            Next
        End If

        If result AndAlso Me._SourcePrefixLists.Count > 0 Then
            result = False
            For Each prefixListName As String In Me._SourcePrefixLists
                Dim prefixList As PrefixFilters.IPv4PrefixList = Me._PrefixListQuery.FindPrefixListByName(prefixListName)
                If prefixList.IsSubnetIncluded(New IPv4Subnet(path.LearnedFromPeer.Neighbor, 32)) Then
                    result = True
                    Exit For
                End If
            Next
        End If

        If result AndAlso Me._LocalPreferences.Count > 0 Then
            result = False
            For Each preference As Integer In Me._LocalPreferences
                ' Local preference needs an exact value match.
                If path.LocalPreference = preference Then
                    result = True
                    Exit For
                End If
            Next
        End If

        If result AndAlso Me._AsPathListNumbers.Count > 0 Then
            result = False
            For Each listNumber As Integer In Me._AsPathListNumbers
                ' Each number is looked up and the path's AS path tested against it, and the first
                ' list covering it ends the search.
                Dim asPathList As AccessLists.AccessList = Me._AsPathLists.FindAsPathList(listNumber)
                If asPathList.IsASPathCovered(path.AsPath) Then
                    result = True
                    Exit For
                End If
            Next
        End If

        Return result

    End Function

    ''' <summary>
    ''' Writes every set value that is present onto the path, covering BGP attributes and next hop
    ''' as well; the plain metric goes into MED. A Nothing path is ignored.
    ''' </summary>
    Public Sub ApplySetActions(ByVal path As BgpRib.BgpPath)

        If path IsNot Nothing Then

            If Me._SetTag.HasValue Then
                path.Tag = Me._SetTag.Value
            End If

            If Me._SetMetric.HasValue Then
                path.Med = Me._SetMetric.Value
            End If

            If Me._SetLocalPreference.HasValue Then
                path.LocalPreference = Me._SetLocalPreference.Value
            End If

            If Me._SetOrigin.HasValue Then
                path.Origin = Me._SetOrigin.Value
            End If

            If Me._SetWeight.HasValue Then
                path.Weight = Me._SetWeight.Value
            End If

            If Me._SetAsPathPrepend.HasValue Then
                ' The prepend value is added to the AS path's segment list as one element.
                path.AsPath.Segments.Add(Me._SetAsPathPrepend.Value)
            End If

            If Me._SetNextHopAddress IsNot Nothing Then
                ' The configured next hop overrides the path's own, with no availability check
                ' here.
                path.NextHop = Me._SetNextHopAddress
            End If

        End If

    End Sub

#End Region

End Class
End Namespace
