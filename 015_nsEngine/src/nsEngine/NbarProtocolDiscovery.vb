Namespace nsEngine
    Partial Friend Class NbarProtocolDiscovery
        Private Structure DiscoveryDetectedAppData
            Dim mProtocolName As String
            Dim mAvgRateInKbps As Integer
            Dim mAvgRateInPercent As Integer
            Dim mPeakRateInKbps As Integer
            Dim mPeakRateInPercent As Integer
            Dim mTotalBytes As Integer
        End Structure

        ''' <summary>
        ''' Only used while discovery is enabled; every member that touches it checks isEnabled
        ''' first.
        ''' </summary>
        Private mDiscoveredTraffic As InterfaceTraffic

        Private mDiscoveryEnabled As Boolean
        ''' <summary>
        ''' The UnixTimeStamp value at which discovery was enabled; GetDiscoveryUpTime measures from
        ''' it.
        ''' </summary>
        Private mEnabledTime As Double

        Private Sub Class_Initialize_Renamed()
            '********************************************************************
            ' Purpose: Initializes this instance.
            '
            ' Inputs: 
            '   none
            ' Outputs:
            '   none
            '********************************************************************
            mDiscoveryEnabled = False
        End Sub

        Public Sub New()
            MyBase.New()
            Class_Initialize_Renamed()
        End Sub

        Public ReadOnly Property EnabledTime() As Double
            Get
                EnabledTime = mEnabledTime
            End Get
        End Property

        ''' <summary>
        ''' Does nothing while discovery is disabled. The stats are cleared before the tracked types
        ''' are set again, so the fresh stats follow the current discovery list.
        ''' </summary>
        Public Sub ClearDiscoverdStats()
            '********************************************************************
            ' Purpose: Clears the discovered traffic stats
            '
            ' Inputs: 
            '   none
            ' Outputs:
            '   none
            '********************************************************************
            If Me.isEnabled Then
                mDiscoveredTraffic.ClearStats()

                mDiscoveredTraffic.SetTrafficTypesToTrack(Me.GetDiscoveryTrafficToTrack)
            End If
        End Sub

        ''' <summary>
        ''' When discovery is disabled the return value is never assigned, so the Double default of
        ''' 0 is returned.
        ''' </summary>
        Public Function GetDiscoveryUpTime() As Double
            '********************************************************************
            ' Purpose: Returns how long discovery has been enabled. 0 indicates
            '   not enabled.
            '
            ' Inputs: 
            '   none
            ' Outputs:
            '   none
            '********************************************************************
            If Me.isEnabled Then
                GetDiscoveryUpTime = UnixTimeStamp - mEnabledTime
            End If
        End Function

        Public Function isEnabled() As Boolean
            '********************************************************************
            ' Purpose: Indicates if discovery is active
            '
            ' Inputs: 
            '   none
            ' Outputs:
            '   returns true if active, else false
            '********************************************************************
            isEnabled = mDiscoveryEnabled
        End Function

        ''' <summary>
        ''' Sorting acts on a new list, so the order of StatsCollection is left unchanged. The order
        ''' comes from the default comparer of TrafficStats.
        ''' </summary>
        Private Function GetSortedDiscoveredStats() As List(Of TrafficStats)
            '********************************************************************
            ' Purpose: Returns a sorted clone of the traffic stats
            '
            ' Inputs: 
            '   none
            ' Outputs:
            '   Returns list of sorted statistics
            '********************************************************************
            Dim theResult As New List(Of TrafficStats)
            Dim theCopy As TrafficStats
            For Each aStat As TrafficStats In mDiscoveredTraffic.StatsCollection
                theCopy = aStat.Clone
                theResult.Add(theCopy)
            Next aStat
            theResult.Sort()
            GetSortedDiscoveredStats = theResult
        End Function

        ''' <summary>
        ''' Packets that arrive while discovery is disabled are dropped, and nothing about them is
        ''' kept.
        ''' </summary>
        Public Sub UpdateTrafficDiscovered(ByRef thePacket As PacketTraffic)
            '********************************************************************
            ' Purpose: This updates the traffic dicovered when enabled.
            '
            ' Inputs: thePacket is the packet data with various properties; this is 
            '  owned by and used by the calling program, so nothing is enqued or
            '  dequed.
            ' Outputs:
            '   none
            '********************************************************************
            If isEnabled Then

                ' store in our intermediate data store
                mDiscoveredTraffic.UpdateTotalTrafficReceived(thePacket)

            End If
        End Sub

        ''' <summary>
        ''' Always emits the command whatever the state; ShowRun decides whether it appears.
        ''' </summary>
        Function RunningConfig(Optional ByVal pindentation As String = "") As String
            Dim LocalRunningConfig As String

            LocalRunningConfig = pindentation & "ip nbar protocol-discovery" & vbNewLine

            RunningConfig = LocalRunningConfig
        End Function

        Function ShowRun(Optional ByVal pindentation As String = "") As String
            Dim tmpShowRun As String

            If Me.isEnabled Then
                ' Indentation is added here, not passed to RunningConfig. The result is the
                ' indentation, the command and two line breaks.
                tmpShowRun = pindentation & RunningConfig() & vbNewLine
            Else
                tmpShowRun = ""
            End If

            Return tmpShowRun

        End Function
    End Class
End Namespace
