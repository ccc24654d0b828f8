' Holds shared constants, a pair of mouse-position flags and single shared dialog instances used
' across the designer. GetPathId turns a name such as "path12" into its number. The two Show
' methods walk a topology's routers and pop up one message box per serial or BRI interface with
' its DCE or ISDN settings.
Imports System.Windows
Imports Selnero.NetworkDesigner.TopologyManagement
Imports Selnero.NetworkDesigner.Devices
Imports Selnero.NetworkDesigner.Interfaces

Namespace NetworkDesigner.Miscellaneous
    Public Class GlobalVariables

#Region "Constants"

        ''' <summary>
        ''' Sentinel value -1, the same number the interface classes use for an absent rack, slot or
        ''' port.
        ''' </summary>
        Public Const noValue As Integer = -1
        Public Const forwardSlash As String = "/"
        Public Const comma As String = ","

#Region "Keywords"
        Public Const keyword_None As String = "<none>"
        Public Const keyword_IPPhoneModel As String = "7961"
        Public Const keyword_IPPhoneSeries As String = "IP Phone"
#End Region

        Public Const maximumNumberOfNodes As Integer = 8
        Public Const maximumNumberOfDestinations As Integer = 7

#End Region

#Region "Variables"
        Public Shared mouseIsOverAnObjectOnTheNetmap As Boolean = False
        Public Shared mouseIsInsideTopologyArea As Boolean = False
#Region "Shared"
        ''' <summary>
        ''' Shared fields, so each dialog is created once when the class is first used and the same
        ''' instance is reused afterwards.
        ''' </summary>
        Public Shared NewConnectionsDialog As New NewConnections
        Public Shared ExistingConnectionsDialog As New ExistingConnections
        Public Shared FrameRelayConnectionsDialog As New FrameRelayConnectionDialog
#End Region


#End Region
        Public Shared Function GetPathId(ByVal _PathName As String) As Integer
            ' InStr is 1-based, so this is 4, which as a 0-based start index skips the four
            ' characters of "path".
            Dim indexOfLastLetter As Integer = InStr("path", "h")
            ' Example: "path12" gives Substring(4, 2) = "12" and returns 12. A name shorter than
            ' four characters makes Substring throw, and a non-numeric remainder makes CInt throw.
            Return CInt(_PathName.Substring(indexOfLastLetter, _PathName.Length - indexOfLastLetter))
        End Function

        Public Shared Sub ShowDCESettings(ByVal _SampleTopology As Topology)
            ' Only direct children that are Router instances are checked, and within them only
            ' direct children that are SerialInterface; each one opens its own modal message box.
            For Each item In _SampleTopology.Children
                Dim RouterDevice As Selnero.NetworkDesigner.Devices.Router = TryCast(item, Selnero.NetworkDesigner.Devices.Router)
                If Not RouterDevice Is Nothing Then
                    For Each [Interface] In RouterDevice.Children
                        Dim SerialInt As SerialInterface = TryCast([Interface], SerialInterface)
                        If Not SerialInt Is Nothing Then
                            With SerialInt
                                MessageBox.Show("RouterID: " & RouterDevice.ID & vbCrLf & "Interface: " & .Caption & vbCrLf & "DCE: " & .DCE)
                            End With
                        End If
                    Next
                End If
            Next
        End Sub
        Public Shared Sub ShowISDNSettings(ByVal _SampleTopology As Topology)
            For Each item In _SampleTopology.Children
                Dim RouterDevice As Selnero.NetworkDesigner.Devices.Router = TryCast(item, Selnero.NetworkDesigner.Devices.Router)
                If Not RouterDevice Is Nothing Then
                    For Each [Interface] In RouterDevice.Children
                        Dim BriInt As BriInterface = TryCast([Interface], BriInterface)
                        If Not BriInt Is Nothing Then
                            With BriInt
                                ' Lists the router ID and the four ISDN strings of each BRI
                                ' interface, one message box per interface.
                                MessageBox.Show("RouterID: " & RouterDevice.ID & vbCrLf & "IsdnSwitchType: " & .IsdnSwitchType & vbCrLf & _
                                                "DialerString: " & .DialerString & vbCrLf & "SpidOne: " & .SpidOne & vbCrLf & "SpidTwo: " & .SpidTwo & vbCrLf)
                            End With
                        End If
                    Next
                End If
            Next
        End Sub
    End Class

End Namespace
