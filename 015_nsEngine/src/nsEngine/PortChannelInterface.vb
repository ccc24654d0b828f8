' Models one port-channel bundle: its number, its member ports and LACP ports in 1-based arrays
' with separate counters, its protocol and state strings, and a lazily created record of last
' bundle events. Age is recomputed on every read from the time the object was built.
' FormatDateTime turns a second count into day/hour/minute/second text, and PortChannelLastBundled
' reuses it. Setting PortChannelNumber also rewrites LogicalSlotPort, so the order of those two
' setters decides which value sticks.
Namespace nsEngine
Public Class PortChannelInterface
    Implements IPortChannelInterface
   
    Private mPortChannelNumber As Integer

    ''' <summary>
    ''' Captured once when the object is constructed; Age measures from here.
    ''' </summary>
    Private mDateTimeCreated As Date = Now()
    Private mAge As String
    Private mLogicalSlotPort As String
    Private mNumberOfPorts As Integer
    Private mHotStandByPort As String
    Private mPortState As String
    Private mProtocol As IPortChannelInterface.ePortChannelProtocol = IPortChannelInterface.ePortChannelProtocol.pagp
    Private mPortSecurity As Boolean = False



    ''' <summary>
    ''' Member ports live at indices 1..mNumberOfPorts; slot 0 is unused and the array is Nothing
    ''' until the first AddPort.
    ''' </summary>
    Private mPorts() As Integer
    Private mState As String
    Private mGroupCapabilities As String

    ''' <summary>
    ''' Same 1-based layout as mPorts, counted by mNumberOfLacpPorts.
    ''' </summary>
    Private mLacpPorts() As Integer
    Private mNumberOfLacpPorts As Integer
    Private mLacpMaster As Boolean
    Private mLastBundledInfo As PortChannelLastBundled

    Public ReadOnly Property Age As String Implements IPortChannelInterface.Age
        Get
            ' Recomputed on every read, so successive reads grow with the wall clock.
            CalculateAge()
            Return mAge
        End Get
    End Property


    ''' <summary>
    ''' Ignores an index already present, otherwise grows the array by one and appends; filled only
    ''' through this method, the pool stays free of duplicates.
    ''' </summary>
    Public Sub AddLacpPort(ByVal interfaceIndex As Integer)
        Dim loopindex As Integer
        For loopindex = 1 To mNumberOfLacpPorts Step 1
            If mLacpPorts(loopindex) = interfaceIndex Then
                Exit Sub
            End If
        Next
        mNumberOfLacpPorts = mNumberOfLacpPorts + 1
        ReDim Preserve mLacpPorts(mNumberOfLacpPorts)
        mLacpPorts(mNumberOfLacpPorts) = interfaceIndex
    End Sub

    Public Sub DeleteLacpPort(ByVal interfaceIndex As Integer)
        Dim loopindex As Integer
        Dim lPortIndexToDelete As Integer
        ' Keeps the last matching position; an absent index leaves it 0, so nothing changes.
        For loopindex = 1 To mNumberOfLacpPorts Step 1
            If mLacpPorts(loopindex) = interfaceIndex Then
                lPortIndexToDelete = loopindex
            End If
        Next
        If lPortIndexToDelete > 0 Then
            ' Shifts later entries left and shrinks by one: pool 4, 6, 8 minus 6 becomes 4, 8 with
            ' a count of 2.
            For loopindex = lPortIndexToDelete To mNumberOfLacpPorts - 1 Step 1
                mLacpPorts(loopindex) = mLacpPorts(loopindex + 1)
            Next
            mNumberOfLacpPorts = mNumberOfLacpPorts - 1
            ReDim Preserve mLacpPorts(mNumberOfLacpPorts)
        End If

    End Sub
    ''' <summary>
    ''' Same duplicate check and append as AddLacpPort, applied to mPorts and mNumberOfPorts;
    ''' DeletePort likewise mirrors DeleteLacpPort.
    ''' </summary>
    Public Sub AddPort(ByVal interfaceIndex As Integer) Implements IPortChannelInterface.AddPort
        Dim loopindex As Integer
        For loopindex = 1 To mNumberOfPorts Step 1
            If mPorts(loopindex) = interfaceIndex Then
                Exit Sub
            End If
        Next
        mNumberofPorts = mNumberofPorts + 1
        ReDim Preserve mPorts(mNumberOfPorts)
        mPorts(mNumberOfPorts) = interfaceIndex
    End Sub

    Public Sub DeletePort(ByVal interfaceIndex As Integer) Implements IPortChannelInterface.DeletePort
        Dim loopindex As Integer
        Dim lPortIndexToDelete As Integer
        For loopindex = 1 To mNumberOfPorts Step 1
            If mPorts(loopindex) = interfaceIndex Then
                lPortIndexToDelete = loopindex
            End If
        Next
        If lPortIndexToDelete > 0 Then
            For loopindex = lPortIndexToDelete To mNumberofPorts - 1 Step 1
                mPorts(loopindex) = mPorts(loopindex + 1)
            Next
            mNumberOfPorts = mNumberOfPorts - 1
            ReDim Preserve mPorts(mNumberOfPorts)
        End If

    End Sub

    Public Function CalculateAge() As String
        ' Whole seconds from creation to now, cached in mAge as well as returned.
        Dim numberOfSeconds As Long = DateDiff("s", mDateTimeCreated, Now)
        mAge = FormatDateTime(numberOfSeconds)
        CalculateAge = mAge
    End Function

    Public Function FormatDateTime(ByVal numberOfSeconds As Long) As String

        Dim hh As Long
        Dim mm As Long
        Dim ss As Long
        Dim dd As Long
        Dim ss1 As Long

        ss1 = numberOfSeconds
        ' Splits the seconds by integer division into days, hours, minutes and seconds: 90061
        ' gives 1, 1, 1, 1 and prints "1 d: 01h:01m:01s", while 3725 prints "01h:02m:05s".
        dd = ss1 \ 86400
        ss1 = ss1 - (dd * 86400)
        hh = ss1 \ 3600
        ss1 = ss1 - (hh * 3600)
        mm = ss1 \ 60
        ss1 = ss1 - (mm * 60)
        ss = ss1

        ' Days appear only from 86400 seconds up and hours only for non-negative input; minutes
        ' and seconds are always printed.
        FormatDateTime = IIf(numberOfSeconds >= 86400, dd & " d: ", vbNullString) & _
                        IIf(numberOfSeconds >= 0, Format$(hh, "0#") & "h:", vbNullString) & _
                        Format$(mm, "0#") & "m:" & Format$(ss, "0#") & "s"

    End Function

    Public Property GroupCapabilities As String Implements IPortChannelInterface.GroupCapabilities
        Get
            GroupCapabilities = mGroupCapabilities
        End Get
        Set(value As String)
            mGroupCapabilities = value
        End Set
    End Property

    Public Property HotStandByPort As String Implements IPortChannelInterface.HotStandByPort
        Get
            HotStandByPort = mHotStandByPort
        End Get
        Set(value As String)
            mHotStandByPort = value
        End Set
    End Property

    Public Property LacpMaster As Boolean Implements IPortChannelInterface.LacpMaster
        Get
            Return mLacpMaster
        End Get
        Set(value As Boolean)
            mLacpMaster = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the array replaces it as given; NumberOfLacpPorts is a separate setter and must not
    ''' exceed the array's upper bound, or the Add and Delete scans index past its end.
    ''' </summary>
    Public Property LacpPortPool As Integer() Implements IPortChannelInterface.LacpPortPool
        Get
            LacpPortPool = mLacpPorts
        End Get
        Set(value As Integer())
            mLacpPorts = value
        End Set
    End Property

    Public Property LastBundledInfo As PortChannelLastBundled Implements IPortChannelInterface.LastBundledInfo
        Get
            ' Created on first read, so the getter never returns Nothing; even after Nothing is
            ' assigned, the next read makes a fresh record.
            If mLastBundledInfo Is Nothing Then
                mLastBundledInfo = New PortChannelLastBundled
            End If
            Return mLastBundledInfo
        End Get
        Set(value As PortChannelLastBundled)
            mLastBundledInfo = value
        End Set
    End Property

    Public Property LogicalSlotPort As String Implements IPortChannelInterface.LogicalSlotPort
        Get
            LogicalSlotPort = mLogicalSlotPort
        End Get
        Set(value As String)
            mLogicalSlotPort = value
        End Set
    End Property

    ''' <summary>
    ''' Overrides the counter without touching mLacpPorts; after replacing the array, set this to
    ''' its last used index.
    ''' </summary>
    Public Property NumberOfLacpPorts As Integer Implements IPortChannelInterface.NumberOfLacpPorts
        Get
            Return mNumberOfLacpPorts
        End Get
        Set(value As Integer)
            mNumberOfLacpPorts = value
        End Set
    End Property

    ''' <summary>
    ''' Like NumberOfLacpPorts, this counter is independent of mPorts and must match the last used
    ''' index of any array set through Ports.
    ''' </summary>
    Public Property NumberofPorts As Integer Implements IPortChannelInterface.NumberofPorts
        Get
            NumberofPorts = mNumberOfPorts
        End Get
        Set(value As Integer)
            mNumberOfPorts = value
        End Set
    End Property

    Public Property PortChannelNumber As Integer Implements IPortChannelInterface.PortChannelNumber
        Get
            PortChannelNumber = mPortChannelNumber
        End Get
        Set(value As Integer)
            mPortChannelNumber = value
            ' Also rewrites LogicalSlotPort, e.g. 3 gives "2/3"; set LogicalSlotPort afterwards if
            ' a different value is wanted.
            mLogicalSlotPort = "2/" & mPortChannelNumber
        End Set
    End Property
    Public Property Ports As Integer() Implements IPortChannelInterface.Ports
        Get
            Ports = mPorts
        End Get
        Set(value As Integer())
            mPorts = value
        End Set
    End Property
    Public Property PortSecurity As Boolean Implements IPortChannelInterface.PortSecurity
        Get
            PortSecurity = mPortSecurity
        End Get
        Set(value As Boolean)
            mPortSecurity = value
        End Set
    End Property
    Public ReadOnly Property ProtocolString() As String Implements IPortChannelInterface.ProtocolString
        Get
            ' Since mProtocol starts as pagp a new object reports "PAgP"; any value other than
            ' lacp or pagp gives an empty string.
            If mProtocol = IPortChannelInterface.ePortChannelProtocol.lacp Then
                ProtocolString = "LACP"
            ElseIf mProtocol = IPortChannelInterface.ePortChannelProtocol.pagp Then
                ProtocolString = "PAgP"
            Else
                ProtocolString = ""
            End If
        End Get
    End Property
    Public Property State() As String Implements IPortChannelInterface.State
        Get
            State = mState
        End Get
        Set(value As String)
            mState = value
        End Set
    End Property

    Public Property Protocol() As IPortChannelInterface.ePortChannelProtocol Implements IPortChannelInterface.Protocol
        Get
            Protocol = mProtocol
        End Get
        Set(value As IPortChannelInterface.ePortChannelProtocol)
            mProtocol = value
        End Set
    End Property


End Class
End Namespace
