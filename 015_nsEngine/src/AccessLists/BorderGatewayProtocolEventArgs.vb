Namespace AccessLists
Friend Class BasicEventArgs
    Inherits EventArgs

End Class

''' <summary>
''' Carries the previous and the new router ID; neither is set by a constructor, so both must be
''' assigned by the raiser.
''' </summary>
Friend Class RouterIdChangedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Gets or sets the old ID
    ''' </summary>
    ''' <remarks></remarks>
    Public Property OldRouterId As nsEngine.IPv4Address

    ''' <summary>
    ''' Gets or sets the new ID
    ''' </summary>
    ''' <remarks></remarks>
    Public Property NewRouterId As nsEngine.IPv4Address

End Class
End Namespace
