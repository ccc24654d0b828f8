Namespace AccessLists
    ''' <summary>
    ''' What an AS-path access-list entry does with a matching path.
    ''' </summary>
    Friend Enum AccessListAction As Integer
        Deny = 0
        Permit = 1
    End Enum
End Namespace
