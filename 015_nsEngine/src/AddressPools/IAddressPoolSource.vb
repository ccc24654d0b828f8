Imports System.Collections.Specialized

Namespace AddressPools
    ''' <summary>
    ''' Raised when the device's local address pools change.
    ''' </summary>
    Friend Interface INotifyAddressPools
        Event CollectionChanged As EventHandler(Of NotifyCollectionChangedEventArgs)
    End Interface

    ''' <summary>
    ''' The device whose local address pools ("ip local pool") virtual templates draw from.
    ''' </summary>
    Friend Interface IAddressPoolSource
        Inherits INotifyAddressPools
        ReadOnly Property AddressPools As IEnumerable(Of IPv4AddressPool)
    End Interface

    ''' <summary>
    ''' A session that holds an address taken from a pool (PppoeSession); it gives the address back
    ''' by raising AddressReleased.
    ''' </summary>
    Friend Interface ISessionRecord(Of TAddressFamily)
        Property Address As TAddressFamily
        Event AddressReleased As EventHandler(Of AddressEventArgs(Of TAddressFamily))
        ReadOnly Property SessionName As String
    End Interface
End Namespace
