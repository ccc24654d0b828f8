' Keeps a named route-map as entries ordered by sequence number, and uses the first matching entry
' to decide whether a route passes. AddOrUpdateEntry creates or selects an entry, makes it the
' current entry for later configuration, and records the highest sequence number in use. Route,
' ApplyToUpdate and ApplyFilter each walk the entries in ascending sequence order and stop at the
' first match. A PERMIT match runs that entry's actions and returns True, except that Route
' returns the result of its next-hop step. Any other action, a miss or an empty map returns False.
Namespace RouteFilters
Friend Class RouteMap
    Implements BgpRib.IAccessList, Routing2.IRouteFilter
    ''' <summary>
    ''' The name of this instance.
    ''' </summary>
    Dim _name As String

    ''' <summary>
    ''' Current statement.
    ''' </summary>
    Dim _currentEntry As RouteMapEntry

    ''' <summary>
    ''' Keyed by sequence number, so enumerating Values yields ascending order, which the
    ''' first-match loops rely on.
    ''' </summary>
    Dim _entries As System.Collections.Generic.SortedList(Of Integer, RouteMapEntry)

    ''' <summary>
    ''' Last sequence number used;
    ''' </summary>
    Dim _lastSequenceNumber As Integer

    ''' <summary>
    ''' Name of the route-map.
    ''' </summary>
    ReadOnly Property Name As String Implements Routing2.IRouteFilter.Name
        Get
            Return _name
        End Get
    End Property

    ''' <summary>
    ''' Returns the current sequence of "route-map" configuration mode.
    ''' or Nothing, if no statement is selected yet.
    ''' </summary>
    ReadOnly Property CurrentEntry As RouteMapEntry
        Get
            Return Me._currentEntry
        End Get
    End Property

    ReadOnly Property EntryCount As Integer
        Get
            Return _entries.Count
        End Get
    End Property

    ReadOnly Property Entries As System.Collections.Generic.IEnumerable(Of RouteMapEntry)
        Get
            Return _entries.Values
        End Get
    End Property

    ''' <summary>
    ''' Copies into a new list, so the caller gets a snapshot rather than the live values view that
    ''' Entries returns.
    ''' </summary>
    ReadOnly Property EntryList As System.Collections.Generic.IEnumerable(Of IRouteOptions)
        Get
            Dim result As New System.Collections.Generic.List(Of IRouteOptions)

            For Each s As RouteMapEntry In _entries.Values
                result.Add(s)
            Next

            Return result
        End Get
    End Property

    Public Sub New(ByVal name As String)
        ' An empty name is rejected with the same exception as Nothing.
        If String.IsNullOrEmpty(name) Then
            Throw New ArgumentNullException("name")
        End If

        _name = name

        _entries = New Generic.SortedList(Of Integer, RouteMapEntry)

        _lastSequenceNumber = 0
    End Sub

    ''' <summary>
    ''' Returns False for negated parameters, and also when no sequence number is given while two or
    ''' more entries exist. Example: on an empty map, no sequence number gives 10; with one entry at
    ''' 10, it reselects 10.
    ''' </summary>
    Public Function AddOrUpdateEntry(ByVal p As RouteMapParameters) As Boolean
        If p.Name <> _name Then
            Throw New System.ArgumentException("RouteMapParameters.Name may not differ from this RouteMap instance's name.")
        Else
            If Not p.Negated Then
                Dim entry As RouteMapEntry
                Dim sequenceNumber As Integer

                If p.SequenceNumber.HasValue Then
                    sequenceNumber = p.SequenceNumber.Value
                ElseIf _entries.Count = 0 Then
                    ' the default - in this case!
                    sequenceNumber = _lastSequenceNumber + 10
                ElseIf _entries.Count = 1 Then
                    ' With a single entry, _lastSequenceNumber equals its key, so the existing
                    ' entry is reselected instead of a new one being created.
                    sequenceNumber = _lastSequenceNumber
                Else
                    Return False
                End If

                ' An existing entry is reused as is; only its action may change below.
                If Not _entries.ContainsKey(sequenceNumber) Then
                    entry = New RouteMapEntry(p.Name, sequenceNumber)
                    _entries.Add(sequenceNumber, entry)
                End If

                Me._currentEntry = _entries(sequenceNumber)

                If Me._currentEntry.Action <> p.Action Then
                    ' A None action in the parameters means PERMIT, but only when it differs from
                    ' the entry's current action.
                    If p.Action = RouteAction.None Then
                        ' default = permit
                        Me._currentEntry.Action = RouteAction.PERMIT
                    Else
                        Me._currentEntry.Action = p.Action
                    End If
                End If

                ' Keys are sorted, so this is the highest key, not the most recently added one.
                ' Adding 5 after 10 leaves the value at 10.
                _lastSequenceNumber = _entries.Keys(_entries.Count - 1)

                Return True
            End If

            Return False
        End If
    End Function

    Public Function Route(ByRef packet As nsEngine.[global].packet_type) As Boolean Implements Routing2.IRouteFilter.Route
        Dim matched As RouteMapEntry

        For Each entry As RouteMapEntry In _entries.Values
            If entry.MatchAclsAndPrefixes(packet) Then
                matched = entry
                Exit For
            End If
        Next

        ' Nothing here means no entry matched, including the empty-map case, and the result is
        ' False.
        If matched IsNot Nothing Then
            If matched.Action = RouteAction.PERMIT Then
                Return matched.ApplyNextHop(packet)
            End If
        End If

        Return False
    End Function

    Public Function ApplyToUpdate(ByVal update As Routing2.RouteEntry) As Boolean _
        Implements Routing2.IRouteFilter.ApplyToUpdate
        Dim matched As RouteMapEntry

        For Each entry As RouteMapEntry In _entries.Values
            If entry.Matches(update) Then
                matched = entry
                Exit For
            End If
        Next

        If matched IsNot Nothing Then
            If matched.Action = RouteAction.PERMIT Then
                Call matched.Handle(update)

                ' Returns True after Handle whatever Handle did.
                Return True
            End If
        End If

        Return False
    End Function

    Public Function ApplyFilter(ByVal path As BgpRib.BgpPath) As Boolean Implements BgpRib.IAccessList.ApplyFilter
        Dim matched As RouteMapEntry

        For Each entry As RouteMapEntry In _entries.Values
            If entry.MatchRoute(path) Then
                matched = entry
                Exit For
            End If
        Next

        If matched IsNot Nothing Then
            If matched.Action = RouteAction.PERMIT Then
                Call matched.ApplySetActions(path)

                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns the same value as Name.
    ''' </summary>
    ReadOnly Property Identifier As String Implements BgpRib.IAccessList.Identifier
        Get
            Return _name
        End Get
    End Property
End Class


Friend Module RouteMapLookup
    ''' <summary>
    ''' Linear scan that returns the first map whose name equals the argument, or Nothing if there
    ''' is none.
    ''' </summary>
    Public Function FindByName(ByVal routeMapCollection As System.Collections.Generic.IEnumerable(Of RouteMap), ByVal name As String) As RouteMap
        For Each m As RouteMap In routeMapCollection
            If m.Name = name Then
                Return m
            End If
        Next

        Return Nothing
    End Function
End Module
End Namespace
