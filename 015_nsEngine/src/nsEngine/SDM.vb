Option Strict Off
Option Explicit On

Namespace nsEngine
''' <summary>
''' The engine's side of the SDM (the separate device-manager program, NetSimSDM.exe beside the
''' engine): finding the device the SDM is to manage, starting it, and the data it is sent over
''' the SocketIPC channel.
''' </summary>
Public Module SDM

    ''' <summary>
    ''' A VPN tunnel as the SDM shows it: its peer address.
    ''' </summary>
    Public Interface IVpnTunnel
        ReadOnly Property PeerIPAddress As IPv4Address
    End Interface

    Public Const SdmProgram As String = "NetSimSDM.exe"

    ''' <summary>
    ''' Finds the device the SDM is to manage from the active device (temp_router): pAddressOrHostname
    ''' is an interface address of another device, or a name in the active device's host table.
    ''' On success pAddressOrHostname is the address, pDeviceIndex the device found.
    ''' </summary>
    Public Function LaunchSDMClicked(ByRef pAddressOrHostname As String, ByRef pDeviceIndex As Integer) As Boolean
        Dim address As String = Trim(pAddressOrHostname)
        If temp_router.host_table IsNot Nothing Then
            For Each host In temp_router.host_table
                If String.Equals(host.hostname, address, StringComparison.OrdinalIgnoreCase) Then
                    address = host.ip
                    Exit For
                End If
            Next
        End If
        For device As Integer = 1 To number_of_devices
            If device <> temp_router.my_router_number AndAlso frmrouter(device).HasInterfaceAddress(address) Then
                pAddressOrHostname = address
                pDeviceIndex = device
                SdmDeviceDestination = device
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Starts the SDM program for a device: arguments are the device index, its address, the
    ''' engine's IPC port and an optional configuration path.
    ''' </summary>
    Public Sub LaunchSDM(ByVal pDeviceIndex As Short, ByVal pIPAddress As String, ByVal pConfigPath As String)
        Dim program As String = AppPath & SdmProgram
        If Not IO.File.Exists(program) Then
            LogError("SDM program not found: " & program, "SDM::LaunchSDM()")
            Exit Sub
        End If
        SdmDeviceDestination = pDeviceIndex
        Dim control As New CytaFen.ProcessControl
        control.StartProcess(program, String.Format("{0} {1} {2} ""{3}""", pDeviceIndex, pIPAddress, SocketIPCPortNumbers.NETSIM_ENGINE, pConfigPath))
    End Sub

    ''' <summary>
    ''' The device as the SDM reads it: hostname, model and one entry per interface.
    ''' </summary>
    Friend Function SerializeRouterForSDM_v2(ByRef pRouter As router_type) As String
        Dim device As New SDMClasses.SdmDevice With {.Hostname = pRouter.hostname, .Model = pRouter.Model}
        For i As Integer = 1 To pRouter.number_of_interfaces + pRouter.number_of_Created_Interfaces
            Dim port As int_type = pRouter.interface(i)
            device.Interfaces.Add(New SDMClasses.SdmInterface With {.Name = port.interface_name_pretty, .IPAddress = port.ip_Address, .SubnetMask = port.subnet_mask, .Shutdown = port.shutdown_state, .LineState = port.line_state, .ProtocolState = port.protocol_state})
        Next
        Return New Serializer().SerializeObject(device)
    End Function

End Module
End Namespace

Namespace SDMClasses
    Public Class SdmDevice
        Public Property Hostname As String
        Public Property Model As String
        Public Property Interfaces As New List(Of SdmInterface)
    End Class

    Public Class SdmInterface
        Public Property Name As String
        Public Property IPAddress As String
        Public Property SubnetMask As String
        Public Property Shutdown As Boolean
        Public Property LineState As String
        Public Property ProtocolState As String
    End Class

    ''' <summary>
    ''' The result of a VPN check for the SDM: the steps with their status, detail lines by level
    ''' and the reasons found with their remedies.
    ''' </summary>
    Public Class VPNTestResponse
        Public Class Entry
            Public Property Level As Integer
            Public Property Text As String
            Public Property Status As String
        End Class

        Public Property Activities As New List(Of Entry)
        Public Property Details As New List(Of Entry)
        Public Property Reasons As New List(Of Entry)

        Public Sub AddActivity(ByVal pActivity As String, ByVal pStatus As String)
            Activities.Add(New Entry With {.Text = pActivity, .Status = pStatus})
        End Sub

        Public Sub AddDetailedActivity(ByVal pLevel As Integer, ByVal pDetail As String)
            Details.Add(New Entry With {.Level = pLevel, .Text = pDetail})
        End Sub

        Public Sub AddReason(ByVal pReason As String, ByVal pRemedy As String)
            Reasons.Add(New Entry With {.Text = pReason, .Status = pRemedy})
        End Sub
    End Class
End Namespace

Namespace nsEngine
    ''' <summary>
    ''' Turns the objects sent to the SDM into XML text.
    ''' </summary>
    Public Class Serializer
        Public Function SerializeObject(ByVal pObject As Object) As String
            Dim serializer As New Xml.Serialization.XmlSerializer(pObject.GetType())
            Using writer As New IO.StringWriter()
                serializer.Serialize(writer, pObject)
                Return writer.ToString()
            End Using
        End Function
    End Class
End Namespace
