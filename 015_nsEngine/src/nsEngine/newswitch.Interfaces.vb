Namespace nsEngine
Partial Module newswitch

    ''' <summary>
    ''' Finds the interface typed as a type word and a number ("fa" "0/1" is FastEthernet0/1) on
    ''' temp_router: found tells whether it exists, name is its full name, index its position and
    ''' number the numeric value of the number word.
    ''' </summary>
    Public Sub parse_interface(ByVal typeWord As String, ByVal numberWord As String, ByRef found As Boolean, ByRef name As String, ByRef number As Double, ByRef index As Integer)
        Dim expander As New Api.InterfaceNameExpander()
        found = False
        index = 0
        number = Val(numberWord)
        If expander.ParseSingleInterface(LCase(Trim(typeWord)) & Trim(numberWord)) AndAlso expander.GetResults.Count() > 0 Then
            name = expander.GetResults.First()
            index = Various_Functions.FindInterfaceIndexByName(temp_router, name)
            found = index > 0
        End If
    End Sub

    ''' <summary>
    ''' As parse_interface for a port-channel, which "channel-group N" creates when the device does
    ''' not have it yet: interface Port-channelN, down until members bundle into it.
    ''' </summary>
    Public Sub parse_PortChannel_interface(ByVal typeWord As String, ByVal numberWord As String, ByRef found As Boolean, ByRef name As String, ByRef number As Double, ByRef index As Integer)
        number = Val(numberWord)
        name = "Port-channel" & CInt(number)
        index = Etherchannel.PortChannelExists(temp_router, CInt(number))
        If index <= 0 Then
            temp_router.number_of_Created_Interfaces += 1S
            index = temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
            If UBound(temp_router.interface) < index Then ReDim Preserve temp_router.interface(index)
            temp_router.interface(index).Initialize()
            temp_router.interface(index).interface_name_pretty = name
            temp_router.interface(index).interface_number = CStr(CInt(number))
            temp_router.interface(index).interface_type = "PORTCHANNEL"
            temp_router.interface(index).type_of_interface = "PORTCHANNEL"
            Various_Functions.InitializeGeneralInterfaceToDefaults(temp_router, index)
            temp_router.interface(index).shutdown_state = False
            temp_router.interface(index).portChannel.PortChannelNumber = CInt(number)
        End If
        found = True
    End Sub

End Module
End Namespace
