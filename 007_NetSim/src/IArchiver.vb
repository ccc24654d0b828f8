''' <summary>
''' interface for archiver
''' </summary>
''' <remarks></remarks>
Public Interface IArchiver
    
    ''' <summary>
    ''' Takes the directory whose contents are archived and the archive file path to create.
    ''' </summary>
    Sub CreateFromDirectory(ByVal sourceDirectoryName As String, ByVal destinationFileName As String)

    ''' <summary>
    ''' Takes the archive file to unpack and the directory to unpack it into.
    ''' </summary>
    Sub ExtractToDirectory(ByVal sourceArchiveFileName As String, ByVal destinationDirectoryName As String)

End Interface
