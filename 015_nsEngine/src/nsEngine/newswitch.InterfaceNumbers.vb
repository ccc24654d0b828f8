' Resolves an interface reference to the 1-based index of the matching entry in temp_router's
' interface list, or 0 when nothing matches. The first letter picks a type name and the number
' part comes from the text or the separate number argument. The pair is compared with each
' interface_name_pretty in up to three passes.
Namespace nsEngine
Partial Module newswitch

    ''' <summary>
    ''' Both arguments are ByRef: interfaceText gets number appended when it does not end in a
    ''' digit, and the caller sees that joined text.
    ''' </summary>
    Public Function Return_Interface_number(ByRef interfaceText As String, ByRef number As String) As Short
        Dim Found As Boolean
        Dim int_number, interface_name As String
        Dim loop_counter As Integer
        ' Only the first character decides the type; a letter other than E, F, S, T, P or V stays
        ' as that one letter.
        interface_name = Left(interfaceText, 1)
        If UCase(interface_name) = "E" Then
            interface_name = "ETHERNET"
        End If
        If UCase(interface_name) = "F" Then
            interface_name = "FAST ETHERNET"
        End If
        If UCase(interface_name) = "S" Then
            interface_name = "SERIAL"
        End If
        If UCase(interface_name) = "T" Then
            interface_name = "TUNNEL"
        End If
        If UCase(interface_name) = "P" Then
            interface_name = "PORTCHANNEL"
        End If
        If UCase(interface_name) = "V" Then
            interface_name = "VLAN"
        End If

        Dim slash As Short
        'couldnt find number in first bit so trying other bit
        If Not IsNumeric(Right(interfaceText, 1)) Then
            interfaceText = interfaceText + number
        End If
        'find any forward slashes in interface name
        slash = InStr(2, interfaceText, "/", CompareMethod.Binary)
        If slash = 0 Then
            slash = InStr(2, number, "/", CompareMethod.Binary)
            If slash = 0 Then
                If IsNumeric(Right(interfaceText, 1)) Then
                    ' Takes the whole trailing number, so "vlan10" yields "10", "vlan1000" yields
                    ' "1000" and "s0.1" yields "0.1".
                    Dim digit_count As Integer = 1
                    Do While digit_count < Len(interfaceText) AndAlso IsNumeric(Right(interfaceText, digit_count + 1))
                        digit_count += 1
                    Loop
                    int_number = Right(interfaceText, digit_count)
                Else
                    execute_cmd.Invalid_Input()
                End If
            Else
                ' Keeps one character before the slash onward, so for "0/1" the slash at 2 gives 3
                ' - 2 + 2 = 3 characters, "0/1".
                Dim total_len As Short = Len(number) - slash + 2
                int_number = Right(number, total_len)
            End If
        Else
            ' For "f0/1" the slash at 3 gives 4 - 3 + 2 = 3 characters, "0/1"; only one digit
            ' before the slash survives.
            Dim total_len As Short = Len(interfaceText) - slash + 2
            int_number = Right(interfaceText, total_len)
        End If
        ' VLAN numbers above 1 are padded to four digits, so "10" becomes "0010" while "1" stays
        ' "1".
        If interface_name = "VLAN" AndAlso CInt(int_number) > 1 Then int_number = CInt(int_number).ToString("0000")
        ' First pass expects a space, as in "SERIAL 0/0"; after Exit For, loop_counter holds the
        ' matching index.
        For loop_counter = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
            If UCase(temp_router.interface(loop_counter).interface_name_pretty) = interface_name & " " & int_number Then
                Found = True
                Exit For
            End If
        Next
        ' Tries the joined form "FASTETHERNET0/1", checking only the original interfaces, not
        ' created ones.
        If Not Found And interface_name = "FAST ETHERNET" Then
            'changed for rtr 1801 builds for new version 11
            interface_name = "FASTETHERNET"
            For loop_counter = 1 To temp_router.number_of_interfaces
                If UCase(temp_router.interface(loop_counter).interface_name_pretty) = interface_name & int_number Then
                    Found = True
                    Exit For
                End If
            Next
        End If
        ' Last pass tries name and number joined without a space across all interfaces.
        If Not Found Then
            For loop_counter = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
                If UCase(temp_router.interface(loop_counter).interface_name_pretty) = interface_name & int_number Then
                    Found = True
                    Exit For
                End If
            Next
        End If
        If Found Then
            Return_Interface_number = loop_counter
        Else
            Return_Interface_number = 0
        End If
    End Function

End Module
End Namespace
