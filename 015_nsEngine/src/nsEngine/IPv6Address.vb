' Holds one IPv6 address in two text forms. The constructor checks the input with
' Is_Valid_IPV6_Address, expands the part before any "/" into eight four-digit groups
' (mFullAddress), and then derives the compressed form (mAddress) from that full form. Comparison,
' GetBinary and the masking in IPv6Mask all work on the full form, while ToString and Clone use
' the short form. Hex digits keep the case they were given in, except in Ipv6_Binary_To_Hex, which
' uppercases its output.
#Region "---IMPORTS----------------------------------------------------"

Imports nsCommon
Imports nsEngine.ip_routines
Imports System.Text

#End Region

Namespace nsEngine
Public Class IPv6Address
    Inherits Object
    Implements ICloneable
    Implements IComparable
    Implements IIPAddress

    ''' <summary>
    ''' Compressed text built by Create_Short_IPv6_Address; ToString and ToString_Renamed(False)
    ''' return it.
    ''' </summary>
    Dim mAddress As String
    ''' <summary>
    ''' Expanded text: exactly eight colon-separated groups of four hex digits, with no prefix
    ''' length. This is the form that is compared and converted to bits.
    ''' </summary>
    Dim mFullAddress As String

    Sub New(ByVal pAddress As String)
        If IPv6Address.IsValidAddress(pAddress) Then
            ' Order matters: the full form must be stored first, because Create_Short_IPv6_Address
            ' reads mFullAddress rather than its argument.
            Me.mFullAddress = Me.Return_Full_ipv6_Address(Split(pAddress, "/")(0))
            Me.mAddress = Me.Create_Short_IPv6_Address(pAddress)
        Else
            ' Err.Raise reaches callers as an exception, and no field is set.
            Err.Raise(5, "IPv6Address::Initialize()", "Given value was not a valid IPv6 address.")
        End If
    End Sub


    ''' <summary>
    ''' This function determines whether a string input contains a valid IPv6 address.
    ''' </summary>
    ''' <param name="pAddress"></param>
    ''' <returns></returns>
    Public Shared Function IsValidAddress(ByVal pAddress As String) As Boolean
        Return Is_Valid_IPV6_Address(pAddress)
    End Function

    ''' <summary>
    ''' Expects exactly 128 characters. n walks 0, 4, ..., 124, which gives 32 four-character
    ''' slices, each passed to ip_routines.bin_to_hex. i counts the slices within a group, so a
    ''' colon goes in before every fifth slice and the result has eight groups.
    ''' </summary>
    Public Shared Function Ipv6_Binary_To_Hex(ByVal binaryIpv6 As String) As String
        Dim i As Integer
        If binaryIpv6.Length <> 128 Then
            Err.Raise(5, "IPv6Address::Ipv6_Binary_To_Hex()", "Ipv6 binary was not 128 bits")
            Return String.Empty
        End If
        Dim n As Integer
        Dim hex As New StringBuilder
        Try
            n = 0
            Do
                If i = 4 Then
                    hex.Append(":")
                    i = 0
                End If
                i = i + 1
                hex.Append(ip_routines.bin_to_hex(Mid(binaryIpv6, n + 1, 4)))
                n = n + 4
            Loop While n <= 124
        Catch ex As Exception
            ' Any exception is logged, and the partly built string is still returned.
            LogError(ex.Message, "Ipv6_binary_to_hex()")
        End Try
        Return hex.ToString().ToUpper()
    End Function

#Region "---ICLONEABLE-----------------------------------------------"

    ''' <summary>
    ''' Rebuilds the copy from the short text, so the copy is validated and expanded again by the
    ''' constructor.
    ''' </summary>
    Public Function Clone() As IPv6Address
        Return New IPv6Address(Me.mAddress)
    End Function

    Private Function IClone() As Object Implements System.ICloneable.Clone
        Return Me.Clone()
    End Function

#End Region

#Region "---ICOMPARABLE----------------------------------------------"

    ''' <summary>
    ''' Scans the full forms group by group and lets the first group whose text differs decide,
    ''' comparing that group as a hex value. For example, 2001:0DB8:... against 2001:0DB9:... stops
    ''' at the second group and returns -1. If all eight groups match, Exit Function returns the
    ''' default 0. Groups that differ only in letter case stop the scan but compare as equal.
    ''' </summary>
    Function CompareTo(ByRef pObject As IPv6Address) As Integer
        Dim adSplit As String()
        Dim comparerSplit As String()
        Dim nLoop As Integer
        Dim ADSection As Integer
        Dim NewSection As Integer
        Dim comparerAddress As String
        Dim ADAddress As String

        ADAddress = Me.mFullAddress
        ' The other address is read in its full form so that both sides split into eight groups.
        comparerAddress = pObject.ToString_Renamed(True)

        adSplit = Split(ADAddress, ":")
        comparerSplit = Split(comparerAddress, ":")
        nLoop = 0

        While adSplit(nLoop) = comparerSplit(nLoop)
            nLoop = nLoop + 1
            If nLoop > 7 Then Exit Function
        End While
        ADSection = CInt("&H" & adSplit(nLoop))
        NewSection = CInt("&H" & comparerSplit(nLoop))

        If ADSection < NewSection Then
            Return -1
        ElseIf ADSection > NewSection Then
            Return 1
        Else
            Return 0
        End If
    End Function

    Private Function IComparableCompareTo(ByVal pObject As System.Object) As Integer Implements System.IComparable.CompareTo
        Return Me.CompareTo(pObject)
    End Function

    Private Function IIPAddressCompareTo(ByRef pRhs As IIPAddress) As Integer Implements IIPAddress.CompareTo
        Return Me.CompareTo(pRhs)
    End Function

#End Region

    Public Function ToDecimal() As Double Implements IIPAddress.ToDecimal

    End Function

    ''' <summary>
    ''' Returns the short form of the address.
    ''' </summary>
    ''' <returns></returns>
    Public Function ToString_Renamed() As String Implements IIPAddress.ToString_Renamed
        Return ToString_Renamed(False)
    End Function

    Public Function ToString_Renamed(ByVal pReturnLong As Boolean) As String
        If pReturnLong = True Then
            Return Me.mFullAddress
        Else
            Return Me.mAddress
        End If
    End Function

    Public Overrides Function ToString() As String
        Return ToString_Renamed(False)
    End Function

    ''' <summary>
    ''' Produces the address as bits for prefix tests. Each full-form group is parsed as hex into an
    ''' Int64 and written in base 2. Each result is passed to CommonString.FormatString with width
    ''' 16 and fill "0", and the eight pieces are concatenated.
    ''' </summary>
    Friend Function GetBinary() As String
        Dim strv6bin(7) As String
        Dim v6dec() As String = Me.mFullAddress.Split(New Char() {":"c})
        For i As Integer = 0 To 7
            strv6bin(i) = CommonString.FormatString(Convert.ToString(Convert.ToInt64(v6dec(i), 16), 2), 16, "Right", "0")
        Next
        Return String.Join(String.Empty, strv6bin)
    End Function

    ''' <summary>
    ''' Static locals keep their values between calls and are shared by every caller; each call
    ''' assigns them before reading them. Only the text before any "/" is checked, and the prefix
    ''' length is not examined.
    ''' </summary>
    Private Shared Function Is_Valid_IPV6_Address(ByRef v6address As String) As Boolean
        Static ip_array() As String
        Static num_train As Short
        Static temp_array() As String
        Static v6prefix As String
        If v6address = "" Then
            Is_Valid_IPV6_Address = False
            Exit Function
        End If
        If InStr(1, v6address, "/") Then
            v6prefix = Left(v6address, InStr(1, v6address, "/") - 1)
        Else
            v6prefix = v6address
        End If
        ' Splitting on "::" tells the shapes apart. One piece means no compression, so exactly
        ' eight groups are required. Two pieces mean a single "::". More pieces mean "::" appeared
        ' twice, and the text is rejected.
        ip_array = Split(v6prefix, "::")
        If UBound(ip_array) = 0 Then
            ip_array = Split(v6prefix, ":")
            If UBound(ip_array) <> 7 Then
                Is_Valid_IPV6_Address = False
                Exit Function
            Else
                For num_train = 0 To 7
                    If validate_IPv6_Section(ip_array(num_train)) = False Then
                        Is_Valid_IPV6_Address = False
                        Exit Function
                    End If
                Next
            End If
        ElseIf UBound(ip_array) <> 1 Then
            Is_Valid_IPV6_Address = False
            Exit Function
        Else
            ' With "::", the groups on each side are counted and checked for hex characters.
            If UBound(Split(ip_array(0), ":")) + UBound(Split(ip_array(1), ":")) > 6 Then
                Is_Valid_IPV6_Address = False
                Exit Function
            End If
            temp_array = Split(ip_array(0), ":")
            For num_train = 0 To UBound(temp_array)
                If validate_IPv6_Section(temp_array(num_train)) = False Then
                    Is_Valid_IPV6_Address = False
                    Exit Function
                End If
            Next
            temp_array = Split(ip_array(1), ":")
            For num_train = 0 To UBound(temp_array)
                If validate_IPv6_Section(temp_array(num_train)) = False Then
                    Is_Valid_IPV6_Address = False
                    Exit Function
                End If
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns True when the section has at most four characters and every character is a hex
    ''' digit. An empty section also returns True because the loop never runs, so the empty sides
    ''' around "::" pass.
    ''' </summary>
    Private Shared Function validate_IPv6_Section(ByRef section As String) As Boolean
        Static n_Char As Short
        If Len(section) > 4 Then Return False
        For n_Char = 1 To Len(section)
            Select Case Asc(Mid(section, n_Char, 1))
                ' ASCII codes 48-57, 65-70 and 97-102 are '0'-'9', 'A'-'F' and 'a'-'f'. The empty
                ' Case accepts the character, and the loop goes on.
                Case 48 To 57, 65 To 70, 97 To 102
                Case Else
                    Return False
            End Select
        Next
        Return True
    End Function

    ''' <summary>
    ''' Expands the address by left-padding each group through Right("0000" &amp; group, 4). With
    ''' "::", the missing groups are counted from the digits present. For example, "2001:db8::1"
    ''' gives ":2001:0db8" and ":0001", and 12 digits / 4 = 3 groups. The loop then adds five
    ''' ":0000" groups, giving 2001:0db8:0000:0000:0000:0000:0000:0001.
    ''' </summary>
    Private Function Return_Full_ipv6_Address(ByRef Address As String) As String
        Dim num_sections As Short
        Dim Section_1 As String
        Dim Section_2 As String
        Dim n_section_2 As Short
        Dim ip_array() As String
        Dim return_string As String
        Dim temp_array() As String
        Dim temp_section As String
        ip_array = Split(Address, "::")
        If Address = "::" Then
            return_string = "0000:0000:0000:0000:0000:0000:0000:0000"
        ElseIf UBound(ip_array) = 0 Then
            ip_array = Split(Address, ":")
            If UBound(ip_array) > 6 Then
                For num_sections = 0 To 7
                    Section_1 = Section_1 & ":" & Right("0000" & ip_array(num_sections), 4)
                Next
                return_string = Right(Section_1, Len(Section_1) - 1)
            End If
        ElseIf UBound(ip_array) = 1 Then
            ' An empty side, as in "::1" or "1::", pads to one "0000" group and is counted, so it
            ' fills one of the eight slots and the total still reaches eight.
            temp_array = Split(ip_array(0), ":")
            For num_sections = 0 To UBound(temp_array)
                Section_1 = Section_1 & ":" & Right("0000" & temp_array(num_sections), 4)
            Next
            temp_array = Split(ip_array(1), ":")
            For num_sections = 0 To UBound(temp_array)
                Section_2 = Section_2 & ":" & Right("0000" & temp_array(num_sections), 4)
            Next
            n_section_2 = (Len(Replace(Section_1, ":", "")) + Len(Replace(Section_2, ":", ""))) / 4
            For num_sections = n_section_2 + 1 To 8
                temp_section = temp_section & ":0000"
            Next
            ' Right(..., Len - 1) drops the leading colon that the padding loop leaves on
            ' Section_1.
            return_string = Right(Section_1, Len(Section_1) - 1) & temp_section & Section_2
        Else
            return_string = -1
        End If
        Return return_string
    End Function

    ''' <summary>
    ''' Compresses the full form in two passes: first the longest run of zero groups becomes "::",
    ''' then leading zeros are stripped from each group. The argument itself is used only for "::"
    ''' and "::/0", which are returned unchanged.
    ''' </summary>
    Private Function Create_Short_IPv6_Address(ByRef ip As String) As String
        Dim return_string As String
        Dim n_char As Integer
        Dim next_char As String
        Dim n_zero As Short
        Dim N_Last_Zero As Short
        Dim N_Last_End_Zero As Short
        Dim T_Array() As String
        Dim n_array As Integer

        Dim current_best As Short
        Dim current_start As Short
        Dim has_current_best As Boolean
        If (ip = "::") Or (ip = "::/0") Then
            Return ip
        End If
        return_string = Me.mFullAddress
        ' n_zero counts zeros plus the colons between all-zero groups, N_Last_End_Zero marks where
        ' the current run began, and N_Last_Zero marks the latest colon. A colon reached fewer
        ' than four characters after the run start means the group was not all zeros, so the run
        ' start is cleared.
        For n_char = 1 To Len(return_string)
            next_char = Mid(return_string, n_char, 1)
            If next_char = "0" Then
                If N_Last_End_Zero = 0 Then N_Last_End_Zero = n_char
                n_zero = n_zero + 1
            ElseIf next_char = ":" Then
                If (n_char - N_Last_End_Zero) < 4 Then
                    N_Last_End_Zero = 0
                Else
                    If (n_zero > 0) Then
                        n_zero = n_zero + 1
                    End If
                End If
                N_Last_Zero = n_char
            Else
                ' A run counts only above 4, that is, longer than one zero group, so a lone 0000
                ' is never compressed. The subtraction removes the leading zeros of the group that
                ' ended the run. In 2001:0db8:0000:0000:0000:0000:0000:0001 the run starts at 11
                ' and n_zero reaches 28 at the "1" in position 39. Then 28 - (39 - 35) = 24, which
                ' is five groups plus four colons.
                If n_zero > 4 Then
                    n_zero = n_zero - (n_char - N_Last_Zero)
                    ' The strict comparison keeps the earliest of equally long runs.
                    If n_zero > current_best Then
                        current_best = n_zero
                        current_start = N_Last_End_Zero
                    End If
                End If
                N_Last_End_Zero = 0
                n_zero = 0
            End If

        Next
        ' A run still open after the loop reaches the last character, so the result ends in "::".
        If (n_zero > 4) Then
            If n_zero > current_best Then
                current_best = n_zero
                current_start = N_Last_End_Zero
                has_current_best = True
            End If
        End If
        If Not has_current_best Then
            ' current_start stays 0 when no run longer than one group was found, and the text is
            ' kept as it is.
            If current_start = 0 Then
                return_string = return_string
            Else
                ' Cuts out the run together with the colons on both sides of it. With start 11 and
                ' length 24, the pieces are the first 9 characters and the last 39 - 35 = 4,
                ' giving 2001:0db8::0001. A run starting at position 1 leaves an empty left piece.
                return_string = Left(return_string, Math.Max(0, current_start - 2)) & "::" & Right(return_string, Len(return_string) - (current_start + current_best))
            End If
        Else
            return_string = Left(return_string, Math.Max(0, current_start - 2)) & "::"
        End If

        ' Replacing ":000" before ":00" turns a group of 0001 into 1 and 0000 into 0 after a
        ' colon. For example, 2001:0db8::0001 becomes 2001:0db8::1.
        return_string = Replace(return_string, ":000", ":")
        return_string = Replace(return_string, ":00", ":")
        ' Without "::", one leading zero can remain, as in ":0db8". The lookahead drops it only
        ' when a hex digit follows, so a lone ":0" group survives.
        If InStr(1, return_string, "::") = 0 Then
            return_string = System.Text.RegularExpressions.Regex.Replace(return_string, ":0(?=[0-9A-Fa-f])", ":")
        Else
            ' With "::" present, the groups are handled one by one so the empty pieces around "::"
            ' stay. A group longer than one character that starts with 0 loses that 0, so 0db8
            ' becomes db8, giving 2001:db8::1.
            T_Array = Split(return_string, ":")
            For n_array = 0 To UBound(T_Array)
                If ((Len(T_Array(n_array)) > 1) And (Left(T_Array(n_array), 1) = "0")) Then
                    T_Array(n_array) = Replace(":" & T_Array(n_array), ":0", "")
                End If
            Next
            return_string = Join(T_Array, ":")
        End If
        ' The first group has no colon before it, so its leading zeros, up to three, are removed
        ' here.
        If (Left(return_string, 3) = "000") Then
            return_string = Right(return_string, Len(return_string) - 3)
        ElseIf (Left(return_string, 2) = "00") Then
            return_string = Right(return_string, Len(return_string) - 2)
        ElseIf (Left(return_string, 1) = "0") Then
            return_string = Right(return_string, Len(return_string) - 1)
        End If
        Return return_string
    End Function
End Class
End Namespace
