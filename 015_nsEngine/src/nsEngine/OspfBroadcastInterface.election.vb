Imports Routing

Namespace nsEngine
Partial Friend Class OspfBroadcastInterface

#Region "Election"

    ''' <summary>
    ''' DR/BDR election (RFC 2328 section 9.4): the BDR is elected first, then the DR. When this
    ''' router becomes or stops being DR or BDR, the election runs once more with its new
    ''' declaration. The interface state follows the result, and on a change of DR or BDR every
    ''' neighbor in 2-Way or above is asked again whether to form an adjacency.
    ''' </summary>
    Private Sub CalculateBdrAndDR()

        SyncLock mElectionLockObject
            Try
                If (mDebug.DebugAll Or mDebug.Adjacencies Or mDebug.Events) _
                Then mOutputStream.OutputDebug(OspfDebugMessages.GetInterfaceElection(Name))

                Dim lSelf As String = IElectionCandidate_UniqueID.ToString_Renamed
                Dim lOldDR As String = mDesignatedRouter.ToString_Renamed
                Dim lOldBdr As String = mBackupDesignatedRouter.ToString_Renamed

                Elect()

                If ((mDesignatedRouter.ToString_Renamed = lSelf) <> (lOldDR = lSelf)) _
                    OrElse ((mBackupDesignatedRouter.ToString_Renamed = lSelf) <> (lOldBdr = lSelf)) Then
                    Elect()
                End If

                mCalculationsCount += 1

                If (mDebug.DebugAll Or mDebug.Adjacencies Or mDebug.Events) Then
                    mOutputStream.OutputDebug(OspfDebugMessages.GetElectBdr(mBackupDesignatedRouter.ToString_Renamed))
                    mOutputStream.OutputDebug(OspfDebugMessages.GetElectDR(mDesignatedRouter.ToString_Renamed))
                    mOutputStream.OutputDebug(OspfDebugMessages.GetElectionResults(mDesignatedRouter.ToString_Renamed, mBackupDesignatedRouter.ToString_Renamed))
                End If

                If (mDesignatedRouter.ToString_Renamed = lSelf) Then
                    State = eOspfInterfaceState.Dr
                ElseIf (mBackupDesignatedRouter.ToString_Renamed = lSelf) Then
                    State = eOspfInterfaceState.emBackup
                Else
                    State = eOspfInterfaceState.emDROther
                End If

                Dim lDRChanged As Boolean = (mDesignatedRouter.ToString_Renamed <> lOldDR)
                If lDRChanged OrElse (mBackupDesignatedRouter.ToString_Renamed <> lOldBdr) Then
                    Dim I As Integer
                    For I = 0 To Neighbors.Count - 1
                        Dim lNeighbor As OspfNeighbor = DirectCast(Neighbors.Item(I), OspfNeighbor)
                        If lNeighbor.State >= OspfNeighbor.eOspfNeighborState.em2Way Then lNeighbor.AdjacencyOk()
                    Next
                End If

                If lDRChanged AndAlso (mCallback Is Nothing = False) Then mCallback.DRChanged(Me, lOldDR)

            Catch ex As Exception
                NetSimLogError("OspfBroadcastInterface::CalculateBdrAndDR()", ex.ToString)
            End Try
        End SyncLock

    End Sub

    Private Sub Elect()
        Dim lCandidates As Collection = GetCandidateList()
        Dim lBdr As IIPAddress = ElectBdr(lCandidates)
        Dim lDR As IIPAddress = ElectDR(lCandidates, lBdr)
        mBackupDesignatedRouter = New IPv4Address(lBdr.ToString_Renamed)
        mDesignatedRouter = New IPv4Address(lDR.ToString_Renamed)
    End Sub

    ''' <summary>
    ''' This router declares itself DR or BDR when the field it sends in its hellos holds its own
    ''' unique ID (interface address for version 2, router ID for version 3).
    ''' </summary>
    Private Function HasDeclaredSelfDR() As Boolean Implements IElectionCandidate.HasDeclaredSelfDR
        Return mDesignatedRouter.ToString_Renamed = IElectionCandidate_UniqueID.ToString_Renamed
    End Function

    Private Function HasDeclaredSelfBdr() As Boolean Implements IElectionCandidate.HasDeclaredSelfBdr
        Return mBackupDesignatedRouter.ToString_Renamed = IElectionCandidate_UniqueID.ToString_Renamed
    End Function

#End Region

#Region "Packets and display"

    ''' <summary>
    ''' Same checks as on a point-to-point interface: area, authentication, own router ID. A packet
    ''' that passes them goes to the hello, database description, request or update handling of
    ''' the neighbor that sent it.
    ''' </summary>
    Private Sub IOspfInterface_ProcessPacket(ByVal pPacket As IOspfPacket) Implements IOspfInterface.ProcessPacket

        If State = eOspfInterfaceState.emDown Then Exit Sub

        If pPacket.OspfHeader.AreaID <> AreaID Then
            If mDebug.DebugAll Or mDebug.Events Then
                mOutputStream.OutputDebug(OspfDebugMessages.GetReceivedAreaMismatch(pPacket.OspfHeader.RouterID, Name, pPacket.OspfHeader.AreaID, CInt(AreaID)))
            End If
            If mLastAreaMismatchMsg = 0 OrElse Krang_Time > mLastAreaMismatchMsg + 60 Then
                If pPacket.OspfHeader.Version = 3 Then
                    mOutputStream.OutputWarning(OspfDebugMessages.GetReceivedAreaMismatchV3(pPacket.IPSourceAddress, Name, pPacket.OspfHeader.AreaID, CInt(AreaID)))
                End If
                mLastAreaMismatchMsg = Krang_Time
            End If

        ElseIf Not Authentication.IsAuthenticated(pPacket.OspfHeader.Authentication) Then
            If mDebug.DebugAll Or mDebug.Events Then mOutputStream.OutputDebug(OspfDebugMessages.GetAuthenticationMismatch(pPacket.OspfHeader.RouterID, Name, pPacket.OspfHeader.Authentication.AuthType, Authentication.AuthType))

        ElseIf RouterID.ToString_Renamed = pPacket.OspfHeader.RouterID.ToString_Renamed Then
            If pPacket.PacketType = 1 Then
                If mLastDupeMsg = 0 OrElse Krang_Time > mLastDupeMsg + 60 Then
                    mOutputStream.OutputWarning(OspfDebugMessages.GetReceivedDuplicateRouterID(pPacket.IPSourceAddress, pPacket.OspfHeader.RouterID, Name))
                    mLastDupeMsg = Krang_Time
                End If
            End If

        Else
            Select Case pPacket.PacketType
                Case 1
                    ProcessHelloPacket(CType(pPacket, OspfHello), GetNeighbor(pPacket.OspfHeader.RouterID, pPacket.IPSourceAddress))
                Case 2
                    ProcessDbdPacket(CType(pPacket, OspfDBDescriptor), GetNeighbor(pPacket.OspfHeader.RouterID, pPacket.IPSourceAddress))
                Case 3
                    ProcessLSRequestPacket(CType(pPacket, OspfLSRequest), GetNeighbor(pPacket.OspfHeader.RouterID, pPacket.IPSourceAddress))
                Case 4
                    ProcessLSUpdatePacket(CType(pPacket, OspfLSUpdate), GetNeighbor(pPacket.OspfHeader.RouterID, pPacket.IPSourceAddress))
                Case Else
                    Err.Raise(5, "Parameter pOspfPacket not recognized.")
            End Select
        End If

    End Sub

    Private Function IOspfInterface_ShowInterface(ByVal pProcessID As Double, Optional ByVal pIndention As String = "", Optional ByVal pBrief As Boolean = False) As String Implements IOspfInterface.ShowInterface
        Dim lDetail As String
        Dim lAdjacentNeighbors As UnorderedList = GetAdjacentNeighbors()
        Dim lIndex As Integer

        If pBrief = False Then
            lDetail = Name & " is up, line protocol is up" & vbNewLine
            If Version = OspfProtocol.eOspfVersion.Version3 Then
                lDetail = lDetail & "  Link Local Address " & LinkLocal & ", Interface ID " & CStr(InterfaceID) & vbNewLine
                lDetail = lDetail & "  Area " & CStr(AreaID) & ", Process " & CStr(pProcessID) & ", Instance ID 0, Router ID " & RouterID.ToString_Renamed & vbNewLine
                lDetail = lDetail & "  Network Type BROADCAST, Cost: " & CStr(Cost) & vbNewLine
            Else
                lDetail = lDetail & "  Internet Address " & Address.ToString_Renamed & "/" & CStr(Mask.Slash) & ", Area " & CStr(AreaID) & vbNewLine
                lDetail = lDetail & "  Process ID " & CStr(pProcessID) & ", Router ID " & RouterID.ToString_Renamed & ", Network Type BROADCAST, Cost: " & CStr(Cost) & vbNewLine
            End If

            If IsAreaMaskConfigured Then lDetail = lDetail & "  Enabled by interface config" & vbNewLine

            lDetail = lDetail & "  Transmit Delay is 1 sec, State " & StateToString(False) & ", Priority " & CStr(RouterPriority) & vbNewLine
            If mDesignatedRouter.ToString_Renamed <> "0.0.0.0" Then
                lDetail = lDetail & "  Designated Router (ID) " & ElectedRouterID(mDesignatedRouter) & ", Interface address " & mDesignatedRouter.ToString_Renamed & vbNewLine
            Else
                lDetail = lDetail & "  No designated router on this network" & vbNewLine
            End If
            If mBackupDesignatedRouter.ToString_Renamed <> "0.0.0.0" Then
                lDetail = lDetail & "  Backup Designated router (ID) " & ElectedRouterID(mBackupDesignatedRouter) & ", Interface address " & mBackupDesignatedRouter.ToString_Renamed & vbNewLine
            Else
                lDetail = lDetail & "  No backup designated router on this network" & vbNewLine
            End If
            lDetail = lDetail & "  Timer intervals configured, Hello " & CStr(HelloInterval) & ", Dead " & CStr(RouterDeadInterval) & ", Wait " & CStr(RouterDeadInterval) & ", Retransmit 5" & vbNewLine
            lDetail = lDetail & "    oob-resync timeout 40" & vbNewLine
            If IsPassive Then
                lDetail = lDetail & "    No Hellos (Passive interface)" & vbNewLine
            Else
                lDetail = lDetail & "    Hello due in " & System.TimeSpan.FromSeconds(Math.Max(mNextHelloDue - Krang_Time, 0)).ToString("hh\:mm\:ss") & vbNewLine
            End If
            lDetail = lDetail & "  Supports Link-local Signaling (LLS)" & vbNewLine
            lDetail = lDetail & "  Index 1/1, flood queue length 0" & vbNewLine
            lDetail = lDetail & "  Next 0x0(0)/0x0(0)" & vbNewLine
            lDetail = lDetail & "  Last flood scan length is 0, maximum is 0" & vbNewLine
            lDetail = lDetail & "  Last flood scan time is 0 msec, maximum is 0 msec" & vbNewLine
            lDetail = lDetail & "  Neighbor Count is " & CStr(Neighbors.Count) & ", Adjacent neighbor count is " & CStr(lAdjacentNeighbors.Count) & vbNewLine
            For lIndex = 0 To lAdjacentNeighbors.Count - 1
                Dim lNeighbor As OspfNeighbor = CType(lAdjacentNeighbors.Item(lIndex), OspfNeighbor)
                Dim lRole As String = String.Empty
                If lNeighbor.NeighborIPAddress.ToString_Renamed = mDesignatedRouter.ToString_Renamed OrElse lNeighbor.NeighborID.ToString_Renamed = mDesignatedRouter.ToString_Renamed Then
                    lRole = "  (Designated Router)"
                ElseIf lNeighbor.NeighborIPAddress.ToString_Renamed = mBackupDesignatedRouter.ToString_Renamed OrElse lNeighbor.NeighborID.ToString_Renamed = mBackupDesignatedRouter.ToString_Renamed Then
                    lRole = "  (Backup Designated Router)"
                End If
                lDetail = lDetail & "    Adjacent with neighbor " & lNeighbor.NeighborID.ToString_Renamed & lRole & vbNewLine
            Next lIndex
            lDetail = lDetail & "  Suppress hello for 0 neighbor(s)" & vbNewLine
            lDetail = lDetail & Authentication.ShowInterfaceToString("  ")
        Else
            If Address.ToString().Contains(":") Then
                lDetail = pIndention & CommonString.FormatString(CommonString.InterfaceNameToShort(Name), 13, "Left", " ") & CommonString.FormatString(CStr(pProcessID), 6, "Left", " ") & CommonString.FormatString(CStr(AreaID), 16, "Left", " ") & CommonString.FormatString(CStr(InterfaceID), 11, "Left", " ") & CommonString.FormatString(CStr(Cost), 6, "Left", " ") & CommonString.FormatString(StateToString(True), 6, "Left", " ") & CStr(NeighborCount) & "/" & CStr(lAdjacentNeighbors.Count) & vbNewLine
            Else
                lDetail = pIndention & CommonString.FormatString(CommonString.InterfaceNameToShort(Name), 13, "Left", " ") & CommonString.FormatString(CStr(pProcessID), 6, "Left", " ") & CommonString.FormatString(CStr(AreaID), 16, "Left", " ") & CommonString.FormatString(Address.ToString_Renamed & "/" & CStr(Mask.Slash), 19, "Left", " ") & CommonString.FormatString(CStr(Cost), 6, "Left", " ") & CommonString.FormatString(StateToString(True), 6, "Left", " ") & CStr(NeighborCount) & "/" & CStr(lAdjacentNeighbors.Count) & vbNewLine
            End If
        End If

        Return lDetail
    End Function

    ''' <summary>
    ''' The router ID of the DR or BDR named by its unique ID: this router's own, or the matching
    ''' neighbor's.
    ''' </summary>
    Private Function ElectedRouterID(ByVal pUniqueID As IPv4Address) As String
        If pUniqueID.ToString_Renamed = IElectionCandidate_UniqueID.ToString_Renamed Then Return RouterID.ToString_Renamed
        Dim I As Integer
        For I = 0 To Neighbors.Count - 1
            Dim lNeighbor As OspfNeighbor = DirectCast(Neighbors.Item(I), OspfNeighbor)
            If lNeighbor.NeighborIPAddress.ToString_Renamed = pUniqueID.ToString_Renamed OrElse lNeighbor.NeighborID.ToString_Renamed = pUniqueID.ToString_Renamed Then
                Return lNeighbor.NeighborID.ToString_Renamed
            End If
        Next
        Return pUniqueID.ToString_Renamed
    End Function

#End Region

End Class
End Namespace
