Option Strict Off
Option Explicit On

Namespace nsEngine
Partial Public Class clsDocument

    ''' <summary>
    ''' Set while the device restarts; the console ignores Enter then.
    ''' </summary>
    Private reloading As Boolean

    ''' <summary>
    ''' The running configuration of this device; Make_Active_Router must have been called.
    ''' </summary>
    Public Function GetRunningConfig() As String
        Return cmds_show.Build_Running_Config()
    End Function

    ''' <summary>
    ''' Restarts the device from its defaults and then loads the startup configuration, when
    ''' there is one.
    ''' </summary>
    Public Sub Do_Reload()
        Dim startupConfig As String = Router.startup_config
        Dim startupDisplay As String = Router.startup_config_for_display
        output_text(vbCrLf & "%SYS-5-RELOAD: Reload requested" & vbCrLf)
        reloading = True
        Try
            If Not Initialize_Switch_to_Defaults() Then Exit Sub
        Finally
            reloading = False
        End Try
        Router.startup_config = startupConfig
        Router.startup_config_for_display = startupDisplay
        If Not String.IsNullOrEmpty(startupConfig) Then
            LoadRouterConfigFromString(startupConfig, False, False, False, False)
        End If
        Router.Function = ""
    End Sub

    ''' <summary>
    ''' Puts the device back to what its topology section describes: it is built again (running
    ''' configuration, ARP and MAC tables and protocol processes are lost) and its cables are
    ''' plugged in again. False when the device was not built from a topology.
    ''' </summary>
    Private Function Initialize_Switch_to_Defaults() As Boolean
        If mTopology Is Nothing Then Return False
        Class_Terminate_Renamed()
        BuildFromTopology(Router.my_router_number, mTopologyKind, mTopologySection, mTopology)
        Dim name As String = "Router" & Router.my_router_number
        For X As Integer = 1 To numconnectors
            If Connector(X).dev1name = name Then ConnectInterface(Connector(X).dev1interface)
            If Connector(X).dev2name = name Then ConnectInterface(Connector(X).dev2interface)
        Next
        Return True
    End Function

    ''' <summary>
    ''' "show arp": the device's own interface addresses (age "-") and the learned and configured
    ''' ARP entries, each with its MAC address and interface.
    ''' </summary>
    Public Sub Build_Show_Arp()
        Dim output As New Text.StringBuilder(vbCrLf)
        output.Append("Protocol  Address          Age (min)  Hardware Addr   Type   Interface" & vbCrLf)
        For i As Integer = 1 To Router.number_of_interfaces + Router.number_of_Created_Interfaces
            With Router.interface(i)
                If String.IsNullOrEmpty(.ip_Address) OrElse .ip_Address.Contains(":") OrElse .shutdown_state Then Continue For
                output.Append(String.Format("Internet  {0,-16}{1,10}   {2,-16}ARPA   {3}", .ip_Address, "-", UCase(.mac_address), .interface_name_pretty) & vbCrLf)
            End With
        Next
        For i As Integer = 1 To rlocal.number_arp_entries
            With rlocal.arp_table(i)
                If String.IsNullOrEmpty(.ip_Address) Then Continue For
                Dim age As String = If(String.IsNullOrEmpty(.type), CStr(Math.Max(0, (Krang_Time - .age) \ 60)), "-")
                output.Append(String.Format("Internet  {0,-16}{1,10}   {2,-16}ARPA   {3}", .ip_Address, age, UCase(.mac_address), .interface_name_pretty) & vbCrLf)
            End With
        Next
        Router.[Function] = ""
        Dim text As String = output.ToString()
        If curr.full_cmd IsNot Nothing AndAlso curr.full_cmd.Contains("|") Then
            FilterShowOutput(text, curr)
        End If
        output_text(text)
    End Sub

End Class
End Namespace
