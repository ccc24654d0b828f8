Option Strict Off
Option Explicit On

Namespace nsEngine
Partial Public Class clsDocument

    ''' <summary>
    ''' The running configuration of this device; Make_Active_Router must have been called.
    ''' </summary>
    Public Function GetRunningConfig() As String
        Return cmds_show.Build_Running_Config()
    End Function

    ''' <summary>
    ''' Restarts the device: it is built again from its topology section (running configuration,
    ''' ARP and MAC tables and protocol processes are lost), its cables are plugged in again and
    ''' the startup configuration, when there is one, is loaded.
    ''' </summary>
    Public Sub Do_Reload()
        Dim startupConfig As String = Router.startup_config
        Dim startupDisplay As String = Router.startup_config_for_display
        output_text(vbCrLf & "%SYS-5-RELOAD: Reload requested" & vbCrLf)
        If mTopology Is Nothing Then Exit Sub

        Class_Terminate_Renamed()
        BuildFromTopology(Router.my_router_number, mTopologyKind, mTopologySection, mTopology)
        Dim name As String = "Router" & Router.my_router_number
        For X As Integer = 1 To numconnectors
            If Connector(X).dev1name = name Then ConnectInterface(Connector(X).dev1interface)
            If Connector(X).dev2name = name Then ConnectInterface(Connector(X).dev2interface)
        Next
        Router.startup_config = startupConfig
        Router.startup_config_for_display = startupDisplay
        If Not String.IsNullOrEmpty(startupConfig) Then
            LoadRouterConfigFromString(startupConfig, False, False, False, False)
        End If
        Router.Function = ""
    End Sub

End Class
End Namespace
