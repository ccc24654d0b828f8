' EigrpRouteLink holds the state of one path to an EIGRP destination: the next hop and interface,
' the metric inputs, the advertised and feasible distances, the query and reply flags, and the
' data kept for external routes. The constructor resets every backing field, and Clone copies all
' of them through the property setters. Several setters skip negative values and keep the old one.
' QuerySent also clears ReplyReceived. The two GetShowEigrpTopology methods turn the stored values
' into lines of topology output, choosing a layout from marker words kept in the address fields.
Namespace nsEngine

    ''' <summary>
    ''' Represents a path to an EIGRP destination through a neighbor.
    ''' </summary>
    Friend Class EigrpRouteLink

        ''' <summary>
        ''' Holds either a real next-hop address or a marker word ("Connected", "Redistributed").
        ''' The display methods test for these markers to pick a layout, so changing the spelling
        ''' changes the output.
        ''' </summary>
        Private mViaAddress As String
        Private mViaInterface As String
        Private mHopCount As Integer
        Private mDelay As Integer
        Private mBandwidth As Integer
        ''' <summary>
        ''' The reported values have no range check, unlike Bandwidth and Delay. Anything written
        ''' here, including negatives, is stored as is.
        ''' </summary>
        Private mReportedBandwidth As Integer
        Private mReportedDelay As Integer
        Private mAdvertisedDistance As Integer
        Private mFeasibleDistance As Integer
        ''' <summary>
        ''' Together these two flags mean "query outstanding" while QuerySent is True and
        ''' ReplyReceived is False. The topology output marks that state with "r, ".
        ''' </summary>
        Private mQuerySent As Boolean
        Private mReplyReceived As Boolean
        Private mIsSia As Boolean
        Private mIsExternal As Boolean
        Private mOriginatingRouter As String
        Private mOriginatingAS As Integer
        Private mExternalProtocol As String
        Private mExternalMetric As Integer

        ''' <summary>
        ''' Puts strings to "" and numbers and flags to their zero values, so the display methods
        ''' never meet Nothing in these fields. LearnedFromAddress and Tag are auto-properties and
        ''' are not touched here. mIsSia keeps its default False.
        ''' </summary>
        Private Sub Class_Initialize_Renamed()
            Try
                mViaAddress = ""
                mViaInterface = ""
                mHopCount = 0
                mDelay = 0
                mBandwidth = 0
                mAdvertisedDistance = 0
                mFeasibleDistance = 0
                mQuerySent = False
                mReplyReceived = False
                mReportedBandwidth = 0
                mReportedDelay = 0
                mIsExternal = False
                mOriginatingAS = 0
                mOriginatingRouter = ""
                mExternalMetric = 0
                mExternalProtocol = ""
            Catch ex As Exception
                Common.NetSimLogError("EigrpRouteLink::Class_Initialize(...)", ex.ToString())
            End Try
        End Sub

        ''' <summary>
        ''' Resets every backing field before any property is set, so a new link starts as an empty
        ''' path with zero metrics.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Class_Initialize_Renamed()
        End Sub

        Public Property LearnedFromAddress As String

        Public Property NextHopAddress() As String
            Get
                Return mViaAddress
            End Get
            Set(ByVal Value As String)
                mViaAddress = Value
            End Set
        End Property

        Public Property ViaInterface() As String
            Get
                Return mViaInterface
            End Get
            Set(ByVal Value As String)
                mViaInterface = Value
            End Set
        End Property

        Public Property HopCount() As Integer
            Get
                Return mHopCount
            End Get
            Set(ByVal Value As Integer)
                ' Negative input is ignored without an error, so the previous value stays. For
                ' example, HopCount = 3 followed by HopCount = -1 leaves 3. Delay, Bandwidth,
                ' AdvertisedDistance and FeasibleDistance follow the same rule.
                If Value >= 0 Then
                    mHopCount = Value
                End If
            End Set
        End Property

        Public Property Delay() As Integer
            Get
                Return mDelay
            End Get
            Set(ByVal Value As Integer)
                If Value >= 0 Then
                    mDelay = Value
                End If
            End Set
        End Property

        Public Property Tag As Integer

        Public Property Bandwidth() As Integer
            Get
                Return mBandwidth
            End Get
            Set(ByVal Value As Integer)
                If Value >= 0 Then
                    mBandwidth = Value
                End If
            End Set
        End Property

        Public Property AdvertisedDistance() As Integer
            Get
                Return mAdvertisedDistance
            End Get
            Set(ByVal Value As Integer)
                If Value >= 0 Then
                    mAdvertisedDistance = Value
                End If
            End Set
        End Property

        Public Property FeasibleDistance() As Integer
            Get
                Return mFeasibleDistance
            End Get
            Set(ByVal Value As Integer)
                If Value >= 0 Then
                    mFeasibleDistance = Value
                End If
            End Set
        End Property

        Public Property QuerySent() As Boolean
            Get
                Return mQuerySent
            End Get
            Set(ByVal Value As Boolean)
                mQuerySent = Value
                ' Starting a new query always discards any earlier reply, so the path counts as
                ' waiting until ReplyReceived is set True again.
                If Value Then
                    mReplyReceived = False
                End If
            End Set
        End Property

        Public Property ReplyReceived() As Boolean
            Get
                Return mReplyReceived
            End Get
            Set(ByVal Value As Boolean)
                mReplyReceived = Value
            End Set
        End Property

        Public Property SiaStatus() As Boolean
            Get
                Return mIsSia
            End Get
            Set(ByVal Value As Boolean)
                mIsSia = Value
            End Set
        End Property

        Public Property ReportedBandwidth() As Integer
            Get
                Return mReportedBandwidth
            End Get
            Set(ByVal Value As Integer)
                mReportedBandwidth = Value
            End Set
        End Property

        Public Property ReportedDelay() As Integer
            Get
                Return mReportedDelay
            End Get
            Set(ByVal Value As Integer)
                mReportedDelay = Value
            End Set
        End Property

        Public Property IsExternal() As Boolean
            Get
                Return mIsExternal
            End Get
            Set(ByVal Value As Boolean)
                mIsExternal = Value
            End Set
        End Property

        Public Property OriginatingRouter() As String
            Get
                Return mOriginatingRouter
            End Get
            Set(ByVal Value As String)
                mOriginatingRouter = Value
            End Set
        End Property

        Public Property OriginatingAS() As Integer
            Get
                Return mOriginatingAS
            End Get
            Set(ByVal Value As Integer)
                mOriginatingAS = Value
            End Set
        End Property

        Public Property ExternalMetric() As Integer
            Get
                Return mExternalMetric
            End Get
            Set(ByVal Value As Integer)
                mExternalMetric = Value
            End Set
        End Property

        Public Property ExternalProtocol() As String
            Get
                Return mExternalProtocol
            End Get
            Set(ByVal Value As String)
                mExternalProtocol = Value
            End Set
        End Property

        ''' <summary>
        ''' Copies field by field through the public setters, including the auto-properties. Every
        ''' value stored through a setter passes its check again, so the copy matches the original.
        ''' </summary>
        Public Function Clone() As EigrpRouteLink
            Dim newLink As New EigrpRouteLink()
            newLink.AdvertisedDistance = AdvertisedDistance
            newLink.Bandwidth = Bandwidth
            newLink.Delay = Delay
            newLink.FeasibleDistance = FeasibleDistance
            newLink.HopCount = HopCount
            newLink.NextHopAddress = NextHopAddress
            newLink.ViaInterface = ViaInterface
            ' QuerySent must be copied before ReplyReceived. Setting QuerySent to True clears the
            ' reply flag, so reversing these two lines would lose a copied True reply.
            newLink.QuerySent = QuerySent
            newLink.ReplyReceived = ReplyReceived
            newLink.SiaStatus = SiaStatus
            newLink.ReportedBandwidth = ReportedBandwidth
            newLink.ReportedDelay = ReportedDelay
            newLink.LearnedFromAddress = LearnedFromAddress
            newLink.Tag = Tag
            newLink.IsExternal = IsExternal
            newLink.OriginatingAS = OriginatingAS
            newLink.OriginatingRouter = OriginatingRouter
            newLink.ExternalMetric = ExternalMetric
            newLink.ExternalProtocol = ExternalProtocol
            Return newLink
        End Function

        ''' <summary>
        ''' Builds one summary line per path. The connected test is case-insensitive on both address
        ''' fields. "Summary" must match exactly in LearnedFromAddress. "Redistributed" must match
        ''' exactly in mViaAddress but not in LearnedFromAddress. If an exception is caught, the
        ''' text built so far is returned, which may be Nothing.
        ''' </summary>
        Public Function GetShowEigrpTopology(Optional ByVal pIndentation As String = "") As String
            Dim result As String = Nothing
            Try
                If LCase(NextHopAddress) = "connected" OrElse LCase(LearnedFromAddress) = "connected" Then
                    result = pIndentation & "via Connected, " & ViaInterface
                ElseIf LearnedFromAddress = "Summary" Then
                    result = pIndentation & "via Summary (" & FeasibleDistance & "/0), " & ViaInterface
                ElseIf mViaAddress = "Redistributed" OrElse LCase(LearnedFromAddress) = "redistributed" Then
                    result = pIndentation & "via Redistributed "
                    ' The distance pair is printed only while AdvertisedDistance is below this
                    ' threshold. At or above it, the parentheses are left out entirely.
                    If AdvertisedDistance < 2147483468 Then
                        result = result & "(" & FeasibleDistance & "/" & AdvertisedDistance & ")"
                    End If
                    If mQuerySent And Not mReplyReceived Then
                        result &= "r, "
                    End If
                Else
                    result = pIndentation & "via " & NextHopAddress & " "
                    If AdvertisedDistance < 2147483468 Then
                        result = result & "(" & FeasibleDistance & "/" & AdvertisedDistance & "), "
                    End If
                    If mQuerySent And Not mReplyReceived Then
                        result &= "r, "
                    End If
                    result &= ViaInterface
                End If
            Catch ex As Exception
                Common.NetSimLogError("EigrpRouteLink::GetShowEigrpTopology(...)", ex.ToString())
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Builds the multi-line detail block: a header, the composite metric and route kind, the
        ''' vector metric, and external data for external routes. On an exception it logs the error
        ''' and returns an empty string.
        ''' </summary>
        Public Function GetShowEigrpTopologyDetail(Optional ByVal pIndention As String = "") As String
            Dim result As String
            Try
                ' Unlike the summary line, this test compares mViaAddress with "Connected"
                ' case-sensitively. Only LearnedFromAddress is compared without regard to case.
                If mViaAddress = "Connected" OrElse LCase(LearnedFromAddress) = "connected" Then
                    result = pIndention & "0.0.0.0 (" & mViaInterface & "), from Connected, Send flag is 0x0" & vbCrLf
                ElseIf LearnedFromAddress = "Summary" Then
                    result = pIndention & "via Summary (" & FeasibleDistance & "/0), " & ViaInterface
                ElseIf mViaAddress = "Redistributed" OrElse LCase(LearnedFromAddress) = "redistributed" Then
                    result = pIndention & "0.0.0.0, from Redistributed, Send flag is 0x0" & vbCrLf
                Else
                    result = pIndention & mViaAddress & " (" & mViaInterface & "), from " & LearnedFromAddress & ", Send flag is 0x0" & vbCrLf
                End If

                result = result & pIndention & "    Composite metric is (" & mFeasibleDistance & "/" & mAdvertisedDistance & "), Route is "
                If mIsExternal Then
                    result &= "External" & vbCrLf
                Else
                    result &= "Internal" & vbCrLf
                End If
                result = result & pIndention & "    Vector metric:" & vbCrLf
                ' "/" on integers is floating-point division, and Fix truncates the result.
                ' Example: mBandwidth 6476 gives 10000000/6476 = 1544.1, then 1544.
                ' mReportedBandwidth 2560 gives 3906. The smaller value, 1544 Kbit, is printed.
                result = result & pIndention & "      Minimum bandwidth is " & Math.Min(Fix(10000000 / mBandwidth), Fix(10000000 / mReportedBandwidth)) & " Kbit" & vbCrLf
                ' Delay is stored in units of ten microseconds. A stored 2000 prints as 20000
                ' microseconds.
                result = result & pIndention & "      Total delay is " & mDelay * 10 & " microseconds" & vbCrLf
                ' Reliability, load and MTU are fixed text here, not read from any field.
                result = result & pIndention & "      Reliability is 255/255" & vbCrLf
                result = result & pIndention & "      Load is 1/255" & vbCrLf
                result = result & pIndention & "      Minimum MTU is 1514" & vbCrLf
                ' The hop-count line has no line break. The block ends there unless the external
                ' section follows, and that section starts with its own vbCrLf.
                result = result & pIndention & "      Hop count is " & mHopCount

                If mIsExternal Then
                    result = result & vbCrLf & pIndention & "    External data:" & vbCrLf
                    result = result & pIndention & "      Originating router is " & mOriginatingRouter
                    ' "(this system)" is added only when the via address is exactly
                    ' "Redistributed", meaning the route was brought in by this router.
                    If mViaAddress = "Redistributed" Then
                        result &= " (this system)"
                    End If
                    result = result & vbCrLf & pIndention & "      AS number of route is " & mOriginatingAS & vbCrLf
                    result = result & pIndention & "      External protocol is " & mExternalProtocol & ", external metric is " & mExternalMetric & vbCrLf
                    result = result & pIndention & "      Administrator tag is 0 (0x00000000)"
                End If

                Return result
            Catch ex As Exception
                Common.NetSimLogError("EigrpRouteLink::GetShowEigrpTopologyDetail()", ex.ToString())
            End Try
            Return String.Empty
        End Function

    End Class

End Namespace
