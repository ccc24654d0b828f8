' Renders EIGRP settings as named-mode configuration text (address-family, af-interface and
' topology blocks), plus the passive lines of a classic block. FormatProcessConfig is the entry
' point for one process: it writes the header, then appends FormatInterfaceConfig output for each
' interface, then the topology, network, metric and router-id lines. Most lines are written only
' when a value differs from the default the code checks against, so a process with all defaults
' yields just the skeleton. The one, two or three leading spaces mark the nesting level and are
' part of the output.
Namespace EigrpRouting
Module ConfigWriter
    ''' <summary>
    ''' Gets EIGRP Routing Config for interface
    ''' </summary>
    Function FormatInterfaceConfig(ByVal eigrpIntf As IEigrpInterface, ByVal eigrpAS As IEigrpProcess) As String
        ' Body lines are gathered first and the af-interface header is inserted afterwards, so an
        ' interface with nothing to say produces an empty string rather than an empty block.
        Dim mSB As New System.Text.StringBuilder
        ' The shutdown line is only ever emitted for the IPv6 family.
        If eigrpAS.AddressFamily = nsEngine.Common.ChecksumMode.IPv6 Then
            If Not eigrpIntf.IsEnabled Then mSB.AppendLine("   shutdown")
        End If
        For Each summaryAddress As String In eigrpIntf.Summaries
            mSB.AppendFormat("   summary-address {0}", summaryAddress).AppendLine()
        Next
        'authentication
        If Not String.IsNullOrEmpty(eigrpIntf.AuthenticationMode) Then mSB.AppendFormat("   authentication mode {0}", eigrpIntf.AuthenticationMode).AppendLine()
        If Not String.IsNullOrEmpty(eigrpIntf.KeychainName) Then mSB.AppendFormat("   authentication key-chain {0}", eigrpIntf.KeychainName).AppendLine()
        'timers
        If eigrpIntf.HelloInterval <> 5 Then mSB.AppendFormat("   hello-interval {0}", eigrpIntf.HelloInterval).AppendLine()

        If Not eigrpIntf.NextHopSelf Then mSB.AppendLine("   no next-hop-self")
        If Not eigrpIntf.SplitHorizon Then mSB.AppendLine("   no split-horizon")
        ' A passive line appears only when the interface differs from the process-wide default;
        ' with the default Enabled, FormatProcessConfig already writes passive-interface under
        ' af-interface default.
        If eigrpAS.PassiveInterfaceDefault = Api.PassiveDefault.Enabled AndAlso Not eigrpIntf.IsPassive Then
            mSB.AppendLine("   no passive-interface")
        ElseIf eigrpAS.PassiveInterfaceDefault = Api.PassiveDefault.Disabled AndAlso eigrpIntf.IsPassive Then
            mSB.AppendLine("   passive-interface")
        End If

        ' Example: an IPv4 interface with hello 5, next-hop-self and split-horizon on, and
        ' passiveness matching the default leaves mSB empty, so no header or exit lines are added
        ' and an empty string is returned.
        If mSB.Length > 0 Then
            If eigrpIntf.IsDefaultInterface Then
                'default interface
                mSB.Insert(0, "  af-interface default" & ControlChars.CrLf)
            Else
                ' The header is inserted with an explicit CrLf, while every other line uses
                ' AppendLine and so Environment.NewLine.
                mSB.Insert(0, "  af-interface " & eigrpIntf.InterfaceName & ControlChars.CrLf)
            End If

            mSB.AppendLine("  exit-af-interface")
            mSB.AppendLine("  !")
        End If

        Return mSB.ToString()
    End Function

    ''' <summary>
    ''' The passive-interface lines of a classic EIGRP block: "passive-interface default" and the
    ''' interfaces that differ from the process-wide default.
    ''' </summary>
    Function FormatPassiveLines(ByVal eigrpAS As IEigrpProcess) As String
        Dim mSB As New System.Text.StringBuilder
        ' Classic-block lines use a single-space indent, and interface names have all spaces
        ' removed before being written.
        If eigrpAS.PassiveInterfaceDefault = Api.PassiveDefault.Enabled Then mSB.Append(" passive-interface default" & vbCrLf)
        For Each eigrpIntf As IEigrpInterface In eigrpAS.Interfaces
            If eigrpAS.PassiveInterfaceDefault = Api.PassiveDefault.Enabled AndAlso Not eigrpIntf.IsPassive Then
                mSB.Append(" no passive-interface " & eigrpIntf.InterfaceName.Replace(" ", "") & vbCrLf)
            ElseIf eigrpAS.PassiveInterfaceDefault = Api.PassiveDefault.Disabled AndAlso eigrpIntf.IsPassive Then
                mSB.Append(" passive-interface " & eigrpIntf.InterfaceName.Replace(" ", "") & vbCrLf)
            End If
        Next
        Return mSB.ToString()
    End Function

    Function FormatNetworkEntry(ByVal pValue1 As String, ByVal pValue2 As String) As String
        If String.IsNullOrEmpty(pValue2) Then
            Return pValue1
        Else
            Return String.Format("{0} {1}", pValue1, pValue2)
        End If
    End Function

    Function GetAddressFamilyName(ByVal pAF As nsEngine.Common.ChecksumMode) As String
        ' Every value other than IPv4 maps to "ipv6".
        If pAF = nsEngine.Common.ChecksumMode.IPv4 Then
            Return "ipv4"
        Else
            Return "ipv6"
        End If
    End Function

    ''' <summary>
    ''' Gets EIGRP router Address Family config
    ''' </summary>
    ''' <param name="pRouter">Router</param>
    ''' <param name="pEigrpAS">EigrpAS</param>
    Function FormatProcessConfig(ByVal pRouter As nsEngine.[global].router_type, ByVal pEigrpAS As IEigrpProcess) As String
        Dim mSB As New System.Text.StringBuilder
        mSB.AppendFormat(" address-family {0} unicast autonomous-system {1}", GetAddressFamilyName(pEigrpAS.AddressFamily), pEigrpAS.AutonomousSystem).AppendLine()
        mSB.AppendLine("  !")

        ' With passive as the default, this block makes every interface passive, and the
        ' per-interface blocks then only add the exceptions.
        If pEigrpAS.PassiveInterfaceDefault = Api.PassiveDefault.Enabled Then
            mSB.AppendLine("  af-interface default")
            mSB.AppendLine("   passive-interface")
            mSB.AppendLine("  exit-af-interface")
            mSB.AppendLine("  !")
        End If

        For Each eigrpIntf As IEigrpInterface In pEigrpAS.Interfaces
            mSB.Append(FormatInterfaceConfig(eigrpIntf, pEigrpAS))
        Next eigrpIntf

        mSB.AppendLine("  topology base")
        ' Variance 1 and distances 90 internal and 170 external are treated as defaults and
        ' omitted; if either distance differs, both are written.
        If pEigrpAS.Variance <> 1 Then
            mSB.AppendFormat("   variance {0}", pEigrpAS.Variance).AppendLine()
        End If

        If pEigrpAS.InternalAD <> 90 OrElse pEigrpAS.ExternalAD <> 170 Then
            mSB.AppendFormat("   distance eigrp {0} {1}", pEigrpAS.InternalAD, pEigrpAS.ExternalAD).AppendLine()
        End If

        If pEigrpAS.AddressFamily = nsEngine.Common.ChecksumMode.IPv4 Then
            'ipv4
            If nsEngine.RouteRedistribution.IsRoutingProtocolRedistributing(pRouter, "D") Then
                Dim redistWithinConfig As String = nsEngine.cmds_show.Show_REdistribution_Commands(pRouter, "D")

                If Not String.IsNullOrEmpty(redistWithinConfig) Then
                    ' The text is split on any line-break form with empty entries dropped, and
                    ' each line gets two more leading spaces so it sits inside the topology block.
                    For Each lineWithin In redistWithinConfig.Split(New String() {vbLf, vbCr, vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                        If Not String.IsNullOrEmpty(lineWithin) Then
                            mSB.Append("  ").AppendLine(lineWithin)
                        End If
                    Next
                End If
            End If
        End If

        If pEigrpAS.AutoSummary Then mSB.AppendLine("   auto-summary")

        mSB.AppendLine("  exit-af-topology")

        For Each eigrpNetwork In pEigrpAS.Networks
            mSB.AppendFormat("  network {0}", FormatNetworkEntry(eigrpNetwork.Key, eigrpNetwork.Value)).AppendLine()
        Next eigrpNetwork

        With pEigrpAS.MetricParameters
            ' Weights are written when any K value differs from 1 0 1 0 0; the leading 0 in the
            ' output line is fixed.
            If .mK1 <> 1 Or pEigrpAS.MetricParameters.mK2 <> 0 Or pEigrpAS.MetricParameters.mK3 <> 1 Or pEigrpAS.MetricParameters.mK4 <> 0 Or pEigrpAS.MetricParameters.mK5 <> 0 Then
                mSB.AppendFormat("  metric weights 0 {0} {1} {2} {3} {4}", pEigrpAS.MetricParameters.mK1, pEigrpAS.MetricParameters.mK2, pEigrpAS.MetricParameters.mK3, pEigrpAS.MetricParameters.mK4, pEigrpAS.MetricParameters.mK5).AppendLine()
            End If
        End With

        ' A process with no configured router ID gets no router-id line.
        If pEigrpAS.RouterId IsNot Nothing Then
            mSB.AppendFormat("  eigrp router-id {0}", pEigrpAS.RouterId.ToString()).AppendLine()
        End If

        mSB.AppendFormat(" exit-address-family").AppendLine()

        Return mSB.ToString()
    End Function

End Module
End Namespace
