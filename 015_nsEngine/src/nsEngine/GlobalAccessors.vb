#Region "Imports"

Imports nsEngine.Serial
Imports NetSim.Common.ConversionHelpers
Imports NetSim.Common.Enumerations

#End Region

Namespace nsEngine

    ''' <summary>
    ''' Accessors take the router ByRef, so changes made here reach the caller's router even if its
    ''' type is a structure.
    ''' </summary>
    Module GlobalAccessors


        'Added 1/3/2011, used to look for the interface that has the crypto map
        Public Function GetInterfaceIDFromCryptoMapName_v2(ByRef pRouter As router_type, ByVal pName As String) As Integer

            Dim c As Integer
            Dim d As Integer

            ' Stays -1 when no tunnel interface carries the named crypto map.
            Dim intReturn As Integer = -1

            'Go through the interfaces
            For c = 1 To pRouter.number_of_Created_Interfaces + pRouter.number_of_interfaces

                ' The inner Exit For only leaves the crypto-map loop. This check then ends the
                ' interface scan, so the first matching interface wins.
                If intReturn <> -1 Then Exit For

                'If an interface is a crypto map interface, check if it has the crypto map called pName
                If Microsoft.VisualBasic.Left(pRouter.interface(c).interface_name_pretty, 2) = "Tu" Then

                    ' Only interfaces whose pretty name starts with "Tu" reach this loop. Their
                    ' crypto maps are numbered from 1.
                    For d = 1 To pRouter.interface(c).num_of_crypto_maps
                        'If the interface has a crypto map called pName
                        If pRouter.interface(c).crypto_map(d) = pName Then
                            'then set the return value = the interface number
                            intReturn = c
                            Exit For
                        End If
                    Next

                End If

            Next

            Return intReturn

        End Function

        ''' <summary>
        ''' Gets how many static Mac entries are located in the Mac table
        ''' </summary>
        Public Function GetStaticMacAddressCount(ByRef theLocalRouter As local_router) As Integer

            'Set the count to zero
            Dim returnInt As Integer = 0
            Dim Count As Integer

                'Loop through the whole Mac table and for everytime we encounter a static mac address, increment the counter
                For Count = 0 To theLocalRouter.number_mac_entries
                    ' Slots 0 through number_mac_entries inclusive are scanned, and the match on
                    ' "STATIC" is case-sensitive.
                    If theLocalRouter.mac_table(Count).type = "STATIC" Then
                        returnInt += 1
                    End If
                Next

            'Return the integer value
            Return returnInt

        End Function

        ''' <summary>
        ''' Removes the static Mac address from the mac table on the router
        ''' </summary>
        Public Function RemoveMac(ByRef pLocalRouter As local_router, ByVal pMacToRemove As String, _
                                     Optional ByVal pVlan As Integer = 0, Optional ByVal pInterfaceID As Integer = 0) As Boolean

            ' With the defaults, pVlan is 0, not -1, so the lookup matches VLAN "0". The interface
            ' ID is used only when pVlan = -1 is passed.
            If GetStaticMacAddressCount(pLocalRouter) > 0 Then
                Dim MacIndex As Integer = FindIndexOfStaticMac(pLocalRouter, pMacToRemove, pVlan, pInterfaceID)

                ' Only a match at slot 1 or above is removed; a result of -1 or 0 both return
                ' False.
                If MacIndex > 0 Then

                    Dim i As Integer
                        ' Shifts later entries down one slot. Example: MacIndex 3 with 5 entries
                        ' copies slots 4..6 into 3..5, and the count drops to 4.
                        For i = MacIndex To pLocalRouter.number_mac_entries
                            ' Stops before reading slot 21, so slot 20 is the highest slot read or
                            ' written.
                            If i = 20 Then Exit For
                            pLocalRouter.mac_table(i) = pLocalRouter.mac_table(i + 1)
                        Next

                        ' Here i is 20 if the cap was hit, otherwise number_mac_entries + 1; that
                        ' slot is blanked.
                        pLocalRouter.mac_table(i).interface = 0
                        pLocalRouter.mac_table(i).mac_add = ""
                    pLocalRouter.mac_table(i).type = ""
                    pLocalRouter.mac_table(i).vlan = ""
                    pLocalRouter.number_mac_entries -= 1

                    Return True

                Else
                    Return False
                End If
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Finds the index on the Mac table of the specific static mac address
        ''' use the Vlan value if the index is requested on a specific Mac address's vlan
        ''' use the pInterfaceID value if the index is requested on a specific Mac address's interface
        ''' </summary>
        ''' <returns>-1 if it could not be found</returns>
        Public Function FindIndexOfStaticMac(ByRef pLocalRouter As local_router, ByVal pMacToFind As String, _
                                     Optional ByVal pVlan As Integer = -1, Optional ByVal pInterfaceID As Integer = -1) As Integer

            ' Returns -1 before reading the table when both filters are left at -1 or the MAC
            ' fails validation.
            Try

                'If the difault values were used, meaning a Vlan or an InterfaceId was not provided by the caller, or the Mac address itself is not valid
                If (pVlan = -1 And pInterfaceID = -1) Or Not Various_Functions.IsMacAddressValid(pMacToFind) Then Return -1

                'Set the return value as -1, means that the Mac addres is not located in the table
                Dim intIndexOfMac As Integer = -1
                Dim Count As Integer

                'If there are static mac addresses in the table
                If GetStaticMacAddressCount(pLocalRouter) > 0 Then

                    ' The VLAN filter takes precedence; when pVlan is given, pInterfaceID is
                    ' ignored.
                    If pVlan <> -1 Then

                        'Go through the whole Mac table, and locate the Mac address we're searching for
                        For Count = 0 To pLocalRouter.number_mac_entries
                            ' VLAN is stored as text, so pVlan is compared through CStr. The MAC
                            ' must match the stored string exactly, and the first match wins.
                            If pLocalRouter.mac_table(Count).type = "STATIC" And pLocalRouter.mac_table(Count).vlan = CStr(pVlan) And pLocalRouter.mac_table(Count).mac_add = pMacToFind Then
                                intIndexOfMac = Count
                                Exit For
                            End If
                        Next

                    Else

                        'Go through the whole Mac table, and locate the Mac address whose interface id is the one we're looking for
                        For Count = 0 To pLocalRouter.number_mac_entries
                            If pLocalRouter.mac_table(Count).type = "STATIC" And pLocalRouter.mac_table(Count).interface = pInterfaceID And pLocalRouter.mac_table(Count).mac_add = pMacToFind Then
                                intIndexOfMac = Count
                                Exit For
                            End If
                        Next

                    End If

                Else
                    Return -1
                End If

                Return intIndexOfMac

            Catch ex As Exception
                ' After logging, the function falls through and returns 0, not -1.
                Common.NetSimLogError("FindIndexOfStaticMac(...)", ex.ToString)
            End Try

        End Function

        ''' <summary>
        ''' sets the PPP Mutlilink status on the given interface
        ''' </summary>
        Public Sub SetPPPMultilinkStatus(ByRef theRouter As router_type, ByVal InterfaceNumber As Integer, ByVal pStatus As Boolean)

            theRouter.interface(InterfaceNumber).ppp_multilink = pStatus

        End Sub

        ''' <summary>
        ''' gets the PPP Multilink status on the given interface
        ''' </summary>
        Public Function GetPPPMultilinkStatus(ByRef theRouter As router_type, ByVal InterfaceNumber As Integer) As Boolean

            Return theRouter.interface(InterfaceNumber).ppp_multilink

        End Function


        ''' <summary>
        ''' Sets the Multilink group for a given interface number
        ''' </summary>
        Public Sub SetMultilinkGroup(ByRef theRouter As router_type, ByVal InterfaceNumber As Integer, ByVal pGroup As Integer)

            ' A negative group is ignored and the current group stays in place.
            If pGroup >= 0 Then
                theRouter.interface(InterfaceNumber).multilink_group = pGroup
            End If

        End Sub

        ''' <summary>
        ''' Gets the multilink group from the given interface
        ''' </summary>
        Public Function GetMultilinkGroup(ByRef theRouter As router_type, ByVal InterfaceNumber As Integer) As Integer

            Return theRouter.interface(InterfaceNumber).multilink_group

        End Function


        ''' <summary>
        ''' Sets the Multilink Interleave status for a given interface Number
        ''' </summary>
        Public Sub SetMultilinkInterleaveStatus(ByRef theRouter As router_type, ByVal pInterfaceNumber As Integer, ByVal pValue As Boolean)

            ' Multilink may be Nothing; setting the value is then a no-op.
            If theRouter.interface(pInterfaceNumber).Multilink IsNot Nothing Then
                theRouter.interface(pInterfaceNumber).Multilink.Interleave = pValue
            End If

        End Sub

        ''' <summary>
        ''' Gets the Multilink Interleave Status for a given interface Number
        ''' </summary>
        Public Function GetMultilinkInterleaveStatus(ByRef theRouter As router_type, ByVal pInterfaceNumber As Integer) As Boolean

            If theRouter.interface(pInterfaceNumber).Multilink IsNot Nothing Then
                Return theRouter.interface(pInterfaceNumber).Multilink.Interleave
            End If

            ' Interfaces without a Multilink object read as not interleaved.
            Return False

        End Function

    End Module

End Namespace
