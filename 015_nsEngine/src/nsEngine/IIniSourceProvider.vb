Namespace nsEngine
    ''' <summary>
    ''' A source of topology INI data (a file or text in memory) read by section and key.
    ''' </summary>
    Public Interface IIniSourceProvider
        Function LoadFile(ByVal source As String) As Boolean
        Function ReadString(ByVal selection As String, ByVal key As String) As String
    End Interface
End Namespace
