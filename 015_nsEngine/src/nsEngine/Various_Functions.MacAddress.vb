Namespace nsEngine
Partial Module Various_Functions

    ''' <summary>
    ''' True for twelve hex digits, in any case, grouped with ".", "-" or ":" or not at all (e.g.
    ''' 0002.0003.aaaa). The address given is not changed.
    ''' </summary>
    Public Function IsMacAddressValid(ByVal pMacAddress As String) As Boolean
        If pMacAddress Is Nothing Then Return False
        Return ip_routines.Is_Mac_Address_Valid_CORRECT(pMacAddress)
    End Function

End Module
End Namespace
