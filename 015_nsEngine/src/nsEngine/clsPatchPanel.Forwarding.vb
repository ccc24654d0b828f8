Namespace nsEngine
    Partial Friend Class clsPatchPanel

        ''' <summary>
        ''' Deepest chain of deliveries one send may cause (a frame looping between switches is
        ''' dropped there).
        ''' </summary>
        Private Const MaxDeliveryDepth As Integer = 64
        <ThreadStatic> Private Shared mDeliveryDepth As Integer

        ''' <summary>
        ''' Puts a packet on the cable of device Router_Name ("Router&lt;n&gt;") interface
        ''' Router_Interface: through the frame relay switch it is attached to, or to the device
        ''' and interface at the other end of its connector. A port with no cable drops it.
        ''' </summary>
        Public Sub packet_into_panel(ByVal Router_Name As String, ByVal Router_Interface As String, ByRef packet As packet_type)
            Router_Interface = Replace(Router_Interface, " ", "")
            If Determine_if_interface_is_connected_to_frame_Switch(Router_Name, Router_Interface) Then
                Packet_into_Frame_Switch(Router_Name, Router_Interface, packet)
                Exit Sub
            End If

            For X As Short = 1 To numconnectors
                With Connector(X)
                    If .dev1name = Router_Name AndAlso String.Equals(.dev1interface, Router_Interface, StringComparison.OrdinalIgnoreCase) Then
                        Deliver(X, Router_Name, .dev2name, .dev2interface, packet)
                        Exit Sub
                    ElseIf .dev2name = Router_Name AndAlso String.Equals(.dev2interface, Router_Interface, StringComparison.OrdinalIgnoreCase) Then
                        Deliver(X, Router_Name, .dev1name, .dev1interface, packet)
                        Exit Sub
                    End If
                End With
            Next
        End Sub

        Private Sub Deliver(ByVal pConnector As Short, ByVal pFrom As String, ByVal pTo As String, ByVal pToInterface As String, ByVal packet As packet_type)
            Connector_Number = pConnector
            from_Device = pFrom
            from_devnum = CShort(Val(Mid(pFrom, 7)))
            Destination_Device = pTo
            Destination_Interface = pToInterface
            Dim device As Integer = CInt(Val(Mid(pTo, 7)))
            If Not pTo.StartsWith("Router") OrElse device < 1 OrElse device > number_of_devices OrElse mDeliveryDepth >= MaxDeliveryDepth Then Exit Sub
            mDeliveryDepth += 1
            Try
                frmrouter(device).packet_from_patch_panel_to_router(packet, pToInterface)
            Finally
                mDeliveryDepth -= 1
            End Try
        End Sub

        ''' <summary>
        ''' True when a connector has device Router_Name's interface Router_Interface at one end.
        ''' </summary>
        Public Function Is_Interface_Connected(ByVal Router_Name As String, ByVal Router_Interface As String) As Boolean
            Router_Interface = Replace(Router_Interface, " ", "")
            For X As Short = 1 To numconnectors
                With Connector(X)
                    If (.dev1name = Router_Name AndAlso String.Equals(.dev1interface, Router_Interface, StringComparison.OrdinalIgnoreCase)) _
                        OrElse (.dev2name = Router_Name AndAlso String.Equals(.dev2interface, Router_Interface, StringComparison.OrdinalIgnoreCase)) Then Return True
                End With
            Next
            Return False
        End Function

    End Class
End Namespace
