#Region " Imports "

Imports System.Text
#End Region

Namespace Nhrp
#Region " NhrpFormatter "

    Public Module NhrpFormatter

#Region " Display Methods "

        ''' <summary>
        ''' Renders the NHRP peer as a String
        ''' </summary>
        ''' <param name="peer"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function FormatRow(ByVal peer As IEntryTimer, Optional ByVal Total As Integer = 1, Optional ByVal AppendStr As Boolean = False) As String

            Dim mySB As New StringBuilder
            If AppendStr Then
                mySB.AppendFormat(" {0,5} {1,-15} {2,15} {3,5} {4,8} {5,5}", "", "", peer.TunnelAddress.ToString, FormatState(peer), FormatUpDownTime(peer), FormatAttributes(peer)).AppendLine()
            Else
                mySB.AppendFormat(" {0,5} {1,-15} {2,15} {3,5} {4,8} {5,5}", Total, FormatNbmaAddress(peer), peer.TunnelAddress.ToString, FormatState(peer), FormatUpDownTime(peer), FormatAttributes(peer)).AppendLine()
            End If
            Return mySB.ToString
        End Function

        Public Function FormatState(ByVal peer As IEntryTimer) As String

            Select Case peer.State

                Case EntryState.Down
                    Return "DOWN"
                Case EntryState.NHRP
                    Return "NHRP"
                Case EntryState.IKE
                    Return "IKE"
                Case EntryState.Interfacestate
                    Return "INTF"
                Case Else
                    Return "UP"
            End Select

        End Function

        Public Function FormatUpDownTime(ByVal peer As IEntryTimer) As String

            If (peer.DownUpTime = TimeSpan.Zero) Then
                Return "never"
            End If

            Return peer.DownUpTime.ToString("hh\:mm\:ss")

        End Function

        Public Function FormatAttributes(ByVal peer As IEntryTimer) As String

            Dim mySB As New StringBuilder
            ' Order is significant for nhc output!
            If peer.Attributes.Contains(PeerFlag.Incomplete) Then
                mySB.Append("I")
            End If
            If peer.Attributes.Contains(PeerFlag.Invalid) Then
                mySB.Append("X")
            End If
            If peer.Attributes.Contains(PeerFlag.Dynamic) Then
                mySB.Append("D")
            End If
            If peer.Attributes.Contains(PeerFlag.Static) Then
                mySB.Append("S")
            End If

            If peer.Attributes.Contains(PeerFlag.NAT) Then
                mySB.Append("N")
            End If

            If peer.Attributes.Contains(PeerFlag.Local) Then
                mySB.Append("L")
            End If
            Return mySB.ToString
        End Function

        Public Function FormatNbmaAddress(ByVal peer As IEntryTimer) As String

            If (peer.NBMAAddress.ToString = "0.0.0.0") Then
                Return "UNKNOWN"
            Else
                Return peer.NBMAAddress.ToString
            End If

        End Function

#End Region

    End Module

#End Region

End Namespace
