' Holds named IPv4 prefix lists that decide whether a subnet is included, plus the parameter types
' and lookups used to configure and select them. PrefixListBase keeps the name, the description
' and the sequence-display setting. IPv4PrefixList stores entries in a SortedList keyed by
' sequence number, so evaluation walks them in ascending sequence order. Configuration calls build
' a permit or reject entry and pass it to ConfigurePrefixList, which validates the lengths and
' adds or removes the entry. It then recomputes the low and high sequence numbers, the count of
' range entries and the modification time. Each entry matches a subnet by a prefix length window
' and its network address, and counts its own hits.
Imports Api
Imports Forwarding
Imports nsEngine

Namespace PrefixFilters

   Friend MustInherit Class PrefixListBase
      Implements IConfigurationBase, IPrefixList

#Region "Member Variables"

      Private mName As String
      Private mDescription As String
      Private mDisplaySequence As SequenceDisplayMode

#End Region

#Region "Events"

      Public Event OutputMessage As EventHandler(Of MessageEventArgs)

      ''' <summary>
      ''' Raises OutputMessage with this list as sender and the text wrapped in MessageEventArgs.
      ''' </summary>
      Protected Overridable Sub OnOutputMessage(ByVal message As String)
         RaiseEvent OutputMessage(Me, New MessageEventArgs(message))
      End Sub

#End Region

#Region "Constructor"

      ''' <summary>
      ''' Rejects a null or empty name with ArgumentNullException, so every list has a non-empty
      ''' name; the description starts empty.
      ''' </summary>
      Protected Sub New(ByVal name As String, ByVal displaySequenceState As SequenceDisplayMode)
         If String.IsNullOrEmpty(name) Then
            Throw New ArgumentNullException("name")
         End If
         mName = name
         mDescription = String.Empty
         mDisplaySequence = displaySequenceState
      End Sub

      ''' <summary>
      ''' Sequence numbers are shown unless a caller passes another mode.
      ''' </summary>
      Protected Sub New(ByVal name As String)
         Me.New(name, SequenceDisplayMode.Shown)
      End Sub

#End Region

#Region "Abstract Properties"

      Public MustOverride ReadOnly Property AddressFamily As String Implements IPrefixList.AddressFamily

      Public MustOverride ReadOnly Property Prefixes As IEnumerable(Of KeyValuePair(Of Integer, IPrefixEntry)) Implements IPrefixList.Prefixes

      Public MustOverride ReadOnly Property LowSequenceNumber As Integer Implements IPrefixList.LowSequenceNumber

      Public MustOverride ReadOnly Property HighSequenceNumber As Integer Implements IPrefixList.HighSequenceNumber

      Public MustOverride ReadOnly Property Count As Integer Implements IPrefixList.Count

      Public MustOverride ReadOnly Property RangeEntryCount As Integer Implements IPrefixList.RangeEntryCount

      Public MustOverride ReadOnly Property ReferenceCount As Integer Implements IPrefixList.ReferenceCount

      Public MustOverride ReadOnly Property LastPrefixModifiedTime As Date Implements IPrefixList.LastPrefixModifiedTime

#End Region

      Public ReadOnly Property Name As String Implements IPrefixList.Name
         Get
            Return Me.mName
         End Get
      End Property

      Public ReadOnly Property Description As String Implements IPrefixList.Description
         Get
            Return Me.mDescription
         End Get
      End Property

      ''' <summary>
      ''' Returns wether the display of sequence numbers is configured.
      ''' </summary>
      Public ReadOnly Property DisplaySequences As SequenceDisplayMode Implements IPrefixList.DisplaySequences
         Get
            Return Me.mDisplaySequence
         End Get
      End Property

      ''' <summary>
      ''' Negation clears the description. Otherwise a non-empty text is cut to its first 80
      ''' characters, while a null or empty text leaves the old description in place. It returns
      ''' True in every case.
      ''' </summary>
      Public Function ConfigureDescription(ByVal parameters As DescriptionParameters) As Boolean Implements IConfigurationBase.ConfigureDescription
         If parameters.Negated Then
            mDescription = String.Empty
         Else
            If Not String.IsNullOrEmpty(parameters.Description) Then
               mDescription = parameters.Description.Substring(0, Math.Min(parameters.Description.Length, 80))
            End If
         End If
         Return True
      End Function

      ''' <summary>
      ''' Negation hides sequence numbers and the plain form shows them; it returns True either way.
      ''' </summary>
      Public Function ConfigureToggleSequence(ByVal parameters As SequenceItem) As Boolean Implements IConfigurationBase.ConfigureToggleSequence
         If parameters.Negated Then
            mDisplaySequence = SequenceDisplayMode.Hidden
         Else
            mDisplaySequence = SequenceDisplayMode.Shown
         End If
         Return True
      End Function

   End Class

   ''' <summary>
   ''' The negation flag is inherited from NegatableFlag, and ConfigureDescription reads both it and
   ''' Description.
   ''' </summary>
   Friend Class DescriptionParameters
      Inherits NegatableFlag

      Private _Description As String
      Public Property Description As String
         Get
            Return Me._Description
         End Get
         Set(ByVal value As String)
            Me._Description = value
         End Set
      End Property

   End Class

   ''' <summary>
   ''' Represents a prefix list.
   ''' </summary>
   Partial Friend Class IPv4PrefixList
      Inherits PrefixListBase
      Implements ISubnetFilter(Of IPv4Subnet), IPrefixConfigurator

#Region "Member Variables"

      ''' <summary>
      ''' Keyed by sequence number, so Keys and Values come out in ascending sequence order and the
      ''' lowest number is evaluated first.
      ''' </summary>
      Private mPrefixes As SortedList(Of Integer, PrefixEntry)
      ''' <summary>
      ''' These cached statistics are rebuilt by UpdateStatistics after every successful change and
      ''' read 0 while the list is empty.
      ''' </summary>
      Private mLowSeqNum As Integer
      Private mHighSeqNum As Integer
      Private mRangeEntryCounter As Integer
      Private mLastPrefixModifiedTime As Date

#End Region

#Region "Constructor"

      Public Sub New(ByVal name As String)
         Me.New(name, SequenceDisplayMode.Shown)
      End Sub

      Public Sub New(ByVal name As String, ByVal displaySequenceState As SequenceDisplayMode)
         MyBase.New(name, displaySequenceState)
         Me.mPrefixes = New SortedList(Of Integer, PrefixEntry)
         ' An empty list is stamped with its creation time, so NewestPrefixList can compare it
         ' with lists that have entries.
         mLastPrefixModifiedTime = Date.Now
      End Sub

#End Region

#Region "Properties"

      Public Overrides ReadOnly Property AddressFamily As String
         Get
            Return "ip"
         End Get
      End Property

      ''' <summary>
      ''' Copies the entries into a new list typed by the interface, so callers cannot add or remove
      ''' entries in the SortedList through it, though the entry objects themselves are shared.
      ''' </summary>
      Public Overrides ReadOnly Property Prefixes As IEnumerable(Of KeyValuePair(Of Integer, IPrefixEntry))
         Get
            Dim gResult As List(Of KeyValuePair(Of Integer, IPrefixEntry))
            gResult = New List(Of KeyValuePair(Of Integer, IPrefixEntry))
            For Each gEntry As KeyValuePair(Of Integer, PrefixEntry) In Me.mPrefixes
               gResult.Add(New KeyValuePair(Of Integer, IPrefixEntry)(gEntry.Key, gEntry.Value))
            Next
            Return gResult
         End Get
      End Property

      Public Overrides ReadOnly Property LowSequenceNumber As Integer
         Get
            Return Me.mLowSeqNum
         End Get
      End Property

      Public Overrides ReadOnly Property HighSequenceNumber As Integer
         Get
            Return mHighSeqNum
         End Get
      End Property

      Public Overrides ReadOnly Property Count As Integer
         Get
            Return Me.mPrefixes.Count
         End Get
      End Property

      Public Overrides ReadOnly Property LastPrefixModifiedTime As Date
         Get
            Return mLastPrefixModifiedTime
         End Get
      End Property

      Public Overrides ReadOnly Property RangeEntryCount As Integer
         Get
            Return mRangeEntryCounter
         End Get
      End Property

      Public Overrides ReadOnly Property ReferenceCount As Integer
         Get
            Return 0
         End Get
      End Property

#End Region

      ''' <summary>
      ''' The lowest-numbered matching entry decides, and later entries are neither tested nor
      ''' counted as hits. The subnet is included only if that entry's type is exactly
      ''' PermitPrefixEntry; with no match it is excluded.
      ''' </summary>
      Public Function IsSubnetIncluded(ByVal subnet As IPv4Subnet) As Boolean Implements ISubnetFilter(Of IPv4Subnet).IsSubnetIncluded
         For Each gEntry As PrefixEntry In mPrefixes.Values
            If gEntry.MatchesSubnet(subnet) Then
               Return gEntry.GetType Is GetType(PermitPrefixEntry)
            End If
         Next
         Return False
      End Function

      Public Function ConfigurePrefixToForward(ByVal parameters As PrefixEntryParameters) As Boolean Implements IPrefixConfigurator.ConfigurePrefixToForward
         Return ConfigurePrefixList(parameters, New PermitPrefixEntry(parameters.Network, parameters.Length, parameters.MinimumPrefix, parameters.MaximumPrefix))
      End Function

      Public Function ConfigurePrefixToReject(ByVal parameters As PrefixEntryParameters) As Boolean Implements IPrefixConfigurator.ConfigurePrefixToReject
         Return ConfigurePrefixList(parameters, New RejectPrefixEntry(parameters.Network, parameters.Length, parameters.MinimumPrefix, parameters.MaximumPrefix))
      End Function

      ''' <summary>
      ''' Recomputes the caches from scratch. Because the SortedList is ordered, the Min and Max
      ''' loop ends with the first and last keys: keys 5, 10 and 15 give low 5 and high 15. An entry
      ''' counts as a range entry when either of its length bounds is set.
      ''' </summary>
      Private Sub UpdateStatistics()
         Dim gCounter As Integer

         mRangeEntryCounter = 0
         mLowSeqNum = 0
         mHighSeqNum = 0

         If Me.mPrefixes.Count > 0 Then
            Me.mLowSeqNum = Me.mPrefixes.Keys(0)
            Me.mHighSeqNum = Me.mPrefixes.Keys(0)
            For gCounter = 0 To Me.mPrefixes.Count - 1
               Me.mLowSeqNum = Math.Min(Me.mLowSeqNum, Me.mPrefixes.Keys(gCounter))
               Me.mHighSeqNum = Math.Max(Me.mHighSeqNum, Me.mPrefixes.Keys(gCounter))
               If Me.mPrefixes.Values(gCounter).MaximumPrefix.HasValue OrElse Me.mPrefixes.Values(gCounter).MinimumPrefix.HasValue Then
                  Me.mRangeEntryCounter += 1
               End If
            Next
         End If
         Me.mLastPrefixModifiedTime = Date.Now

      End Sub

      ''' <summary>
      ''' Accepts the lengths only when the base length is at most each given bound and the minimum
      ''' is at most the maximum; a missing bound is not checked. A /16 with minimum 20 and maximum
      ''' 24 passes all three tests, while a /24 with minimum 20 fails the first.
      ''' </summary>
      Private Function IsValidPrefixRange(ByVal prefixLength As Integer, ByVal minimumPrefixLength As Integer?, ByVal maximumPrefixLength As Integer?) As Boolean
         If minimumPrefixLength.HasValue AndAlso prefixLength > minimumPrefixLength.Value Then
            Return False
         End If

         If maximumPrefixLength.HasValue AndAlso prefixLength > maximumPrefixLength.Value Then
            Return False
         End If

         If minimumPrefixLength.HasValue AndAlso maximumPrefixLength.HasValue AndAlso minimumPrefixLength.Value > maximumPrefixLength.Value Then
            Return False
         End If

         Return True

      End Function

      ''' <summary>
      ''' Network must be set, or ArgumentNullException is thrown before any range check. Removal
      ''' finds the entry by value through PrefixEntry.Equals, and any given sequence number must be
      ''' that entry's key. Adding with a sequence number fails if the number is taken; without one
      ''' the entry is keyed five above the current high, so 15 gives 20 and an empty list starts at
      ''' 5. Every False return leaves the list and its caches as they were.
      ''' </summary>
      Private Function ConfigurePrefixList(ByVal parameters As PrefixEntryParameters, ByVal prefixListEntry As PrefixEntry) As Boolean
         If parameters.Network Is Nothing Then
            Throw New ArgumentNullException()
         End If

         If Not IsValidPrefixRange(parameters.Length, parameters.MinimumPrefix, parameters.MaximumPrefix) Then
            Return False
         End If

         If parameters.Negated Then
            If Me.mPrefixes.ContainsValue(prefixListEntry) Then
               Dim gSequenceNumber As Integer
               ' IndexOfValue gives a position in the sorted list, not a key, so the key is read
               ' back through Keys before it is compared with the requested sequence number.
               gSequenceNumber = Me.mPrefixes.IndexOfValue(prefixListEntry)
               If parameters.SequenceNumber.HasValue Then
                  If Me.mPrefixes.Keys(gSequenceNumber).CompareTo(parameters.SequenceNumber.Value) <> 0 Then
                     Return False
                  End If
               End If
               Me.mPrefixes.RemoveAt(gSequenceNumber)
            Else
               Return False
            End If
         Else
            If parameters.SequenceNumber.HasValue Then
               If Me.mPrefixes.ContainsKey(parameters.SequenceNumber.Value) Then
                  Return False
               End If
               Me.mPrefixes.Add(parameters.SequenceNumber.Value, prefixListEntry)
            Else
               ' Relies on mHighSeqNum being current, which holds because UpdateStatistics runs
               ' after every successful change.
               Me.mPrefixes.Add(Me.mHighSeqNum + 5, prefixListEntry)
            End If
         End If

         ' Runs only after a successful add or remove, so the cached numbers and the modification
         ' time follow actual changes.
         Me.UpdateStatistics()

         Return True

      End Function

   End Class

   Friend Module PrefixListLookup

      ''' <summary>
      ''' Returns the first list with the given name, or Nothing; if names repeat, the input order
      ''' decides which one wins.
      ''' </summary>
      Public Function FindPrefixListByName(ByVal prefixLists As IEnumerable(Of IPv4PrefixList), ByVal name As String) As IPv4PrefixList
         For Each gPrefixList As IPv4PrefixList In prefixLists
            If gPrefixList.Name = name Then
               Return gPrefixList
            End If
         Next
         Return Nothing
      End Function

      ''' <summary>
      ''' Throws ArgumentNullException for a null or empty sequence. Otherwise it keeps the list
      ''' with the latest LastPrefixModifiedTime; because the comparison is strict, the first one
      ''' seen wins among equal times.
      ''' </summary>
      Public Function NewestPrefixList(ByVal prefixLists As IEnumerable(Of IPrefixList)) As IPrefixList
         Dim gPrefixList As IPrefixList = Nothing

         If prefixLists IsNot Nothing AndAlso prefixLists.Count <> 0 Then
            For Each prefixList As IPrefixList In prefixLists
               If gPrefixList Is Nothing Then
                  gPrefixList = prefixList
               Else
                  gPrefixList = IIf(prefixList.LastPrefixModifiedTime.CompareTo(gPrefixList.LastPrefixModifiedTime) > 0, prefixList, gPrefixList)
               End If
            Next
         Else
            Throw New ArgumentNullException("prefixLists", "Parameter must not be null or empty.")
         End If
         Return gPrefixList
      End Function

   End Module

   Partial Friend MustInherit Class PrefixEntry
      Implements IEquatable(Of PrefixEntry), IPrefixEntry

#Region "Member Variables"

      ''' <summary>
      ''' The entry's own network and prefix length, exposed as Network and used as the reference
      ''' when matching candidates.
      ''' </summary>
      Private mSubnet As IPv4Subnet
      Private mMinimumPrefix As Integer?
      Private mMaximumPrefix As Integer?
      ''' <summary>
      ''' Counts successful matches over the entry's lifetime; equality ignores it.
      ''' </summary>
      Private mHitCount As Integer

#End Region

      Public ReadOnly Property HitCount As Integer Implements IPrefixEntry.HitCount
         Get
            Return mHitCount
         End Get
      End Property

      Public ReadOnly Property MaximumPrefix As Integer? Implements IPrefixEntry.MaximumPrefix
         Get
            Return mMaximumPrefix
         End Get
      End Property

      Public ReadOnly Property MinimumPrefix As Integer? Implements IPrefixEntry.MinimumPrefix
         Get
            Return mMinimumPrefix
         End Get
      End Property

      Public ReadOnly Property Network As Acl Implements IPrefixEntry.Network
         Get
            Return mSubnet
         End Get
      End Property

      Public ReadOnly Property ReferenceCount As Integer Implements IPrefixEntry.ReferenceCount
         Get
            Return 0
         End Get
      End Property

      ''' <summary>
      ''' Without bounds, the entry matches only subnets whose prefix length is exactly this one.
      ''' </summary>
      Protected Sub New(ByVal network As IPv4Address, ByVal prefixLength As Integer)
         Me.mSubnet = New IPv4Subnet(network, prefixLength)
         Me.mHitCount = 0
      End Sub

      Protected Sub New(ByVal network As IPv4Address, ByVal prefixLength As Integer, ByVal minimumPrefixLength As Integer?, ByVal maximumPrefixLength As Integer?)
         Me.New(network, prefixLength)
         Me.mMinimumPrefix = minimumPrefixLength
         Me.mMaximumPrefix = maximumPrefixLength
      End Sub


      Public Function MatchesSubnet(ByVal subnet As IPv4Subnet) As Boolean
         Dim gTemp As IPv4Subnet
         Dim gLowerLengthRange As Integer
         Dim gUpperLengthRange As Integer

         If Me.mMinimumPrefix.HasValue Then
            gLowerLengthRange = Me.mMinimumPrefix.Value
         Else
            gLowerLengthRange = 0
         End If

         If Me.mMaximumPrefix.HasValue Then
            gUpperLengthRange = Me.mMaximumPrefix.Value
         Else
            gUpperLengthRange = 32
         End If

         If Not Me.mMinimumPrefix.HasValue AndAlso Not Me.mMaximumPrefix.HasValue Then
            gLowerLengthRange = Me.mSubnet.PrefixLength
            gUpperLengthRange = Me.mSubnet.PrefixLength
         End If

         'Check the prefix against prefixes in the match
         'First check on prefix length range
         If subnet.PrefixLength < gLowerLengthRange Then
            Return False
         End If
         If subnet.PrefixLength > gUpperLengthRange Then
            Return False
         End If

         'Now check the matching subnet
         If Me.mSubnet.PrefixLength = 0 Then
            Me.mHitCount += 1
            Return True
         End If

         ' The candidate's address is rewrapped at the entry's length and compared as text with
         ' the entry's address.
         gTemp = New IPv4Subnet(subnet.Address, Me.mSubnet.PrefixLength)

         If Me.mSubnet.Address.ToString <> gTemp.Address.ToString Then
            Return False
         End If

         Me.mHitCount += 1
         Return True

      End Function

#Region "IEquatable"

      ''' <summary>
      ''' Compares action, network address text, prefix length and both optional bounds, where two
      ''' unset bounds count as equal. Hit count is ignored, so a freshly built entry equals a
      ''' stored one that already has hits; ConfigurePrefixList's ContainsValue and IndexOfValue
      ''' depend on this.
      ''' </summary>
      Public Overloads Function Equals(ByVal other As PrefixEntry) As Boolean Implements IEquatable(Of PrefixEntry).Equals
         If other Is Nothing Then
            Return False
         End If

         If Me.Action <> other.Action Then
            Return False
         End If

         If Me.mSubnet.Address.ToString <> other.mSubnet.Address.ToString Then
            Return False
         End If

         If Me.mSubnet.PrefixLength <> other.mSubnet.PrefixLength Then
            Return False
         End If

         'NOTE: Can be null
         If Not Me.mMinimumPrefix.Equals(other.mMinimumPrefix) Then
            Return False
         End If

         'NOTE: Can be null
         If Not Me.mMaximumPrefix.Equals(other.mMaximumPrefix) Then
            Return False
         End If

         Return True

      End Function

      ''' <summary>
      ''' Nothing, or an object that is not a PrefixEntry, compares unequal; otherwise the typed
      ''' overload decides.
      ''' </summary>
      Public Overrides Function Equals(ByVal obj As Object) As Boolean
         If obj Is Nothing Then
            Return False
         Else
            Dim gEntry As PrefixEntry
            gEntry = TryCast(obj, PrefixEntry)
            If gEntry Is Nothing Then
               Return False
            Else
               Return Me.Equals(gEntry)
            End If
         End If
      End Function

      Public Overrides Function GetHashCode() As Integer
         Return MyBase.GetHashCode()
      End Function

#End Region

   End Class

   ''' <summary>
   ''' Inputs for one prefix command: network, base length and optional length bounds, while the
   ''' sequence number and negation are inherited.
   ''' </summary>
   Friend Class PrefixEntryParameters
      Inherits SequenceNumberedBase

      Private _Network As IPv4Address
      Public Property Network As IPv4Address
         Get
            Return Me._Network
         End Get
         Set(ByVal value As IPv4Address)
            Me._Network = value
         End Set
      End Property

      Private _Length As Integer
      Public Property Length As Integer
         Get
            Return Me._Length
         End Get
         Set(ByVal value As Integer)
            Me._Length = value
         End Set
      End Property

      Private _MinimumPrefix As Integer?
      Public Property MinimumPrefix As Integer?
         Get
            Return Me._MinimumPrefix
         End Get
         Set(ByVal value As Integer?)
            Me._MinimumPrefix = value
         End Set
      End Property

      Private _MaximumPrefix As Integer?
      Public Property MaximumPrefix As Integer?
         Get
            Return Me._MaximumPrefix
         End Get
         Set(ByVal value As Integer?)
            Me._MaximumPrefix = value
         End Set
      End Property

   End Class

   Friend Class RejectPrefixEntry
      Inherits PrefixEntry

      Public Sub New(ByVal network As IPv4Address, ByVal prefixLength As Integer)
         MyBase.New(network, prefixLength)
      End Sub

      Public Sub New(ByVal network As IPv4Address, ByVal prefixLength As Integer, ByVal minimumPrefixLength As Integer?, ByVal maximumPrefixLength As Integer?)
         MyBase.New(network, prefixLength, minimumPrefixLength, maximumPrefixLength)
      End Sub

      ''' <summary>
      ''' Returns the action text deny. Equals compares this text, so entries that differ only in
      ''' action are unequal.
      ''' </summary>
      Protected Overrides ReadOnly Property [Action] As String
         Get
            Return "deny"
         End Get
      End Property

   End Class


End Namespace
