Namespace AccessLists
''' <summary>
''' Lookup helpers for the BGP access lists of a cisco router
''' </summary>
Friend Module AccessListLookup
    ''' <summary>
    ''' Returns the access-list with the given number
    ''' </summary>
    ''' <param name="accessLists">The access lists to search</param>
    ''' <param name="number">The access list number</param>
    Public Function FindAccessList(ByVal accessLists As IEnumerable(Of AccessList), ByVal number As Integer) As AccessList
        ' Returns the first list with the given number, or Nothing when none matches, so callers
        ' must check the result.
        For Each candidate As AccessList In accessLists
            If candidate.Number = number Then
                Return candidate
            End If
        Next

        Return Nothing
    End Function
End Module

''' <summary>
''' Defines a single ACL line
''' </summary>
<System.Diagnostics.DebuggerDisplay("{FilterLine}")>
Friend Class AccessListEntry
    Implements IEquatable(Of AccessListEntry)

    Private ReadOnly _filterLine As String
    Private ReadOnly _filterType As AccessListAction

    ''' <summary>
    ''' Gets the string of the string that is processed
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property FilterLine As String
        Get
            Return _filterLine
        End Get
    End Property

    ''' <summary>
    ''' Gets a flag indicating whether this line permits or deny traffic
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property FilterAction As AccessListAction
        Get
            Return _filterType
        End Get
    End Property

    ''' <summary>
    ''' Gets the string which type of this filter line
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property ActionName As String
        Get
            If _filterType = AccessListAction.Deny Then
                Return "deny"
            Else
                Return "permit"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Requires a filter line and the type information whether this line processes traffic or not
    ''' </summary>
    ''' <param name="filterLine"></param>
    ''' <param name="filterType"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal filterLine As String,
                   ByVal filterType As AccessListAction)
        _filterLine = filterLine
        _filterType = filterType
    End Sub

    Private Function EqualsEntry(ByVal other As AccessListEntry) As Boolean Implements IEquatable(Of AccessListEntry).Equals
        ' Two entries are equal when both the pattern text and the action match.
        Return _filterLine.Equals(other._filterLine) AndAlso _filterType.Equals(other._filterType)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return If(_filterLine, String.Empty).GetHashCode() Xor _filterType.GetHashCode()
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean

        Dim other As AccessListEntry = TryCast(obj, AccessListEntry)
        If other Is Nothing Then
            Return False
        Else
            Return EqualsEntry(other)
        End If
    End Function
End Class

''' <summary>
''' Does process traffic according to its ACLs
''' </summary>
''' <remarks></remarks>
Friend Class AccessList
    Inherits List(Of AccessListEntry)
    Implements BgpRib.IAccessList

    Private ReadOnly _number As Integer

    Public Sub New(ByVal accessListNumber As Integer)
        _number = accessListNumber
    End Sub

    ''' <summary>
    ''' Gets the access-list number of this filter
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Number As Integer
        Get
            Return _number
        End Get
    End Property

    ''' <summary>
    ''' Returns a flag indicating whether the given AS path is permitted by this filter list
    ''' </summary>
    ''' <param name="asPath"></param>
    ''' <remarks></remarks>
    Public Overridable Function IsASPathCovered(ByVal asPath As BgpAttributes.AsPath) As Boolean
        ' AS numbers are joined with single spaces, e.g. ["100", "200"] gives "100 200"; an empty
        ' path gives an empty string.
        Dim pathText As String = String.Join(" ", asPath.AsNumbers)
        For Each entry As AccessListEntry In Me
            ' FilterLine is a .NET regular expression built anew for each entry on every call; an
            ' invalid pattern throws when it is reached. Matching is unanchored, so "100" also
            ' matches "1000 200".
            Dim pattern As New System.Text.RegularExpressions.Regex(entry.FilterLine)
            If pattern.IsMatch(pathText) Then
                ' Entries are tried in list order and the first match decides; later entries are
                ' not consulted.
                Return entry.FilterAction = AccessListAction.Permit
            End If
        Next

        ' No matching entry, including an empty list, means the path is denied.
        Return False
    End Function

    Public Function ApplyFilter(ByVal path As BgpRib.BgpPath) As Boolean Implements BgpRib.IAccessList.ApplyFilter
        Return IsASPathCovered(path.AsPath)
    End Function

    Public ReadOnly Property Identifier As String Implements BgpRib.IAccessList.Identifier
        Get
            Return Number.ToString
        End Get
    End Property
End Class

''' <summary>
''' IsASPathCovered here always returns False whatever the entries, so ApplyFilter always returns
''' False for this type.
''' </summary>
Friend Class PeerAccessList
    Inherits AccessList

    Public Sub New(ByVal accessListNumber As Integer)
        MyBase.New(accessListNumber)
        ' Peers starts empty, but the public setter can replace the list.
        Peers = New List(Of BgpPeer)
    End Sub

    ''' <summary>
    ''' We do not process other ASes for this range
    ''' </summary>
    ''' <param name="asPath"></param>
    ''' <remarks></remarks>
    Public Overrides Function IsASPathCovered(ByVal asPath As BgpAttributes.AsPath) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Gets or sets the peers attached to this filter list
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Peers As IList(Of BgpPeer)

End Class
End Namespace
