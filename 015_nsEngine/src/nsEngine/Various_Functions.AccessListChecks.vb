' Evaluates packets against a router's IP and MAC access lists, and supplies small helpers used
' around the engine: VLAN list membership, short interface labels, IP comparison, the PC's
' multicast stream list, month and time validation, array shuffling, outgoing-interface lookup,
' fixed-width text padding, timestamps and bandwidth unit conversion. The access-list checks walk
' entries in order and stop at the first matching entry. On a deny they also set the module-level
' Access_List_Blocked_Packet flag besides returning "deny". The multicast and outgoing-interface
' helpers act on the shared temp_router rather than a parameter, so callers must point temp_router
' at the right device first. Interface and stream arrays are indexed from 1.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports NetSim.Parser
Namespace nsEngine
Partial Module Various_Functions

  ''' <summary>
  ''' Returns "deny" on the first matching deny entry, "not_found" when no entry matches, and
  ''' "permit" when a permit entry matches or when the list type is neither STANDARD nor EXTENDED.
  ''' Matching uses the caller's wildcard delegate, called as (address, entry address, entry
  ''' wildcard). A matching entry bumps its TimesLogged and, when Logging is set, writes a
  ''' syslog-style line through the owning router form's logger.
  ''' </summary>
  Public Function Check_Access_Lists(ByRef router As router_type, ByRef packet As packet_type, ByRef access_num As Short, coveredDelegate As WildcardMatchHandler) As String


    ' = "STANDARD". Check if its a standard IP access_lists or a Extended IP access_lists
    '#Important - Standard IP access lists check the SOURCE IP address of every packet and packet disposition is decided based on the SOURCE IP address match.


    'standard IP access_lists Packet Comparison
    '==================================================

    Check_Access_Lists = "permit"


    Dim i As Integer

    ' Stays False until a permit entry matches; being local, it starts False on every call.
    Dim found As Boolean

    If router.access_lists(access_num).AclRemark = "STANDARD" Then

      ' Entries are checked in list order, so the first entry whose source wildcard covers the
      ' packet decides the outcome, as in an ordered ACL.
      For i = 0 To router.access_lists(access_num).Entries.Count - 1

        If coveredDelegate.Invoke(packet.ip_source_address, router.access_lists(access_num).Entries.ElementAtOrDefault(i).SourceIp, router.access_lists(access_num).Entries.ElementAtOrDefault(i).SourceWildcard) Then

          If router.access_lists(access_num).Entries.ElementAtOrDefault(i).PermitOrDeny = "PERMIT" Then

            If router.access_lists(access_num).Entries.ElementAtOrDefault(i).Logging = True Then
              'Log access-list output message
              frmrouter(router.my_router_number).Logger.LogInformationalFormat("%SEC-6-IPACCESSLOGDP: list {0} permitted {1} {2} -> {3} (8/0), 1 packets", router.access_lists(access_num).AclName, router.access_lists(access_num).Entries.ElementAtOrDefault(i).Protocol, packet.ip_source_address, packet.ip_dest_address)
            End If
            ' ICMP entries count 5 per match and others count 1; e.g. two matching pings add 10 to
            ' an ICMP entry's counter.
            If router.access_lists(access_num).Entries.ElementAtOrDefault(i).Protocol = "ICMP" Then
              router.access_lists(access_num).Entries.ElementAtOrDefault(i).TimesLogged += 5
            Else
              router.access_lists(access_num).Entries.ElementAtOrDefault(i).TimesLogged += 1
            End If

            found = True

          Else
            If router.access_lists(access_num).Entries.ElementAtOrDefault(i).Logging = True Then
              'Log access-list output message
              frmrouter(router.my_router_number).Logger.LogInformationalFormat("%SEC-6-IPACCESSLOGDP: list {0} denied {1} {2} -> {3} (8/0), 1 packets", router.access_lists(access_num).AclName, router.access_lists(access_num).Entries.ElementAtOrDefault(i).Protocol, packet.ip_source_address, packet.ip_dest_address)
            End If
            If router.access_lists(access_num).Entries.ElementAtOrDefault(i).Protocol = "ICMP" Then
              router.access_lists(access_num).Entries.ElementAtOrDefault(i).TimesLogged += 5
            Else
              router.access_lists(access_num).Entries.ElementAtOrDefault(i).TimesLogged += 1
            End If

            ' Module-level flag; this function sets it on a deny but never clears it.
            Access_List_Blocked_Packet = True

            Check_Access_Lists = "deny"

            Exit Function

          End If

        End If

        ' A permit match ends the scan with the default "permit" still as the result.
        If found Then Exit For

      Next

      ' No entry matched the source, which the caller sees as "not_found" rather than as an
      ' implicit deny.
      If Not found Then
        Check_Access_Lists = "not_found"
      End If

      '#Important - Extended IP access lists check both SOURCE and DESTINATION IP address of every packet and packet disposition is decided based on the address match.

    ElseIf router.access_lists(access_num).AclRemark = "EXTENDED" Then

      Dim Protocol As String
      ' Extended entries must match source address, destination address and protocol, tested in
      ' that order, before their permit or deny applies.
      For i = 0 To router.access_lists(access_num).Entries.Count - 1

        If coveredDelegate.Invoke(packet.ip_source_address, router.access_lists(access_num).Entries.ElementAtOrDefault(i).SourceIp, router.access_lists(access_num).Entries.ElementAtOrDefault(i).SourceWildcard) Then

          If coveredDelegate.Invoke(packet.ip_dest_address, router.access_lists(access_num).Entries.ElementAtOrDefault(i).DestIp, router.access_lists(access_num).Entries.ElementAtOrDefault(i).DestWildcard) Then

            ' ReturnProtocol gives "NO" for packets it cannot classify; such packets skip every
            ' extended entry.
            Protocol = ReturnProtocol(packet)

            If Protocol <> "NO" Then

              ' Protocol coverage is decided by the router form, given the list number, the entry
              ' index as Short, and the protocol name.
              If frmrouter(router.my_router_number).Is_Protocol_Covered_In_Access_List((access_num), CShort(i), (Protocol)) Then

                If router.access_lists(access_num).Entries.ElementAtOrDefault(i).PermitOrDeny = "PERMIT" Then
                  found = True
                  If router.access_lists(access_num).Entries.ElementAtOrDefault(i).Logging = True Then
                    'Log access-list output message
                    frmrouter(router.my_router_number).Logger.LogInformationalFormat("%SEC-6-IPACCESSLOGDP: list {0} permitted {1} {2} -> {3} (8/0), 1 packets", router.access_lists(access_num).AclName, router.access_lists(access_num).Entries.ElementAtOrDefault(i).Protocol, packet.ip_source_address, packet.ip_dest_address)
                  End If
                  If router.access_lists(access_num).Entries.ElementAtOrDefault(i).Protocol = "ICMP" Then
                    router.access_lists(access_num).Entries.ElementAtOrDefault(i).TimesLogged += 5
                  Else
                    router.access_lists(access_num).Entries.ElementAtOrDefault(i).TimesLogged += 1
                  End If

                Else
                  If router.access_lists(access_num).Entries.ElementAtOrDefault(i).Logging = True Then
                    'Log access-list output message
                    frmrouter(router.my_router_number).Logger.LogInformationalFormat("%SEC-6-IPACCESSLOGDP: list {0} denied {1} {2} -> {3} (8/0), 1 packets", router.access_lists(access_num).AclName, router.access_lists(access_num).Entries.ElementAtOrDefault(i).Protocol, packet.ip_source_address, packet.ip_dest_address)
                  End If
                  If router.access_lists(access_num).Entries.ElementAtOrDefault(i).Protocol = "ICMP" Then
                    router.access_lists(access_num).Entries.ElementAtOrDefault(i).TimesLogged += 5
                  Else
                    router.access_lists(access_num).Entries.ElementAtOrDefault(i).TimesLogged += 1
                  End If

                  ' Same deny path as the standard list: flag the block, return "deny" and stop
                  ' scanning.
                  Access_List_Blocked_Packet = True

                  Check_Access_Lists = "deny"

                  Exit Function

                End If

              End If

            End If
          End If

        End If

        If found Then Exit For

      Next

      ' When nothing matched, the result becomes "not_found" only for a classifiable packet; a
      ' packet whose protocol is "NO" keeps the default "permit".
      If Not found Then

        Protocol = ReturnProtocol(packet)
        If Protocol <> "NO" Then
          Check_Access_Lists = "not_found"
        End If

      End If

    End If

  End Function


  ''' <summary>
  ''' Checks the packet's source and destination MAC against an EXTENDED MAC list on the switch, and
  ''' the first entry covering both decides. Returns "deny" on a matching deny entry and "permit"
  ''' otherwise, including when nothing matches or the list is not EXTENDED. Unlike the IP check it
  ''' never returns "not_found", and it neither logs nor counts matches.
  ''' </summary>
  Public Function Check_MAC_Access_Lists(ByRef router As router_type, ByRef packet As packet_type, ByRef access_num As Short) As String


    ' = "EXTENDED". Check for extended IP access-list

    Dim i As Integer
    Dim found As Boolean

    Check_MAC_Access_Lists = "permit"

    If router.Switch.mac_access_lists(access_num).AclRemark = "EXTENDED" Then

      For i = 0 To router.Switch.mac_access_lists(access_num).Entries.Count - 1

        ' The entry's SourceIp/SourceWildcard and DestIp/DestWildcard fields are passed as the MAC
        ' pattern and mask for this list type.
        If Is_MAC_Covered_In_Access_List(packet.layer2_address, router.Switch.mac_access_lists(access_num).Entries.ElementAtOrDefault(i).SourceIp, router.Switch.mac_access_lists(access_num).Entries.ElementAtOrDefault(i).SourceWildcard) Then
          If Is_MAC_Covered_In_Access_List(packet.layer2_dest_mac, router.Switch.mac_access_lists(access_num).Entries.ElementAtOrDefault(i).DestIp, router.Switch.mac_access_lists(access_num).Entries.ElementAtOrDefault(i).DestWildcard) Then

            If router.Switch.mac_access_lists(access_num).Entries.ElementAtOrDefault(i).PermitOrDeny = "PERMIT" Then
              found = True
            Else
              Access_List_Blocked_Packet = True
              Check_MAC_Access_Lists = "deny"
              Exit Function
            End If

          End If

        End If

        If found Then Exit For

      Next i


    End If


  End Function

  ''' <summary>
  ''' Accepts a comma-separated list of single VLANs and "low-high" ranges, e.g. "1,10-20", and
  ''' returns True for the first item containing the VLAN. Parse errors, such as a non-numeric item
  ''' or a value beyond Short range, are logged and yield False, even if a later item would have
  ''' matched.
  ''' </summary>
  Public Function isVlanInList(ByRef vlan As String, ByRef vlanlist As String) As Boolean
    Try
      Dim tempVLANNumber As Short
      Dim ubt, lbt As Short
      Dim k, p As Integer
      Dim temp2VLANNumber As Short
      Dim strArray() As String


      tempVLANNumber = CShort(vlan)

      strArray = Split(vlanlist, ",")
      For k = 0 To UBound(strArray)

        p = InStr(1, strArray(k), "-")

        If p > 0 Then
          'its a range
          lbt = CShort(Left(strArray(k), p - 1))
          ubt = CShort(Right(strArray(k), Len(strArray(k)) - p))

          temp2VLANNumber = tempVLANNumber
          ' Holds when lbt <= vlan <= ubt. For "10-20" and VLAN 15, 20-15=5 <= 10 and 15 <= 20, so
          ' it matches; VLAN 9 gives 11 > 10 and fails.
          If (ubt - temp2VLANNumber) <= (ubt - lbt) AndAlso temp2VLANNumber <= ubt Then
            'match
            Return (True)
          End If

        Else
          'just a single vlan
          If tempVLANNumber = CShort(strArray(k)) Then
            Return (True)
          End If
        End If

      Next k
    Catch ex As Exception
      LogError(ex.ToString, "Various_Functions::isVlanInList()")
    End Try

    Return (False)

  End Function

  ''' <summary>
  ''' Builds a label from the first NumberOfLettersToDisplay letters of the name plus its numeric
  ''' part.
  ''' </summary>
  Public Function getInterfaceNameShort2(ByRef InterfaceName As String, Optional ByVal NumberOfLettersToDisplay As Integer = 2) As String
    'This function will reduce veyr long interface names to short names so that they can be used
    'as refernces in the GUI so as to conserve real estate
    'There are 2 types of names that need to be returned
    '1) a Serial interface name like Serial1/0
    '2) an ethernet interface name like FastEhternet1/0.1 or Ethernet1/0.100

    Dim i As Integer
    Dim ThisLetter As String

    Dim temp1Str As String
    Dim temp2Str As String

    Dim iStart As Integer
    Dim iStartDot As Integer

    ' iStart becomes the 1-based position of the first digit, or stays 0 if there is none.
    For i = 1 To Len(InterfaceName)

      ThisLetter = Mid(InterfaceName, i, 1)
      If IsNumeric(ThisLetter) Then

        iStart = i
        Exit For

      End If

    Next i

    iStartDot = InStr(1, InterfaceName, "/")

    If iStartDot <> 0 Then

      'for now lets just pick up the left 2 letter from the name
      'order to make the Ethernet interface names uniformly 4 characters

      temp1Str = Left(InterfaceName, NumberOfLettersToDisplay)
      ' Keeps the text from one character before the slash. For "Serial1/0" the slash is at 8, so
      ' Right(9 - 8 + 2) gives "1/0" and the result is "Se1/0".
      temp1Str = temp1Str & Right(InterfaceName, Len(InterfaceName) - iStartDot + 2)

    Else
      temp1Str = Left(InterfaceName, NumberOfLettersToDisplay)
      ' With no slash, keeps everything from the first digit: "Ethernet0" gives "Et" & "0" =
      ' "Et0". With no digit at all, iStart is 0 and the whole name is appended.
      temp1Str = temp1Str & Right(InterfaceName, Len(InterfaceName) - (iStart - 1))


    End If

    getInterfaceNameShort2 = temp1Str

  End Function

  Public Function getInterfaceNameShort(ByRef InterfaceName As String, Optional ByVal NumberOfLettersToDisplay As Integer = 2) As String
    'it is more important that the port names present consistently on User interfaces
    'the current change introduces an additional period in cases where the first letter in the
    'interface name is the same as the short form of it

    Dim InterfaceShortName As String
    InterfaceShortName = getInterfaceNameShort2(InterfaceName, NumberOfLettersToDisplay)

    ' For subinterface names, the first two letters of the original name are replaced by its first
    ' letter wherever they occur: "FastEthernet1/0.1" gives "Fa1/0.1", then "F1/0.1".
    If InStr(1, InterfaceShortName, ".") <> 0 Then
      InterfaceShortName = Replace(InterfaceShortName, Left(InterfaceName, 2), Left(InterfaceName, 1))
    End If

    getInterfaceNameShort = InterfaceShortName

  End Function

  ''' <summary>
  ''' Compares both addresses as numbers via Convert_Dotted_Decimal_Integer; on a tie the second
  ''' address is returned.
  ''' </summary>
  Public Function returnHigherIPAddress(ByVal ipaddress1 As String, ByVal ipaddress2 As String) As String

    Dim ip1 As Double
    Dim ip2 As Double

    ip1 = Convert_Dotted_Decimal_Integer(ipaddress1)
    ip2 = Convert_Dotted_Decimal_Integer(ipaddress2)

    If ip1 > ip2 Then
      returnHigherIPAddress = ipaddress1
    Else
      returnHigherIPAddress = ipaddress2
    End If

  End Function

  ''' <summary>
  ''' Adds a stream address to temp_router's PC list unless an equal trimmed entry exists. The array
  ''' grows by one with slot 0 unused, so stream n sits at index n.
  ''' </summary>
  Public Sub addMulticastStream(ByRef ipadd As String)

    Dim i As Short
    For i = 1 To temp_router.PC.multicast_streams_num_of
      If temp_router.PC.multicast_streams(i) = Trim(ipadd) Then
        Exit Sub
      End If
    Next
    temp_router.PC.multicast_streams_num_of = temp_router.PC.multicast_streams_num_of + 1
    ReDim Preserve temp_router.PC.multicast_streams(temp_router.PC.multicast_streams_num_of)
    temp_router.PC.multicast_streams(temp_router.PC.multicast_streams_num_of) = ipadd

  End Sub

  ''' <summary>
  ''' Removes the first matching stream by shifting later entries down one slot, then shrinks the
  ''' count and the array; an unknown address leaves the list untouched.
  ''' </summary>
  Public Sub removeMulticastStream(ByRef ipadd As String)

    Dim i As Short, j As Short
    Dim found As Boolean
    For i = 1 To temp_router.PC.multicast_streams_num_of
      If temp_router.PC.multicast_streams(i) = Trim(ipadd) Then
        found = True
        j = i
        Exit For
      End If
    Next
    If found Then
      For i = j To temp_router.PC.multicast_streams_num_of - 1
        temp_router.PC.multicast_streams(i) = temp_router.PC.multicast_streams(i + 1)
      Next
      temp_router.PC.multicast_streams_num_of = temp_router.PC.multicast_streams_num_of - 1
      ReDim Preserve temp_router.PC.multicast_streams(temp_router.PC.multicast_streams_num_of)
    End If
  End Sub

  ''' <summary>
  ''' ByRef: the caller's argument is left trimmed and lower-cased. Returns True only for a
  ''' three-letter English month abbreviation; anything else leaves the default False.
  ''' </summary>
  Public Function is_Valid_Short_Month(ByRef strMonth As String) As Boolean

    Dim t As Integer
    Dim tempMonth(12) As String


    strMonth = LCase(Trim(strMonth))
    tempMonth(1) = "jan"
    tempMonth(2) = "feb"
    tempMonth(3) = "mar"
    tempMonth(4) = "apr"
    tempMonth(5) = "may"
    ' The short form accepts "jun" and "jul", not "june" or "july".
    tempMonth(6) = "jun"
    tempMonth(7) = "jul"
    tempMonth(8) = "aug"
    tempMonth(9) = "sep"
    tempMonth(10) = "oct"
    tempMonth(11) = "nov"
    tempMonth(12) = "dec"


    ' Index 0 of tempMonth is never filled, so the scan runs from 1 to 12.
    t = 1

    Do

      If strMonth = tempMonth(t) Then
        is_Valid_Short_Month = True
        Exit Function
      End If

      t = t + 1

      If t > 12 Then
        Exit Do
      End If

    Loop

  End Function


  ''' <summary>
  ''' Same scan as is_Valid_Short_Month but with full month names; it also rewrites the caller's
  ''' argument to trimmed lower case.
  ''' </summary>
  Public Function is_Valid_Month(ByRef strMonth As String) As Boolean

    Dim t As Integer
    Dim tempMonth(12) As String

    strMonth = LCase(Trim(strMonth))
    tempMonth(1) = "january"
    tempMonth(2) = "february"
    tempMonth(3) = "march"
    tempMonth(4) = "april"
    tempMonth(5) = "may"
    tempMonth(6) = "june"
    tempMonth(7) = "july"
    tempMonth(8) = "august"
    tempMonth(9) = "september"
    tempMonth(10) = "october"
    tempMonth(11) = "november"
    tempMonth(12) = "december"

    t = 1

    Do
      If strMonth = tempMonth(t) Then
        is_Valid_Month = True
        Exit Function
      End If

      t = t + 1

      If t > 12 Then
        Exit Do
      End If
    Loop

  End Function

  ''' <summary>
  ''' Expects at least three colon-separated fields (hours:minutes:seconds); fewer fields make the
  ''' indexing throw. With Option Strict Off each field is converted to a number for the
  ''' comparisons, so a non-numeric field also throws.
  ''' </summary>
  Function is_Valid_Time(ByRef StrTime As String) As Boolean

    Dim TimeSplit() As String

    TimeSplit = Split(StrTime, ":")

    ' Hours are accepted from 0 through 24, minutes and seconds from 0 through 59.
    If TimeSplit(0) <= 24 And TimeSplit(0) >= 0 Then
      If TimeSplit(1) < 60 And TimeSplit(1) >= 0 Then
        If TimeSplit(2) < 60 And TimeSplit(2) >= 0 Then
          is_Valid_Time = True
        End If
      End If
    End If

  End Function

  ''' <summary>
  ''' Shuffles in place. Walking Slot down from the last index, it swaps each slot with a random
  ''' index in 0..Slot, since Items shrinks by one per pass.
  ''' </summary>
  Public Sub LongArrayShuffle(ByRef arrayToShuffle() As Integer)
    Dim Slot, Temp As Integer
    Dim Low, Items As Integer
    Low = LBound(arrayToShuffle)
    Items = UBound(arrayToShuffle) + 1

    ' Reseeds Rnd from the system timer on each call.
    Randomize()

    For Slot = UBound(arrayToShuffle) To 0 Step -1
      Dim Dest As Integer
      Dest = CInt(Low + Int(Rnd() * Items))
      Temp = arrayToShuffle(Slot)
      arrayToShuffle(Slot) = arrayToShuffle(Dest)
      arrayToShuffle(Dest) = Temp
      Items = Items - 1
    Next
  End Sub

  ''' <summary>
  ''' Returns the first interface, in index order over physical then created interfaces, whose
  ''' subnet contains the address; 0 means none.
  ''' </summary>
  Public Function Find_outgoing_interface_for_ip(ByRef ipadd As String) As Short

    ' Checks routing table for best (longest) match, and returns receiving interface.
    ' If no success, returns 0.

    Dim i As Integer
    Dim temp_ip As String
    Dim temp_mask As String

    ' A colon marks an IPv6 address, and then only interfaces with IPv6 addresses are compared.
    If InStr(1, ipadd, ":") <> 0 Then

      For i = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces

        If InStr(1, temp_router.interface(i).ip_Address, ":") <> 0 Then

          temp_ip = temp_router.interface(i).ip_Address
          temp_mask = temp_router.interface(i).subnet_mask

          If temp_ip <> "" Then
            If Is_IPv6_Covered_In_subnet(ipadd, temp_ip, temp_mask) Then
              ' IPv6 matches return the interface's parent number, whereas IPv4 matches return the
              ' interface index itself.
              Return CShort(temp_router.interface(i).Parent_int_number)
            End If
          End If
        End If

      Next i

    Else
      'this is IP4
      For i = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces


        temp_ip = temp_router.interface(i).ip_Address
        temp_mask = temp_router.interface(i).subnet_mask

        If temp_ip <> "" Then
          If Is_IP_Covered_In_subnet(ipadd, temp_ip, temp_mask) Then
            Return CShort(i)
          End If
        End If

      Next i

    End If

  End Function


  ''' <summary>
  ''' Truncates or pads text to exactly Length characters, using only the first character of
  ''' characterToPad. For "left" (the default) or any unrecognized justification the padding goes
  ''' right of the text; for "right" it goes left; for "center" it is split.
  ''' </summary>
  Public Function Precision(ByVal unformattedString As String, ByVal Length As Integer, Optional ByVal justification As String = "Left", Optional ByVal characterToPad As String = " ") As String

    characterToPad = Mid(characterToPad, 1, 1)

    Dim extraLength As Short
    Dim indent As Short

    If Len(unformattedString) > Length Then
      Precision = Mid(unformattedString, 1, Length)
    Else
      extraLength = CShort(Length - Len(unformattedString))

      If LCase(justification) = "right" Then

        Precision = New String(CChar(characterToPad), extraLength) + unformattedString

      ElseIf LCase(justification) = "center" Then

        ' CShort rounds half to even, so 5 spare characters give an indent of 2 and 3 trailing,
        ' while 3 spare give 2 leading and 1 trailing.
        indent = CShort(extraLength / 2)
        extraLength = CShort(extraLength - indent)

        Precision = New String(CChar(characterToPad), indent) + unformattedString + New String(CChar(characterToPad), extraLength)


      Else

        Precision = unformattedString + New String(CChar(characterToPad), extraLength)


      End If

    End If

  End Function
  Public Function UnixTimeStamp() As Integer
    ' Seconds from DateSerial(1970, 1, 1) to the local current time, as NewDateDiff computes them
    ' with the "s" interval.
    Return CInt(NewDateDiff("s", DateSerial(1970, 1, 1), Now))  ' Converts dates into seconds passed since 1-1-1970.
  End Function

  Public Function UnixTimeStampMilliSecond() As Double

    ' Adds the current millisecond to the seconds value scaled to milliseconds; the two parts come
    ' from separate reads of the clock.
    UnixTimeStampMilliSecond = (UnixTimeStamp() * 1000.0) + Date.Now.Millisecond

  End Function

  Public Function IsStringEmpty(ByRef theString As String) As Boolean
    If Len(theString) = 0 Then
      IsStringEmpty = True
    Else
      IsStringEmpty = False
    End If
  End Function
  Public Function IsArrayEmpty(ByRef theArray As Object) As Boolean

    ' UBound raises on Nothing or a non-array. On Error Resume Next swallows that, and the nonzero
    ' Err.Number marks the array empty, as does an upper bound of -1 for a zero-length array.
    On Error Resume Next
    Err.Clear()

    Dim thisArraySize As Integer
    thisArraySize = UBound(theArray)
    If Err.Number Or thisArraySize = -1 Then
      IsArrayEmpty = True
    Else
      IsArrayEmpty = False
    End If

  End Function

  ''' <summary>
  ''' Uses decimal kilobits: 64 kilobits is 64,000 bits, or 8,000 bytes.
  ''' </summary>
  Public Function KilobitsToBytes(ByRef pkilobits As Double) As Double
    Dim tmp As Double
    tmp = pkilobits * 1000
    tmp = tmp / 8   '8 bits = 1 byte
    KilobitsToBytes = tmp
  End Function
  ''' <summary>
  ''' Inverse of KilobitsToBytes: 8,000 bytes gives 64 kilobits.
  ''' </summary>
  Public Function BytesToKilobits(ByRef pBytes As Double) As Double
    Dim tmp As Double
    tmp = pBytes * 8
    tmp = tmp / 1000
    BytesToKilobits = tmp
  End Function

  ''' <summary>
  ''' Returns the fraction 0.75 for every router and interface; both arguments are ignored.
  ''' </summary>
  Public Function GetInterfaceMaxReservedBandwidth(ByRef theRouter As router_type, ByVal intefaceNumber As Integer) As Double
    '75 percent is the default

    GetInterfaceMaxReservedBandwidth = 0.75 'The other 25 percent will be reserved for LSAs and OSPF Hello messages and RSVP i.e. routing messages

  End Function

  ''' <summary>
  ''' Matches case-insensitively on interface_name_pretty over the 1-based physical and created
  ''' interfaces, and returns the first matching index or -1.
  ''' </summary>
  Public Function GetInterfaceIndexFromInterfaceName(ByRef theRouter As router_type, ByVal theInterfacesName As String) As Integer
    Dim i As Integer
    GetInterfaceIndexFromInterfaceName = -1

    For i = 1 To theRouter.number_of_interfaces + theRouter.number_of_Created_Interfaces
      If UCase(theInterfacesName) = UCase(theRouter.interface(i).interface_name_pretty) Then
        GetInterfaceIndexFromInterfaceName = i
        Exit For
      End If
    Next
  End Function

End Module
End Namespace
