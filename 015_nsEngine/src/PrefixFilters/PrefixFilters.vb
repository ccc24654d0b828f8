' Contracts for prefix lists. IPrefixConfigurator adds forward and reject entry commands to the
' shared sequence toggle and description settings, and each call reports success as a Boolean.
' IPrefixList exposes a list's entries, each paired with an integer key, along with its counts,
' key range and display mode.
Namespace PrefixFilters
    Friend Interface IConfigurationBase
        Function ConfigureToggleSequence(ByVal parameters As SequenceItem) As Boolean
        Function ConfigureDescription(ByVal parameters As DescriptionParameters) As Boolean
    End Interface

    Friend Interface IPrefixConfigurator
        Inherits IConfigurationBase
        Function ConfigurePrefixToForward(ByVal parameters As PrefixEntryParameters) As Boolean
        Function ConfigurePrefixToReject(ByVal parameters As PrefixEntryParameters) As Boolean
    End Interface

    Friend Interface IPrefixList
        ReadOnly Property Name As String
        ReadOnly Property Description As String
        ReadOnly Property Count As Integer
        ReadOnly Property RangeEntryCount As Integer
        ReadOnly Property LowSequenceNumber As Integer
        ReadOnly Property HighSequenceNumber As Integer
        ReadOnly Property ReferenceCount As Integer
        ReadOnly Property Prefixes As IEnumerable(Of KeyValuePair(Of Integer, IPrefixEntry))
        ReadOnly Property DisplaySequences As SequenceDisplayMode
        ReadOnly Property AddressFamily As String
        ReadOnly Property LastPrefixModifiedTime As Date
    End Interface

    Friend Enum SequenceDisplayMode As Integer
        Hidden = 0
        Shown = 1
        ''' <summary>
        ''' Enabled is another name for Shown (1), and None (2) differs from Hidden (0), so an
        ''' unassigned value reads as Hidden, not None.
        ''' </summary>
        Enabled = Shown
        ' The router-wide setting before any "ip prefix-list sequence-number" command.
        None = 2
    End Enum

    Friend Interface IPrefixEntry
        ReadOnly Property Action As String
        ReadOnly Property Network As Api.Acl
        ReadOnly Property HitCount As Integer
        ReadOnly Property ReferenceCount As Integer
        ''' <summary>
        ''' Both length bounds are nullable and may be Nothing, so check HasValue before reading
        ''' them.
        ''' </summary>
        ReadOnly Property MinimumPrefix As Integer?
        ReadOnly Property MaximumPrefix As Integer?
    End Interface
End Namespace
