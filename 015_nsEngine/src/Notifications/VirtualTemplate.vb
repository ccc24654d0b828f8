' Holds one virtual template's number, an address pool source and the pool names it references.
' GetMatchingPools returns the source's pools whose names appear in that list, so Configure must
' run first to supply the source.
Namespace Notifications
''' <summary>
''' Encapsulates a Cisco VirtualTemplate.  I have seen the word <c>VirtualTemplate</c>, <c>Virtual-Template</c>, and 
''' <c>Virtual Template</c> used in the documentation to refer to this feature of Cisco devices.
''' </summary>
<DebuggerDisplay("VirtualTemplate{Number}")>
Friend Class VirtualTemplate

#Region "Data Members"

    Private ReadOnly _virtualinterfaceNumber As Integer
    Private _vTemplateProfile As AddressPools.IAddressPoolSource
    Private ReadOnly _templateReferences As List(Of String)

#End Region

#Region "Properties"

    Public ReadOnly Property Number As Integer
        Get
            Return _virtualinterfaceNumber
        End Get
    End Property

    ''' <summary>
    ''' Returns the live list, not a copy, so later Configure or RemoveNames calls show through it.
    ''' </summary>
    Public ReadOnly Property Names As IEnumerable(Of String)
        Get
            Return _templateReferences
        End Get
    End Property

#End Region

#Region "Methods"

    Public Sub New(ByVal virtualInterfaceNumber As Integer)
        Me._virtualinterfaceNumber = virtualInterfaceNumber
        Me._templateReferences = New List(Of String)
    End Sub

    ''' <summary>
    ''' Replaces the name list entirely and swaps the pool source; duplicates in profileNames are
    ''' kept.
    ''' </summary>
    Public Sub Configure(ByVal profileNames As IEnumerable(Of String), ByVal profileTemplate As AddressPools.IAddressPoolSource)
        Me._vTemplateProfile = profileTemplate
        Me._templateReferences.Clear()
        Me._templateReferences.AddRange(profileNames)
    End Sub

    ''' <summary>
    ''' Each name removes one occurrence; names that are not present are ignored, and a missing
    ''' argument does nothing.
    ''' </summary>
    Public Sub RemoveNames(ByVal Optional profileNames As IEnumerable(Of String) = Nothing)
        If profileNames Is Nothing Then Return
        For Each profileName As String In profileNames
            Me._templateReferences.Remove(profileName)
        Next
    End Sub

    Public Function GetMatchingPools() As IEnumerable(Of AddressPools.IPv4AddressPool)

        Dim result As IList(Of AddressPools.IPv4AddressPool) = New List(Of AddressPools.IPv4AddressPool)

        For Each pool As AddressPools.IPv4AddressPool In Me._vTemplateProfile.AddressPools
            ' Name matching is exact and case-sensitive, and the result keeps the source's pool
            ' order.
            If Me._templateReferences.Contains(pool.Name) Then
                result.Add(pool)
            End If
        Next

        Return result

    End Function

#End Region

End Class
End Namespace
