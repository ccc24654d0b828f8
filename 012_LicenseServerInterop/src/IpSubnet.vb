Imports System.Runtime.InteropServices

''' <summary>
''' Holds an address and a mask for COM clients as plain strings; both setters store any value,
''' Nothing included, without parsing or checking it.
''' </summary>
<ComClass(IpSubnet.ClassId, IpSubnet.InterfaceId, IpSubnet.EventsId)> _
Public Class IpSubnet
#Region "COM GUIDs"
    ''' <summary>
    ''' COM clients bind to these identifiers, so they must not change once the class is registered.
    ''' </summary>
    Public Const ClassId As String = "7402A158-2EF0-4C2B-8BC9-04A6BC0056E7"
    Public Const InterfaceId As String = "0D44B656-EF8F-46F3-B3CB-9244543F221A"
    Public Const EventsId As String = "7416ADA4-0EAB-41C4-BE98-9F206E3F78BD"
#End Region

    Private _address As String
    Private _mask As String

    Public Property Address() As String
        Get
            Return _address
        End Get
        Set(ByVal Value As String)
            _address = Value
        End Set
    End Property

    Public Property Mask() As String
        Get
            Return _mask
        End Get
        Set(ByVal Value As String)
            _mask = Value
        End Set
    End Property

End Class
