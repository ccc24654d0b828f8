' Converts and validates IPv4, IPv6 and MAC address strings: binary/decimal/dotted conversions,
' subnet mask and wildcard checks, classful class and mask lookup, network address calculation,
' IPv6 reformatting and EUI-64 link-local generation. Several routines share module-level state.
' Valid_Masks is a prefix-length-to-mask table indexed 1 to 32, and it is refilled by each routine
' that reads it. Dotted_Dec_Chop_Up is called first wherever Ip_Temp or temp_network_address is
' read afterwards. Is_Mask_Valid leaves its results in Ip_Mask and thetempip. Several ByRef
' parameters are rewritten in place, so callers may see their own string changed.
Namespace nsEngine
Partial Module ip_routines

    ''' <summary>
    ''' Reads a string of "0"/"1" characters as an unsigned binary number, with the rightmost
    ''' considered character worth 1. Only the first eight positions are used, so the result is at
    ''' most 255. Any character other than "1" counts as 0. Example: "101" gives 4 + 0 + 1 = 5.
    ''' </summary>
    Public Function bin_to_dec(ByRef num As String) As Short
        Dim t1 As Short
        Dim Y As Integer
        Dim lennum As Short
        lennum = Len(Trim(num))
        If lennum > 8 Then lennum = 8
        bin_to_dec = 0
        ' Walks from the last considered character back to the first, so the weight of position Y
        ' is 2^(lennum - Y).
        For Y = lennum To 1 Step -1
            If Mid(num, Y, 1) = "1" Then
                t1 += 2 ^ (lennum - Y)
            End If
        Next Y
        bin_to_dec = t1

    End Function

    Public Function dec_to_ipv4(ByVal num As Double) As String
        Try
            Dim temp As String
            Dim number As Short
            If (num < 2 ^ 32) Then
                number = Int(num / (2 ^ 24))
                temp = number & "."
                num = num - (number * (2 ^ 24))
                number = Int(num / (2 ^ 16))
                temp = temp & number & "."
                num = num - (number * (2 ^ 16))
                number = Int(num / (2 ^ 8))
                temp = temp & number & "."
                num = num - (number * 256)
                dec_to_ipv4 = temp & num
            Else
                NetSimLogError("ip_routines::dec_to_ipv4()", "Double given is greater than IPv4 range.")
            End If
        Catch ex As Exception
            NetSimLogError("ip_routines::dec_to_ipv4()", ex.ToString)
            Return String.Empty
        End Try
    End Function

    Public Function Is_Mask_Valid(ByRef The_Address As String) As Boolean
        On Error Resume Next

        ' Checks to see if subnet mask is a valid subnet mask by checking against
        ' a list of valid masks, returns true if it is else false
        Dim X As Integer
        Dim chopped_mask_list(4) As String
        Dim Y As Integer
        The_Address = Trim(The_Address)
        Is_Mask_Valid = False
        If The_Address = "0.0.0.0" Then Is_Mask_Valid = True : Ip_Mask = 0
        ' Entry N is the mask with N leading one bits, so a match at index X is the prefix length
        ' X.
        Valid_Masks(1) = "128.0.0.0"
        Valid_Masks(2) = "192.0.0.0"
        Valid_Masks(3) = "224.0.0.0"
        Valid_Masks(4) = "240.0.0.0"
        Valid_Masks(5) = "248.0.0.0"
        Valid_Masks(6) = "252.0.0.0"
        Valid_Masks(7) = "254.0.0.0"
        Valid_Masks(8) = "255.0.0.0"
        Valid_Masks(9) = "255.128.0.0"
        Valid_Masks(10) = "255.192.0.0"
        Valid_Masks(11) = "255.224.0.0"
        Valid_Masks(12) = "255.240.0.0"
        Valid_Masks(13) = "255.248.0.0"
        Valid_Masks(14) = "255.252.0.0"
        Valid_Masks(15) = "255.254.0.0"
        Valid_Masks(16) = "255.255.0.0"
        Valid_Masks(17) = "255.255.128.0"
        Valid_Masks(18) = "255.255.192.0"
        Valid_Masks(19) = "255.255.224.0"
        Valid_Masks(20) = "255.255.240.0"
        Valid_Masks(21) = "255.255.248.0"
        Valid_Masks(22) = "255.255.252.0"
        Valid_Masks(23) = "255.255.254.0"
        Valid_Masks(24) = "255.255.255.0"
        Valid_Masks(25) = "255.255.255.128"
        Valid_Masks(26) = "255.255.255.192"
        Valid_Masks(27) = "255.255.255.224"
        Valid_Masks(28) = "255.255.255.240"
        Valid_Masks(29) = "255.255.255.248"
        Valid_Masks(30) = "255.255.255.252"
        Valid_Masks(31) = "255.255.255.254"
        Valid_Masks(32) = "255.255.255.255"

        For X = 1 To 32
            Select Case Valid_Masks(X)
                Case The_Address
                    Is_Mask_Valid = True
                    Ip_Mask = X
                Case Else
            End Select
        Next X
        ' Whole octets are filled with 255 by peeling off 24, 16 or 8 bits, and Y is left pointing
        ' at the octet that takes the remaining partial bits. Example /20: 20 > 16 sets octets 1
        ' and 2, leaves 4 bits and Y = 3, so octet 3 becomes 240. For /24 the leftover is 8 and
        ' octet 3 becomes 255.
        thetempip.ip.subnet_octets(1) = 0
        thetempip.ip.subnet_octets(2) = 0
        thetempip.ip.subnet_octets(3) = 0
        thetempip.ip.subnet_octets(4) = 0
        Y = 1
        ' Ip_Mask is consumed by the subtraction steps below, so the prefix length is saved and
        ' restored afterwards.
        Dim SaveMask As Integer = Ip_Mask
        If Ip_Mask > 24 Then
            thetempip.ip.subnet_octets(1) = 255
            thetempip.ip.subnet_octets(2) = 255
            thetempip.ip.subnet_octets(3) = 255
            Ip_Mask = Ip_Mask - 24
            Y = 4
        End If
        If Ip_Mask > 16 Then

            thetempip.ip.subnet_octets(1) = 255
            thetempip.ip.subnet_octets(2) = 255
            Ip_Mask = Ip_Mask - 16
            Y = 3
        End If
        If Ip_Mask > 8 Then

            thetempip.ip.subnet_octets(1) = 255
            Ip_Mask = Ip_Mask - 8
            Y = 2
        End If
        If Ip_Mask = 1 Then
            thetempip.ip.subnet_octets(Y) = 0
        End If
        If Ip_Mask = 1 Then
            thetempip.ip.subnet_octets(Y) = 128
        End If
        If Ip_Mask = 2 Then
            thetempip.ip.subnet_octets(Y) = 192
        End If
        If Ip_Mask = 3 Then
            thetempip.ip.subnet_octets(Y) = 224
        End If
        If Ip_Mask = 4 Then
            thetempip.ip.subnet_octets(Y) = 240
        End If
        If Ip_Mask = 5 Then
            thetempip.ip.subnet_octets(Y) = 248
        End If
        If Ip_Mask = 6 Then
            thetempip.ip.subnet_octets(Y) = 252
        End If
        If Ip_Mask = 7 Then
            thetempip.ip.subnet_octets(Y) = 254
        End If
        If Ip_Mask = 8 Then
            thetempip.ip.subnet_octets(Y) = 255
        End If
        Ip_Mask = SaveMask
        For X = 1 To 4
            ' Str puts a leading space before non-negative numbers, hence the Trim.
            chopped_mask_list(X) = Trim(Str(thetempip.ip.subnet_octets(X) And thetempip.ip.octets(X)))
        Next X
        thetempip.ip.subnet_slash = Ip_Mask
        thetempip.ip.Subnet = chopped_mask_list(1) & "." & chopped_mask_list(2) & "." & chopped_mask_list(3) & "." & chopped_mask_list(4)

    End Function

    Public Function Is_Wildcard_Valid(address As String) As Boolean

        If Not String.IsNullOrEmpty(address) Then

            Dim octets() As String = address.Split(".")

            If (octets.Length = 4) Then
                Dim value(3) As Integer
                Dim o As Integer = 0
                While (o <= 3)
                    If (Not IsNumericRange(octets(o), 0, 255)) Then
                        ' Nothing converts to False for a Boolean result.
                        Return Nothing
                    End If
                    value(o) = CInt(octets(o))
                    o += 1
                End While
                Return If(value(0) <= value(1) AndAlso value(1) <= value(2) AndAlso value(2) <= value(3), True, False)
            End If
        End If
        Return False
    End Function

    Public Function Return_Dotted_Subnet(subnet_slash As String) As String

        Dim subnet_string As String = ""


        subnet_slash = subnet_slash.Replace("/", "")

        If (IsNumericRange(subnet_slash, 1, 32)) Then
            Dim index As Short = CShort(subnet_slash)

            ' The table is refilled here, so this lookup does not depend on Is_Mask_Valid having
            ' run first.
            Valid_Masks(1) = "128.0.0.0"
            Valid_Masks(2) = "192.0.0.0"
            Valid_Masks(3) = "224.0.0.0"
            Valid_Masks(4) = "240.0.0.0"
            Valid_Masks(5) = "248.0.0.0"
            Valid_Masks(6) = "252.0.0.0"
            Valid_Masks(7) = "254.0.0.0"
            Valid_Masks(8) = "255.0.0.0"
            Valid_Masks(9) = "255.128.0.0"
            Valid_Masks(10) = "255.192.0.0"
            Valid_Masks(11) = "255.224.0.0"
            Valid_Masks(12) = "255.240.0.0"
            Valid_Masks(13) = "255.248.0.0"
            Valid_Masks(14) = "255.252.0.0"
            Valid_Masks(15) = "255.254.0.0"
            Valid_Masks(16) = "255.255.0.0"
            Valid_Masks(17) = "255.255.128.0"
            Valid_Masks(18) = "255.255.192.0"
            Valid_Masks(19) = "255.255.224.0"
            Valid_Masks(20) = "255.255.240.0"
            Valid_Masks(21) = "255.255.248.0"
            Valid_Masks(22) = "255.255.252.0"
            Valid_Masks(23) = "255.255.254.0"
            Valid_Masks(24) = "255.255.255.0"
            Valid_Masks(25) = "255.255.255.128"
            Valid_Masks(26) = "255.255.255.192"
            Valid_Masks(27) = "255.255.255.224"
            Valid_Masks(28) = "255.255.255.240"
            Valid_Masks(29) = "255.255.255.248"
            Valid_Masks(30) = "255.255.255.252"
            Valid_Masks(31) = "255.255.255.254"
            Valid_Masks(32) = "255.255.255.255"

            Return Valid_Masks(index)

        End If


        Return subnet_string
    End Function

    Public Function convert_ip_integer_to_dotted_decimal(ByRef ip_integer As Double) As String

        ' given an ip represented as a double, convert it to an ascii representation
        ' in the form of A.B.C.D, returns the ascii string

        Dim A, B, C, D As Double
        ' Power of 2 for each octet
        Dim value_A As Double = 256
        Dim value_B As Double = 65536
        Dim value_C As Double = 16777216
        Dim asciiip As String
        Dim ip_value As Double = ip_integer

        ' find the first octet
        A = Int(ip_value / value_C)
        ip_value = ip_value - A * value_C

        ' find the second
        B = Int(ip_value / value_B)
        ip_value = ip_value - B * value_B

        ' find the third 
        C = Int(ip_value / value_A)
        ip_value = ip_value - C * value_A

        ' the last one is whats left i.e D
        D = ip_value

        ' build up the dotted decimal string and return
        asciiip =
                Trim(Str(A)) & "." &
                Trim(Str(B)) & "." &
                Trim(Str(C)) & "." &
                Trim(Str(D))

        ' return it
        convert_ip_integer_to_dotted_decimal = asciiip
    End Function


    Public Function get_classful_mask(ByVal pAddress As String) As String
        Try

            ' holds the results
            ' Pad the array to make up for array out of bounds issues.
            Dim Result_Local(4) As String

            If (InStr(1, pAddress, ":") <> 0) Then
                Return "255.255.255.255"
            End If

            ' Fills the shared Ip_Temp octet array that the tests below read.
            Dotted_Dec_Chop_Up(pAddress)

            Result_Local(1) = "255"
            Result_Local(2) = "255"
            Result_Local(3) = "255"
            Result_Local(4) = "0"


            If Ip_Temp(1) > 127 And Ip_Temp(1) < 192 Then Result_Local(3) = "0"
            If Ip_Temp(1) < 128 Then
                Result_Local(3) = "0"
                Result_Local(2) = "0"
            End If

            ' Only elements 2 and 3 are used. The first and last octets of the result are fixed.
            Return String.Format("255.{0}.{1}.0", Result_Local(2), Result_Local(3))

        Catch ex As Exception
            Dim err As String = ex.ToString

            LogError(err, "get_classful_mask")
        End Try

        Return vbNullString
    End Function

    ''' <summary>
    ''' Classifies by the first octet: A below 128, B for 128 to 191, C for 192 to 223. For 224 and
    ''' above no branch matches, and the function returns Nothing.
    ''' </summary>
    Public Function Return_Class(ByRef ipadd As String) As String
        Dim Ip_Temp_Local(4) As Short
        Dotted_Dec_Chop_Up(ipadd)
        Ip_Temp_Local(1) = Ip_Temp(1)
        Ip_Temp_Local(2) = Ip_Temp(2)
        Ip_Temp_Local(3) = Ip_Temp(3)
        Ip_Temp_Local(4) = 0


        If Ip_Temp_Local(1) >= 128 And Ip_Temp_Local(1) < 192 Then Return_Class = "B"
        If Ip_Temp_Local(1) < 128 Then Return_Class = "A"
        If Ip_Temp_Local(1) >= 192 And Ip_Temp_Local(1) < 224 Then Return_Class = "C"

    End Function
    ''' <summary>
    ''' Gives 1, 2 or 3 for classes A, B and C. For any other class no Return runs, so the Integer
    ''' default 0 is returned.
    ''' </summary>
    Public Function Return_Class_As_Num(ipadd As String) As Integer
        Dim Result As String = Return_Class(ipadd)
        If Result = "A" Then
            Return 1
        ElseIf Result = "B" Then
            Return 2
        ElseIf Result = "C" Then
            Return 3
        End If
    End Function
    Public Function Return_IP_Subnet(ByRef ipadd As String, ByRef submask As String) As String

        ' takes a string dotted decimal format and returns the string of the subnet in use
        ' a subnet is the result of the binary_bool matrix below
        '   F   T
        ' F F   F
        ' T F   T

        ' This function returns the address of the subnet

        Dim val_sm As Double
        Dim thesubnet As Double
        Dim result As String

        If InStr(1, ipadd, ":") <> 0 Then Return Return_IPv6_Subnet(ipadd, submask)

        ' calculate subnet

        Dotted_Dec_Chop_Up(ipadd)

        ' temp_network_address is read after Dotted_Dec_Chop_Up has run on ipadd, so that call
        ' must stay before this line.
        val_sm = Convert_Dotted_Decimal_Integer(submask)

        thesubnet = (BOOLEAN_AND(temp_network_address, (val_sm)))

        ' we have A number, now we have to parse it and convert it to something useable
        ' convert the ip integer into dotted decimal notation and return it via the function

        result = convert_ip_integer_to_dotted_decimal((thesubnet))

        Return_IP_Subnet = result

    End Function

    Public Function Return_IP_Subnet_string(ByRef ipadd As String, ByRef wcard As String) As String
        ' takes the wild form of the subnet and replaces it with the subnet mask

        Dim The_String As String
        Dim The_Subbed_Subnet As String
        Dim i As Integer
        Dim The_Array As Object = Split(wcard, ".")
        For i = 0 To 3
            ' invert
            The_String = The_String & 255 - CShort(The_Array(i)) & "."
        Next i

        ' trim
        The_String = Left(The_String, Len(The_String) - 1)

        ' call the dotted decimal function
        The_Subbed_Subnet = Return_IP_Subnet(ipadd, The_String)

        Return_IP_Subnet_string = The_Subbed_Subnet

    End Function
    ''' <summary>
    ''' Gives 8, 16 or 24 for classes A, B and C, and the Short default 0 otherwise. Each
    ''' Return_Class call repeats the parse of ipadd.
    ''' </summary>
    Public Function Return_Class_Mask(ByRef ipadd As String) As Short
        If Return_Class(ipadd) = "A" Then
            Return_Class_Mask = 8
        ElseIf Return_Class(ipadd) = "B" Then
            Return_Class_Mask = 16
        ElseIf Return_Class(ipadd) = "C" Then
            Return_Class_Mask = 24
        End If
    End Function
    ''' <summary>
    ''' Positions 3, 8, 13, 18 and 23 must be dots, and every other character must pass the
    ''' hex_to_bin test. The length is not checked, so an empty string returns True.
    ''' </summary>
    Public Function Is_Isis_address_Valid(ByRef The_Address As String) As Boolean
        On Error Resume Next
        Dim Char_Counter As Integer
        Dim Y As String

        ' format is 40.0001.1921.6800.2001.00    

        Is_Isis_address_Valid = True
        For Char_Counter = 1 To Len(The_Address)
            Y = Mid(The_Address, Char_Counter, 1)
            If Char_Counter = 3 Or Char_Counter = 8 Or Char_Counter = 13 Or Char_Counter = 18 Or Char_Counter = 23 Then
                ' dot
                If Not Y = "." Then GoTo 1000
            Else
                If hex_to_bin(Y) Or hex_to_bin(Y) = "0000" Then
                Else
                    GoTo 2000
                End If
            End If
        Next Char_Counter
        Exit Function
1000:
        Is_Isis_address_Valid = False
        Exit Function
2000:
        Is_Isis_address_Valid = False
    End Function

    ''' <summary>
    ''' Finds the classful network first, then maps class A, B or C to its mask. Any other class
    ''' yields the empty string.
    ''' </summary>
    Public Function Return_Subnet_Mask(ByRef ipaddress As String) As String
        Dim The_Class As String
        Dim Network_Number As String
        Dim temp_val As String = ""
        Network_Number = get_classful_network(ipaddress)
        The_Class = Return_Class(Network_Number)
        If The_Class = "A" Then temp_val = "255.0.0.0"
        If The_Class = "B" Then temp_val = "255.255.0.0"
        If The_Class = "C" Then temp_val = "255.255.255.0"
        Return temp_val

    End Function
    Public Function Is_Valid_IPV6_Address(ByRef v6address As String) As Boolean
        Is_Valid_IPV6_Address = IPv6Address.IsValidAddress(v6address)
    End Function

    Public Function Return_Full_ipv6_Address(ByRef Address As String) As String
        Return_Full_ipv6_Address = New IPv6Address(Address).ToString_Renamed(True)
    End Function

    ''' <summary>
    ''' submask is a prefix length in text such as "64". CInt throws on non-numeric text.
    ''' </summary>
    Public Function Return_IPv6_Subnet(ByRef ipadd As String, ByRef submask As String) As String
        Dim local_address As IPv6Address = New IPv6Address(ipadd)
        Dim local_subnet As IPv6Mask = New IPv6Mask(CInt(submask))
        Return_IPv6_Subnet = local_subnet.GetMaskedAddress(local_address).ToString_Renamed()
    End Function

    Public Function Create_Short_IPv6_Address(ByRef ip As String) As String
        Create_Short_IPv6_Address = New IPv6Address(ip).ToString_Renamed()
    End Function

    ''' <summary>
    ''' Expands the IPv6 address to full form, drops the colons, and turns each pair of hex digits
    ''' into a decimal byte, giving 16 dotted values. Example: a leading "fe80" becomes "254.128".
    ''' Because ip is ByRef, the caller's string is left as the expanded, colon-free form. Invalid
    ''' input returns Nothing.
    ''' </summary>
    Public Function Create_ipv4_addtype_from_ipV6_add(ByRef ip As String) As String
        Dim result As String
        If Is_Valid_IPV6_Address(ip) Then
            ip = Return_Full_ipv6_Address(ip)
            ip = Replace(ip, ":", "")
            Dim tempstring As String
            Dim tempval As Short
            Dim digit As Short
            For digit = 0 To 30 Step 2

                ' High hex digit times 16 plus low hex digit, each routed through binary text.
                tempval = 16 * bin_to_dec(hex_to_bin(Mid(ip, digit + 1, 1))) + bin_to_dec(hex_to_bin(Mid(ip, digit + 2, 1)))
                tempstring = tempstring & tempval & "."
            Next digit
            result = Left(tempstring, Len(tempstring) - 1)
        End If
        Create_ipv4_addtype_from_ipV6_add = result
    End Function

    ''' <summary>
    ''' Builds a 16-byte IPv6 wildcard from a prefix length: zero bytes for fully masked bytes, one
    ''' partial byte, then 255s. Example 60: bytes = 8, remain = 4, so bytes becomes 7 and the
    ''' partial byte is 255 - 240 = 15, giving seven 0s, 15, then eight 255s. Example 64: eight 0s
    ''' then eight 255s. Example 128: sixteen 0s.
    ''' </summary>
    Public Function Create_wildcard_mask_from_ipv6_submask(ByRef Mask As String) As String
        Dim i As Short
        Dim tempval As Short
        Dim tempval2 As Short
        Dim tempstring As String

        ' divide by 8 on the submask 
        Dim bytes As Short = Math.Ceiling(CDbl(Mask) / 8)
        Dim remain As Short = CDbl(Mask) Mod 8


        If remain = 0 Then
            tempval = 0
        Else

            bytes -= 1
            ' Sums the top remain bits of a byte, e.g. remain 4 gives 128 + 64 + 32 + 16 = 240.
            For i = 7 To 8 - remain Step -1
                tempval += 2 ^ i
            Next
            tempval = 255 - tempval
        End If
        For i = 1 To bytes
            tempstring = tempstring & "0."
        Next
        If tempval > 0 Then tempstring = tempstring & tempval & "."
        For i = 1 To 16 - bytes - 1
            tempstring = tempstring & "255."
        Next
        ' When there is no partial byte, the loop above wrote one 255 short of 16 bytes, so one
        ' more is added unless all 16 are already zeros.
        If tempval = 0 AndAlso bytes < 16 Then tempstring &= "255."
        tempstring = Left(tempstring, Len(tempstring) - 1)
        Return tempstring
    End Function

    ''' <summary>
    ''' Requires Is_Ip_Valid and a dotted address whose first octet is 224 to 239. IPv6 strings,
    ''' which have no dot, return False.
    ''' </summary>
    Public Function Is_Valid_Multicast_Address(ByRef ipadd As String) As Boolean
        Is_Valid_Multicast_Address = False
        If Not Is_Ip_Valid(ipadd) Then
            Is_Valid_Multicast_Address = False
            Exit Function
        End If

        If InStr(1, ipadd, ".") Then
            Dim iparray() As String
            iparray = Split(ipadd, ".")
            If CShort(iparray(0)) >= 224 And CShort(iparray(0)) <= 239 Then
                Is_Valid_Multicast_Address = True
            End If
        End If
    End Function

    Public Function Is_Legal_Multicast_Address(ByRef ipadd As String) As Boolean
        Is_Legal_Multicast_Address = False
        If Is_Valid_Multicast_Address(ipadd) AndAlso Not Is_IP_Covered_In_subnet(ipadd, "224.0.0.0", "255.255.255.0") Then
            Is_Legal_Multicast_Address = True
        End If
    End Function

    '   Checks if the given address string is a valid mac address.It also converts
    '   any of the 3 formats into standard 6 octets
    '   acceptable formats:
    '       1. hhhh:hhhh:hhhh
    '       2. hhhhhhhhhhhh
    '       3. hh:hh:hh:hh:hh:hh
    Public Function Is_Mac_Address_Valid(ByRef macadd As String) As Boolean
        Dim i As Integer
        Dim Temp As String
        ' The separators are stripped from the caller's string even when validation fails. Hex
        ' digits a to f are accepted in either case.
        macadd = Replace(macadd, ":", "")
        macadd = Replace(macadd, "-", "")
        macadd = Replace(macadd, ".", "")
        Is_Mac_Address_Valid = True
        If Len(macadd) = 12 Then
            For i = 1 To 12
                Temp = Mid(macadd, i, 1)
                If (Asc(Temp) >= Asc("0") And Asc(Temp) <= Asc("9")) Or (Asc(Temp) >= Asc("a") And Asc(Temp) <= Asc("f")) Or (Asc(Temp) >= Asc("A") And Asc(Temp) <= Asc("F")) Then

                Else
                    Is_Mac_Address_Valid = False
                End If
            Next i
        Else
            Is_Mac_Address_Valid = False
        End If
        'convert to standard format with colons
        If Is_Mac_Address_Valid Then
            macadd = UCase(macadd)
            ' Valid input is rewritten in the caller's variable as upper-case hhhh:hhhh:hhhh, e.g.
            ' "00-1a-2b-3c-4d-5e" becomes "001A:2B3C:4D5E".
            macadd = Left(macadd, 4) & ":" & Mid(macadd, 5, 4) & ":" & Right(macadd, 4)
        End If
        Return Is_Mac_Address_Valid
    End Function

    '
    ' Function:     Is_Mac_Address_Valid_CORRECT
    ' Description:  Checks if a Mac address is valid.
    '               Returns if valid or not.
    ' Parameters:   macadd --> Address to be verified.
    '               hex digits 0 to 9, a to f and A to f, separated by '.', '-' or ':' e.g. 0002-0003-aaaa.
    Public Function Is_Mac_Address_Valid_CORRECT(macadd As String) As Boolean
        ' macadd is passed ByVal here, so the stripping below stays local and the caller's string
        ' is neither changed nor reformatted.
        Dim i As Integer
        Dim Temp As String
        'STEP 1: Make sure address is acceptable format
        macadd = Replace(macadd, ":", "")
        macadd = Replace(macadd, "-", "")
        macadd = Replace(macadd, ".", "")
        Is_Mac_Address_Valid_CORRECT = True
        If Len(macadd) = 12 Then
            For i = 1 To 12
                Temp = Mid(macadd, i, 1)
                If (Asc(Temp) >= Asc("0") And Asc(Temp) <= Asc("9")) Or (Asc(Temp) >= Asc("a") And Asc(Temp) <= Asc("f")) Or (Asc(Temp) >= Asc("A") And Asc(Temp) <= Asc("F")) Then

                Else
                    Is_Mac_Address_Valid_CORRECT = False
                End If
            Next i
        Else
            Is_Mac_Address_Valid_CORRECT = False
        End If
    End Function
    Public Function IsLinkLocalAddressValid(address As String) As Boolean
        ' StartsWith ignores case here, so "fe80::1" is accepted.
        Return IPv6Address.IsValidAddress(address) AndAlso address.StartsWith("FE80", StringComparison.OrdinalIgnoreCase)
    End Function
    Public Function MacToLinkLocalEui64(pMacAddress As String) As String
        Dim tempmacaddress1 As String

        ' Validation works on a private copy, so the separators must be stripped again here.
        If (Is_Mac_Address_Valid_CORRECT(pMacAddress)) Then

            pMacAddress = Replace(pMacAddress, ":", "")
            pMacAddress = Replace(pMacAddress, "-", "")
            pMacAddress = Replace(pMacAddress, ".", "")


            ' In EUI-64 the universal/local bit of the first MAC byte is inverted. That bit is the
            ' third binary digit of the second hex digit, so for example a 0 becomes 2 and a 2
            ' becomes 0.
            tempmacaddress1 = hex_to_bin(Mid(pMacAddress, 2, 1))
            If (Mid(tempmacaddress1, 3, 1) = "0") Then

                tempmacaddress1 = Left(tempmacaddress1, 2) & "1" & Right(tempmacaddress1, 1)

            Else

                tempmacaddress1 = Left(tempmacaddress1, 2) & "0" & Right(tempmacaddress1, 1)

            End If

            ' Splits the 48-bit MAC and inserts FFFE in the middle behind the FE80:: prefix.
            ' Example: 00:1A:2B:3C:4D:5E becomes "FE80::021A:2BFF:FE3C:4D5E", which is then
            ' shortened. Invalid MACs return Nothing.
            pMacAddress = "FE80::" & Left(pMacAddress, 1) & bin_to_hex(tempmacaddress1) & Mid(pMacAddress, 3, 2) & ":" & Mid(pMacAddress, 5, 2) & "FF:FE" & Mid(pMacAddress, 7, 2) & ":" & Right(pMacAddress, 4)

            Return Create_Short_IPv6_Address(pMacAddress)

        End If
        Return Nothing

    End Function
    Public Function Return_Num_Addresses_in_Subnet(network As String, mask As String) As Integer
        Dim max_mask_size As Integer = Return_Subnet_Slash(mask)
        Dim The_Class As Integer = Return_Class_As_Num(network)
        Dim hostbits As Integer = max_mask_size - (The_Class * 8)
        Dim num_hosts As Integer
        Dim num_subnets As Integer
        If (hostbits >= 0) Then
            num_hosts = 2 ^ hostbits
            If num_hosts < 0 Then num_hosts = 0
            num_subnets = 2 ^ (32 - max_mask_size) - 2
            If num_subnets < 0 Then num_subnets = 0

        End If
        Return num_subnets


    End Function

End Module
End Namespace
