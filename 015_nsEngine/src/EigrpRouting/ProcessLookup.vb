Imports nsEngine

Namespace EigrpRouting

Module ProcessLookup

    ''' <summary>
    ''' Finds a member of the collection that has a given name.
    ''' </summary>
    ''' <param name="collection">The collection to search.</param>
    ''' <param name="name">The instance name to look for.</param>
    ''' <returns>The found instance name object, or Nothing if not found.</returns>
    Public Function FindProcess(ByVal collection As Generic.IEnumerable(Of RoutingProcess), ByVal name As String) As RoutingProcess
        ' The first match in enumeration order wins; Nothing is returned when no name matches.
        For Each instanceName In collection
            If instanceName.Name = name Then
                Return instanceName
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds a member of the collection that has a given number.
    ''' </summary>
    ''' <param name="collection">The collection to search.</param>
    ''' <param name="number">The instance number to look for.</param>
    ''' <returns>The found instance, or Nothing if not found.</returns>
    Public Function FindFamilyByNumber(ByVal collection As Generic.IEnumerable(Of IRouterConfigurator), _
                       ByVal number As Integer) As IRouterConfigurator
        ' The version is not checked, so if an IPv4 and an IPv6 family share a number, the first
        ' one in the collection is returned.
        For Each instance In collection
            If instance.Number = number Then
                Return instance
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds a member of the collection that both has a given number, and supports the given network layer protocol.
    ''' </summary>
    ''' <param name="collection">The collection to search.</param>
    ''' <param name="number">The instance number to look for.</param>
    ''' <param name="proto">The network layer protocol to look for.</param>
    ''' <returns>The found instance, or Nothing if not found.</returns>
    Public Function FindProcessByFamily(ByVal collection As Generic.IEnumerable(Of RoutingProcess), ByVal number As Integer, ByVal proto As Common.ChecksumMode) As RoutingProcess
        ' select (IF EXISTS) the first instance with matching number and proto
        ' from the first instance name that meets the primary selection criterion
        For Each instanceName In collection
            ' Returns the owning process, not the family. Processes are searched in order, and the
            ' first one containing a match wins.
            For Each instance In instanceName.AddressFamilies
                If instance.Number = number AndAlso instance.Version = proto Then
                    Return instanceName
                End If
            Next
        Next
        Return Nothing
    End Function

End Module

End Namespace
