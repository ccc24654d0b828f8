Namespace nsEngine
Partial Public Class clsDocument

    ''' <summary>
    ''' One second of HSRP, VRRP and GLBP: neighbours gone silent are dropped
    ''' (Timeout_HSRP_Neighbors), then every interface with groups sends its hello and each of its
    ''' GLBP groups the GLBP hello with the forwarder table.
    ''' </summary>
    Friend Sub Send_Hsrp_Vrrp_Glbp_Hellos()
        Dim i, g As Short

        Timeout_HSRP_Neighbors()
        For i = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
            If Router.interface(i).hsrp_vrrp_groups_joined_num > 0 Then
                g = 1
                Send_Hsrp_Vrrp_hello(i, g)
                For g = 1 To Router.interface(i).hsrp_vrrp_groups_joined_num
                    Send_GLBP_Hello(i, g)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' The MAC that answers an ARP request for pAddress on interface pInterface when pAddress is
    ''' the virtual address of a group this device is master (the AVG) of: the group's virtual MAC
    ''' for HSRP and VRRP, the forwarders' virtual MACs in turn for GLBP. "" for any other address.
    ''' </summary>
    Friend Function Return_Virtual_Mac_For_Arp(ByVal pInterface As Integer, ByVal pAddress As String) As String
        For g As Integer = 1 To Router.interface(pInterface).hsrp_vrrp_groups_joined_num
            If Router.interface(pInterface).hsrp_vrrp_group(g).ip = pAddress AndAlso Router.interface(pInterface).hsrp_vrrp_group(g).State = "MASTER" Then
                If Router.interface(pInterface).hsrp_vrrp_group(g).Protocol = "GLBP" Then
                    Return Api.GlbpReport.SelectMacAddressForArpReply(Router, pInterface, g)
                End If
                Return Router.interface(pInterface).hsrp_vrrp_group(g).Mac
            End If
        Next
        Return ""
    End Function

End Class
End Namespace
