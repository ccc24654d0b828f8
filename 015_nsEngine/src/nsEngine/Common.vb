Option Strict On
Imports System.Windows.Forms

Namespace nsEngine
Module Common
#Region "Constants"
    Enum ChecksumMode
        Unchecked = 0
        Checked = 1
        ' Address family of an EIGRP process; an unset family reads as Unknown.
        Unknown = 0
        IPv4 = 4
        IPv6 = 6
        EIGRP = IPv4
        eigrp_ipv6 = IPv6
    End Enum
    Public Const LONGMAX As Integer = 2147483468
#End Region

    Private Sub Sleep(ByVal dwMilliseconds As Integer)
        Threading.Thread.Sleep(dwMilliseconds)
    End Sub
    'The risk with logging here is that everything goes into the app's event logs, which will get too big
    'Instead, I will log the errors to a local logfile
    Public Const NetSimLogPath As String = "Logs\NetSim.log"

#Region "CommonRoutines"
    ''' <summary>
    ''' Logs an error
    ''' </summary>
    ''' <param name="routineName">the name of the routine</param>
    ''' <param name="customError">A custom error to log</param>
    ''' <remarks></remarks>
    Public Sub NetSimLogError(ByVal routineName As String, Optional customError As String = "")
        If IsStringEmpty(customError) Then
            LogError(Err.Number & " - " & Err.Description, routineName)
        Else
            LogError(customError, routineName)
        End If

    End Sub
#End Region

    Public Function IPv4ToDecimal(pIPAddress As String) As Double
        Try
            Dim vArray() As String
            vArray = Split(pIPAddress, ".")
            If UBound(vArray) = 3 Then
                Return CDbl(vArray(3)) + CDbl(vArray(2)) * 256 + CDbl(vArray(1)) * 65536 + CDbl(vArray(0)) * 16777216
            End If
        Catch ex As Exception
            NetSimLogError("Common::IPv4ToDecimal()", ex.ToString)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Returns true if pAddressIP is covered by the wilcard made up of pWildcardIP and pWildcardMask
    ''' </summary>
    ''' <param name="pIPAddress"></param>
    ''' <param name="pWildcardIP"></param>
    ''' <param name="pWildcardMask"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsIPv4CoveredByWildcard(pIPAddress As String, pWildcardIP As String, pWildcardMask As String) As Boolean
        Dim counter As Integer
        Dim vIpDigits(), vWildcardIpDigits(), vWildcardMaskDigits() As String
        Try
            ' "any" is matched by exact text only, so it is checked before the string is split.
            If pWildcardIP = "0.0.0.0" And pWildcardMask = "255.255.255.255" Then
                'command ACL any matches any IP address
                Return True
            End If
            vIpDigits = Split(pIPAddress, ".")
            vWildcardIpDigits = Split(pWildcardIP, ".")
            vWildcardMaskDigits = Split(pWildcardMask, ".")
            'the wildcard mask used in ACLs is inverted compared to the masks used in routing tables and for subnetting
            'instead of having ones for the bits to be matched, it has zeros.
            'So a wildcard of 16.16.16.0 with inverted mask 0.0.0.255 corresponds to a standard ACL address of 16.16.16.0 255.255.255.0
            If UBound(vIpDigits) = 3 And UBound(vWildcardIpDigits) = 3 And UBound(vWildcardMaskDigits) = 3 Then
                For counter = 0 To 3
                    vWildcardMaskDigits(counter) = CStr(255 - CDbl(vWildcardMaskDigits(counter)))
                    If (CLng(vIpDigits(counter)) And CLng(vWildcardMaskDigits(counter))) = (CLng(vWildcardIpDigits(counter)) And CLng(vWildcardMaskDigits(counter))) Then
                        'no need to check the other parts if the host IP is different from the wilcard IP in the first parts according to the mask
                    Else
                        Return False
                    End If
                Next
                'if the code has come through here, then all the parts that have been match have been matched and the IPs match
                Return True
            Else
                ' Input that does not split into four parts on both sides never matches.
                Return False
            End If
        Catch ex As Exception
            NetSimLogError("IsIPv4CoveredByWildcard(...)", ex.ToString)
        End Try
        Return False
    End Function

#Region "FormatString"
    Public Function ConvertSubnetMaskToWildcardMask(pSubnet As String) As String
        Dim vBinDigit As String 'Binary digit
        Dim vDecStr As String 'Decimal String
        Dim X As Integer 'Loop Counter
        'Start with the first binary digit
        X = 1
        Do While X <= Len(pSubnet)
            'Get the next binary digit for the subnet mask
            vBinDigit = Mid(pSubnet, X, 1)
            'If the binary digit is not a period, store it in
            'the variable vDecStr.  Then check to make sure if the
            'program has reached a single component of the mask.
            If vBinDigit <> "." Then
                vDecStr = vDecStr & vBinDigit
            Else 'If it has
                'Convert the stored component
                'to its equivalent wildcard mask value
                vDecStr = CStr(255 - CShort(vDecStr))
                'Once this conversion is done add it to the
                'wildcard mask as one of the four dotted components
                ConvertSubnetMaskToWildcardMask = ConvertSubnetMaskToWildcardMask & vDecStr & "."
                'Reset the variable vDecStr
                vDecStr = ""
            End If
            'Increment the loop counter
            X = X + 1
        Loop
        'Now convert the last component of the subnet mask since
        'it doesn’t have a period afterwards.
        vDecStr = CStr(255 - CShort(vDecStr))
        'Once the conversion is complete add it to the wildcard mask
        ConvertSubnetMaskToWildcardMask = ConvertSubnetMaskToWildcardMask & vDecStr
    End Function
    ''' <summary>
    ''' Returns the broadcast address of a network based on subnet mask
    ''' </summary>
    ''' <param name="pNetworkOrIPAddress"></param>
    ''' <param name="pSubnetMask"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetBroadCastAddress(pNetworkOrIPAddress As String, pSubnetMask As String) As String
        Try
            Dim vIPaddressAsDecimal As Double
            Dim vInvertedSubnetAsDecimal As Double
            vIPaddressAsDecimal = IPv4ToDecimal(Return_IP_Subnet(pNetworkOrIPAddress, pSubnetMask))
            vInvertedSubnetAsDecimal = IPv4ToDecimal(ConvertSubnetMaskToWildcardMask(pSubnetMask))
            Return dec_to_ipv4(DoubleLogicalOr(vIPaddressAsDecimal, vInvertedSubnetAsDecimal))
        Catch ex As Exception
            NetSimLogError("Common::GetBroadCastAddress()", ex.ToString)
        End Try
        ' An empty string is returned when any step throws.
        Return String.Empty
    End Function
    Public Function GetDebugTime(Optional pMillisecond As String = "") As String
        ' When no millisecond text is given, Rand(999, 0) supplies one, so the fraction does not
        ' come from the clock.
        If IsStringEmpty(pMillisecond) Then
            pMillisecond = Rand(999, 0)
        End If
        Return "*" & TryFormat(Now, "mmm d hh:nn:ss") & "." & Precision(pMillisecond, 3, "Right", "0")
    End Function
#End Region

#Region "Pause"
    ''' <summary>
    ''' Waits while still pumping window messages, so event handlers can run during the pause. Timer
    ''' is cast to Single, so near the end of the day the readings are only good to about 1/128
    ''' second.
    ''' </summary>
    Public Sub Pause(ByVal SecsDelay As Single)
        Dim StartTime As Single
        Dim finishTime As Single

        StartTime = CSng(Microsoft.VisualBasic.DateAndTime.Timer)
        finishTime = StartTime + SecsDelay
        ' A zero or negative delay returns without waiting.
        Do While StartTime < finishTime
            'To stop the pause from using too many
            'resources - we call DoEvents each time to give
            'up control of the processor.
            Sleep(4) 'to stop from sleeping too short fraction of times
            Application.DoEvents()
            ' Timer counts seconds since midnight and drops back to 0 at midnight. For example, a
            ' start of 86399.5 with a 1-second delay finishes at 86400.5; after the wrap this
            ' becomes 0.5.
            If Microsoft.VisualBasic.DateAndTime.Timer < StartTime Then
                finishTime = finishTime - 86400 'subtract number of seconds for a day
            End If
            StartTime = CSng(Microsoft.VisualBasic.DateAndTime.Timer)
        Loop
    End Sub
#End Region

    ''' <summary>
    ''' Creates a random string of alphanumeric characters
    ''' All numbers, upper case letters, lower case letters and the underscore or 
    ''' hyphen are legal hostnames
    ''' This code will generate daughterboard names
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetRandomString(pSize As Integer) As String
        Dim vName As String
        Dim X As Integer
        'This variable will hold the ASCII values of permissible characters
        Dim Permitted(0 To 62) As Integer
        'The program will have to use numbers, uppercase and lowercase letters
        'Zero through 9 may be used if their ASCII codes are added 48,
        'uppercase letters are increased by 55 and lowercase letters are
        'increased by 61.
        'Digits range from 0 to 9
        Try
            For X = 0 To 9
                Permitted(X) = X + 48
            Next X
            'Letters range from 10 to 35
            For X = 10 To 35
                Permitted(X) = X + 55
            Next X
            'Letters range from 36 to 61
            For X = 36 To 61
                Permitted(X) = X + 61
            Next X
            For X = 1 To pSize
                ' CInt rounds Rnd*61, so indexes 0 and 61 come up half as often as the others, and
                ' index 62 is never used.
                vName = vName & Chr(Permitted(CInt(Rnd(1) * 61)))
            Next X
            Return vName
        Catch ex As Exception
            NetSimLogError("Common::GetRandomString()", ex.ToString)
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Searches from index 1, so entry 0 is never checked. Returns -1 when no name matches.
    ''' </summary>
    Public Function GetIndexOfPool(ByRef pPools() As Dhcp_Pool, pPoolName As String) As Integer
        Dim x As Integer
        ' Resume Next stays in force through the loop, so an error while reading an entry is
        ' skipped instead of raised.
        On Error Resume Next
        Dim gi As Integer = UBound(pPools)
        ' UBound on an uninitialized array raises error 9; treating that as 0 makes the loop run
        ' zero times.
        If Err.Number = 9 Then 'if the array is not initialized
            gi = 0
        End If
        Err.Clear()
        Dim vOutput As Integer = -1

        For x = 1 To gi
            If pPools(x).pool_name = pPoolName Then
                vOutput = x
                Exit For
            End If
        Next x
        Return vOutput
    End Function
    ''' <summary>
    ''' ORs bit by bit, taking powers of two from the high bit down. For example, 12 OR 10 gives 14.
    ''' Any fraction below 1 is dropped, and negative inputs contribute no bits.
    ''' </summary>
    Public Function DoubleLogicalOr(pFirst As Double, pSecond As Double) As Double
        Try
            Dim vMaxBit As Integer
            Dim vPower2 As Double
            Dim vFirstBit, vSecondBit As Boolean

            Dim vBruteSum As Double = 0
            ' 4294967295 is the largest 32-bit value, so smaller inputs only need bits 33 down to
            ' 0.
            If pFirst < 4294967295 And pSecond < 4294967295 Then
                vMaxBit = 33
            Else
                vMaxBit = 63
            End If

            For x = vMaxBit To 0 Step -1
                vPower2 = Math.Pow(2, x)
                vFirstBit = False
                vSecondBit = False
                If pFirst >= vPower2 Then
                    vFirstBit = True
                    pFirst = pFirst - vPower2
                End If
                If pSecond >= vPower2 Then
                    vSecondBit = True
                    pSecond = pSecond - vPower2
                End If
                If vFirstBit Or vSecondBit Then
                    vBruteSum = vBruteSum + vPower2
                End If
            Next x
            Return vBruteSum
        Catch ex As Exception
            NetSimLogError("Common::DoubleLogicalOr()", ex.ToString)
        End Try
        Return 0
    End Function
    Public Function IsNumericRange(ByVal pToValidate As String, pLowerBound As Integer, pUpperBound As Integer) As Boolean
        ' AndAlso keeps CInt away from non-numeric text. The bounds are inclusive. CInt rounds, so
        ' "3.6" is tested as 4, and a numeric string beyond Integer range throws.
        If IsNumeric(pToValidate) AndAlso (CInt(pToValidate) >= pLowerBound And CInt(pToValidate) <= pUpperBound) Then
            Return True
        End If
        Return False
    End Function
    Public Function IsYesAnswer(pAnswer As String) As Boolean
        ' Accepts any case of "y", "ye" and "yes". A Nothing answer throws.
        If pAnswer.ToLower = "y" OrElse pAnswer.ToLower = "ye" OrElse pAnswer.ToLower = "yes" Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function IsNoAnswer(pAnswer As String) As Boolean
        If pAnswer.ToLower = "n" OrElse pAnswer.ToLower = "no" Then
            Return True
        Else
            Return False
        End If
    End Function
End Module
End Namespace
