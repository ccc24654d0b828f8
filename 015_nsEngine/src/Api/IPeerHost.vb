Namespace Api
    ''' <summary>
    ''' A named BGP element (process, instance, peer, filter) that can be shut down and that builds
    ''' its show output.
    ''' </summary>
    Friend Interface IPeerHost
        ReadOnly Property Identifier As String
        Sub Terminate()
        Function GetOutputBuilderFactory() As RouteLookup.IRouteLookup
    End Interface
End Namespace
