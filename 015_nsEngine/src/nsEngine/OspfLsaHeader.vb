Option Strict Off
Option Explicit On

Namespace nsEngine
''' <summary>
''' Header shared by every LSA kind. Type, LSID and advertising router together identify an LSA. Age
''' is not stored; it is derived from a birth time.
''' </summary>
<System.Runtime.InteropServices.ProgIdAttribute("OspfLsaHeader_NET.OspfLsaHeader")> Public Class OspfLsaHeader
    Implements System.ICloneable

    'Note: All of the following are immuteable.
    Private mType As eOspfLsaType
    Private mID_Renamed As IPv4Address
    Private mAdvertisingRouter As IPv4Address

    Private mSequenceNumber As Integer 'CurrentSeqNum
    Private mChecksum As String
    Private Const mMaxAge As Integer = 100
    Private Const mMaxAgeDiff As Short = 100

    Private mBirthTime As Double        'Timestamp when the LSA was created.
    Private mLsaLearnedOn As String     'Interface ID on which this was received.
    Private mIsPoisoned As Boolean 'Difficult information to get from a list of LsaHeaders
    Private _V3LinkID As IPv6Address

    Private Sub Class_Initialize_Renamed()

    End Sub
    Public Sub New()
        Class_Initialize_Renamed()
    End Sub

    'Initialize the link state advertisement header, fills in the header information to the LSA.
    Public Sub Initialize(ByVal pID As IPv4Address, ByVal pAdvertisingRouter As IPv4Address, _
                            ByVal pType As eOspfLsaType, Optional ByVal pAge As Integer = 0, _
                            Optional ByVal pChecksum As String = "")
        ' Both identifiers are required, because identity checks elsewhere call CompareTo on each
        ' of them.
        If pID Is Nothing Then
            Err.Raise(5, "OspfLsaHeader::Initialize()", "Parameter pID cannot be null or nothing.")
        ElseIf pAdvertisingRouter Is Nothing Then
            Err.Raise(5, "OspfLsaHeader::Initialize()", "Parameter pAdvertisingRouter cannot be null or nothing.")
        End If

        mID_Renamed = pID
        mAdvertisingRouter = pAdvertisingRouter
        mType = pType
        mLsaLearnedOn = ""

        ' An age of 0 means the LSA is born now. Any other age backdates the birth time so that
        ' LSAge continues from it. For example, pAge 30 at time 1000 gives a birth time of 970,
        ' and LSAge then reads 35 at time 1005.
        If pAge = 0 Then
            mBirthTime = UnixTimeStamp()
        Else
            mBirthTime = UnixTimeStamp() - pAge
        End If

        ' An empty checksum is replaced by a random one: "0x" followed by hex digits padded with
        ' zeros to six places.
        If pChecksum <> "" Then
            mChecksum = pChecksum
        Else
            mChecksum = "0x" & FormatString(Hex(RandomLong(65536, 1)), 6, "Right", "0")
        End If

        mIsPoisoned = False
    End Sub
    Public ReadOnly Property LSType() As eOspfLsaType
        Get
            LSType = mType
        End Get
    End Property

    ' The Link State ID is an LSA Type-specific field containing either a Router
    ' ID or an IP address; it identifies the piece of the routing domain that
    ' is being described by the advertisement.
    Public ReadOnly Property LSID() As IPv4Address
        Get
            LSID = mID_Renamed
        End Get
    End Property

    ' Each LSA is originated by the router having the indicated Advertising
    ' Router OSPF Router ID. The Link State ID for a router LSA and network
    ' LSA is the same as the Advertising Router. Each network's designated
    ' router originates one network LSA. Network LSAs are flooded throughout
    ' a single area only. Each summary LSA and AS external LSA has an IP
    ' network number as its Link State ID. When an AS external LSA's Link
    ' State ID conflicts with a network summary LSAs Link State ID, the AS
    ' external LSA takes precedence (and the network summary LSA should
    ' not be installed in the router's link state database).
    Public ReadOnly Property AdvertisingRouter() As IPv4Address
        Get
            AdvertisingRouter = mAdvertisingRouter
        End Get
    End Property
    ''' <summary>
    ''' The age is recomputed on every read and rounded to whole seconds when the Double difference
    ''' is stored as an Integer.
    ''' </summary>
    Public ReadOnly Property LSAge() As Integer
        Get
            'Returns the number of seconds the LSA has existed.
            ' the getter controls its own aging.

            LSAge = UnixTimeStamp() - mBirthTime
        End Get
    End Property
    Public Property LSSequenceNumber() As Integer
        Get
            LSSequenceNumber = mSequenceNumber
        End Get
        Set(ByVal Value As Integer)
            mSequenceNumber = Value
        End Set
    End Property
    Public ReadOnly Property Checksum() As String
        Get
            Checksum = mChecksum
        End Get
    End Property
    Public Property LsaLearnedOn() As String
        Get
            LsaLearnedOn = mLsaLearnedOn
        End Get
        Set(ByVal Value As String)
            mLsaLearnedOn = Value
        End Set
    End Property
    Public ReadOnly Property IsPoisoned() As Boolean
        Get
            IsPoisoned = mIsPoisoned
        End Get
    End Property
    Public Property V3LinkID() As IPv6Address
        Get
            V3LinkID = _V3LinkID
        End Get
        Set(ByVal Value As IPv6Address)
            _V3LinkID = Value
        End Set
    End Property
    ''' <summary>
    ''' Only sequence numbers are compared. An equal sequence counts as not newer, so neither age
    ''' nor checksum ever breaks a tie.
    ''' </summary>
    Public Function IsNewerThan(ByVal pLsa As OspfLsaHeader) As Boolean
        If mSequenceNumber > pLsa.LSSequenceNumber Then
            IsNewerThan = True
            Exit Function
        ElseIf mSequenceNumber < pLsa.LSSequenceNumber Then
            IsNewerThan = False
            Exit Function
        End If


        IsNewerThan = False
    End Function


    Public Function Clone() As OspfLsaHeader
        Dim lRet As New OspfLsaHeader

        ' Passing the current age keeps the copy the same age, to the nearest second. LsaLearnedOn
        ' is not carried over, because Initialize resets it to "".
        lRet.Initialize(mID_Renamed, mAdvertisingRouter, mType, LSAge, mChecksum)
        lRet.LSSequenceNumber = mSequenceNumber
        lRet.mIsPoisoned = mIsPoisoned
        ' V3LinkID is copied through its own Clone, and only when it is set.
        If Not V3LinkID Is Nothing Then lRet.V3LinkID = Me.V3LinkID.Clone()
        Clone = lRet
    End Function

    Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
        ICloneable_Clone = Clone()
    End Function

    Public Function SequenceNumberToString() As String
        ' Prints "0x8" followed by seven hex digits, so sequence 1 gives "0x80000001". A value
        ' that needs more than seven hex digits prints longer.
        SequenceNumberToString = "0x8" & FormatString(Hex(mSequenceNumber), 7, "Right", "0")
    End Function
    ''' <summary>
    ''' Poisoning also raises the sequence number, so IsNewerThan ranks the poisoned copy above the
    ''' one it replaces.
    ''' </summary>
    Public Sub PoisonLsa()
        mIsPoisoned = True
        mSequenceNumber = mSequenceNumber + 1
    End Sub

    Public Enum eOspfLsaType
        emRouter = 1
        emNetwork = 2
        emSummary = 3
        emAsbrSummary = 4
        emExternal = 5
        emNssaExternal = 7
    End Enum

End Class
End Namespace
