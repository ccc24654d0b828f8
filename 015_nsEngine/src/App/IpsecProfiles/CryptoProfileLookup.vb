Namespace App.IpsecProfiles
    ''' <summary>
    ''' Finds the "crypto ipsec profile" of a device by name.
    ''' </summary>
    Friend Module CryptoProfileLookup
        ''' <summary>
        ''' The first profile with the name, compared case-sensitively; Nothing when none has it.
        ''' </summary>
        Public Function FindByName(ByVal profiles As IEnumerable(Of IpsecProfile), ByVal name As String) As IpsecProfile
            If profiles Is Nothing Then Return Nothing
            For Each profile As IpsecProfile In profiles
                If profile.GetName() = name Then Return profile
            Next
            Return Nothing
        End Function
    End Module
End Namespace
