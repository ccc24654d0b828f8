' Holds the fields of an OSPF packet header: version, packet type, area ID and router ID, set only
' by Initialize after validation, plus a replaceable authentication object and NSSA and stub
' flags. Initialize checks its arguments in a fixed order and raises error 5 on the first bad one,
' leaving the object unchanged. The public IsValid functions supply those checks and can also be
' called on their own. Until Initialize succeeds the numeric fields are 0 and RouterID and
' Authentication are Nothing.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Namespace nsEngine

<ProgId("OspfPacketHeader_NET.OspfPacketHeader")> _
Public Class OspfPacketHeader

    '** Initialized at creation
    Private mVersion As Integer
    Private mType As Integer
    Private mRouterID As IIPAddress
    Private mAreaID As Integer
    Private mAuthentication As OspfAuthentication
    Private mNssaBit As Boolean
    Private mStubBit As Boolean

    Private Sub Class_Initialize_Renamed()
    End Sub

    Public Sub New()
        Class_Initialize_Renamed()
    End Sub


    '=======================================================================
    '= Initialize
    '-----------------------------------------------------------------------
    Public Sub Initialize(ByVal pVersion As Integer, ByVal pType As Integer, _
                          ByVal pAreaID As Integer, ByVal pRouterID As IPv4Address)
        ' Checks run in the order version, type, area, router ID; e.g. version 4 with area 70000
        ' reports only the version error. Nothing is assigned unless all four pass, so a failed
        ' call keeps earlier values.
        If Not IsValidVersion(pVersion) Then
            Err.Raise(5, "OspfPacketHeader::Initialize()", "Parameter pVersion is not valid.")
        ElseIf Not IsValidPacketType(pType) Then
            Err.Raise(5, "OspfPacketHeader::Initialize()", "Parameter pType is not valid.")
        ElseIf Not IsValidAreaID(pAreaID) Then
            Err.Raise(5, "OspfPacketHeader::Initialize()", "Parameter pAreaID is not valid.")
        ElseIf pRouterID Is Nothing Then
            Err.Raise(5, "OspfPacketHeader::Initialize()", "Parameter pRouterID cannot be null or nothing.")
        Else
            mVersion = pVersion
            mType = pType
            mAreaID = pAreaID
            mRouterID = pRouterID

            ' Each successful Initialize creates a fresh authentication object, discarding any one
            ' set earlier through the Authentication property.
            mAuthentication = New OspfAuthentication
            mAuthentication.Initialize()
        End If
    End Sub


    '=======================================================================
    '= Description of this property
    '-----------------------------------------------------------------------
    Public ReadOnly Property Version() As Integer
        Get
            Version = mVersion
        End Get
    End Property


    '=======================================================================
    '= Description of this property
    '-----------------------------------------------------------------------
    Public ReadOnly Property PacketType() As Integer
        Get
            PacketType = mType
        End Get
    End Property

    '=======================================================================
    '= Description of this property
    '-----------------------------------------------------------------------
    Public ReadOnly Property RouterID() As IPv4Address
        Get
            ' mRouterID is only ever assigned from an IPv4Address parameter, so this cast cannot
            ' fail; before Initialize it returns Nothing.
            RouterID = CType(mRouterID, IPv4Address)
        End Get
    End Property

    '=======================================================================
    '= Description of this property
    '-----------------------------------------------------------------------
    Public ReadOnly Property AreaID() As Integer
        Get
            AreaID = mAreaID
        End Get
    End Property

    '========================================================================
    ' Authentication()
    '========================================================================
    Public Property Authentication() As OspfAuthentication
        Get
            Authentication = mAuthentication
        End Get
        Set(ByVal pAuthentication As OspfAuthentication)
            mAuthentication = pAuthentication
        End Set
    End Property

    ''' <summary>
    ''' Neither flag is touched by Initialize; both stay False until assigned.
    ''' </summary>
    Public Property NssaBit() As Boolean
        Get
            NssaBit = mNssaBit
        End Get
        Set(ByVal value As Boolean)
            mNssaBit = value
        End Set
    End Property

    Public Property StubBit() As Boolean
        Get
            StubBit = mStubBit
        End Get
        Set(ByVal value As Boolean)
            mStubBit = value
        End Set
    End Property

    '=======================================================================
    '= IsValidVersion
    '-----------------------------------------------------------------------
    '= Returns true if pVersion is a valid Ospf version
    '-----------------------------------------------------------------------
    Public Function IsValidVersion(ByVal pVersion As Integer) As Boolean
        ' Only 2 and 3 pass, for OSPFv2 and OSPFv3.
        If pVersion = 2 Or pVersion = 3 Then
            IsValidVersion = True
        Else
            IsValidVersion = False
        End If
    End Function

    '=======================================================================
    '= IsValidAreaID
    '-----------------------------------------------------------------------
    '= Returns true if pAreaID is a valid Ospf Area ID
    '-----------------------------------------------------------------------
    Public Function IsValidAreaID(ByVal pAreaID As Integer) As Boolean
        ' Accepts 0 through 65535; e.g. -1 or 65536 is rejected, so area IDs wider than 16 bits
        ' cannot be stored here.
        If pAreaID < 0 Or pAreaID > 65535 Then
            IsValidAreaID = False
        Else
            IsValidAreaID = True
        End If
    End Function

    '=======================================================================
    '= IsValidPacketType
    '-----------------------------------------------------------------------
    '= Returns true if pTpe is a valid Ospf packet type
    '-----------------------------------------------------------------------
    Public Function IsValidPacketType(ByVal pType As Integer) As Boolean
        ' Accepts the five OSPF packet types numbered 1 through 5; 0 and 6 fail.
        If pType >= 1 And pType <= 5 Then
            IsValidPacketType = True
        Else
            IsValidPacketType = False
        End If
    End Function
End Class

End Namespace
