Namespace nsEngine
Partial Module CommonMath

    ''' <summary>
    ''' One hex digit, either case, to four binary digits: "a" gives "1010". Any other text gives "".
    ''' </summary>
    Function hex_to_bin(ByVal hexDigit As String) As String
        Dim value As Integer
        If Len(hexDigit) <> 1 OrElse Not Integer.TryParse(hexDigit, Globalization.NumberStyles.HexNumber, Nothing, value) Then Return ""
        Return Convert.ToString(value, 2).PadLeft(4, "0"c)
    End Function

    ''' <summary>
    ''' A number to binary digits, at least eight: 255 gives "11111111", 16 gives "00010000".
    ''' </summary>
    Function dec_to_bin(ByVal value As Integer) As String
        Return Convert.ToString(value, 2).PadLeft(8, "0"c)
    End Function
End Module
End Namespace
