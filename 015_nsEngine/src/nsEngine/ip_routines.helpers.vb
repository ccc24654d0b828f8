Namespace nsEngine
Partial Module ip_routines

    ''' <summary>
    ''' Network part of the route being read from a routing update.
    ''' </summary>
    Public NET_PORTION As String

    ''' <summary>
    ''' A dotted IPv4 address as in IPv4Address.IsValidAddress.
    ''' </summary>
    Public Function Is_Ip_Valid(ByVal ipadd As String) As Boolean
        Return IPv4Address.IsValidAddress(ipadd)
    End Function

    ''' <summary>
    ''' The address as a number, "10.0.0.1" gives 167772161. Missing or empty octets count as 0.
    ''' </summary>
    Public Function Convert_Dotted_Decimal_Integer(ByVal ipadd As String) As Double
        Dim octets() As String = Split(ipadd, ".")
        Dim result As Double = 0
        For i As Integer = 0 To 3
            result *= 256
            If i <= UBound(octets) Then result += Val(octets(i))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Loads the four octets of the address into Ip_Temp(1 to 4) and its number into
    ''' temp_network_address.
    ''' </summary>
    Public Sub Dotted_Dec_Chop_Up(ByVal ipadd As String)
        Dim octets() As String = Split(ipadd, ".")
        For i As Integer = 1 To 4
            If i - 1 <= UBound(octets) Then Ip_Temp(i) = CShort(Val(octets(i - 1))) Else Ip_Temp(i) = 0
        Next
        temp_network_address = Convert_Dotted_Decimal_Integer(ipadd)
    End Sub

    ''' <summary>
    ''' Bitwise AND of two 32-bit values, such as an address and its mask.
    ''' </summary>
    Public Function BOOLEAN_AND(ByVal X As Double, ByVal Y As Double) As Double
        Return CDbl(CLng(X) And CLng(Y))
    End Function

    ''' <summary>
    ''' The prefix length of a mask; a dotted mask ("255.255.255.0") and a length ("24" or "/24")
    ''' give the same 24. A mask that is not four octets of contiguous ones gives -1.
    ''' </summary>
    Public Function Return_Subnet_Slash(ByVal mask As String) As Integer
        mask = Trim(mask).Replace("/", "")
        If IsNumeric(mask) AndAlso InStr(mask, ".") = 0 Then Return CInt(mask)
        If UBound(Split(mask, ".")) <> 3 Then Return -1
        Dim value As Double = Convert_Dotted_Decimal_Integer(mask)
        For slash As Integer = 0 To 32
            If value = 4294967296.0 - 2 ^ (32 - slash) Then Return slash
        Next
        Return -1
    End Function

    ''' <summary>
    ''' The classful network of an address: "172.16.5.1" gives "172.16.0.0". An IPv6 address has no
    ''' class and is returned as it is.
    ''' </summary>
    Public Function get_classful_network(ByVal ipadd As String) As String
        If InStr(1, ipadd, ":") <> 0 Then Return ipadd
        Return Return_IP_Subnet(ipadd, get_classful_mask(ipadd))
    End Function

    ''' <summary>
    ''' Stores the prefix length of the mask on the interface.
    ''' </summary>
    Public Sub Create_Subnet_Slash(ByVal submask As String, ByRef pRouter As [global].router_type, ByVal interfaceNumber As Integer)
        pRouter.interface(interfaceNumber).ip_address_slash = CShort(Return_Subnet_Slash(submask))
    End Sub

    ''' <summary>
    ''' Four binary digits to one hex digit: "1010" gives "A".
    ''' </summary>
    Public Function bin_to_hex(ByVal bits As String) As String
        Return Hex(bin_to_dec(bits))
    End Function

End Module
End Namespace
