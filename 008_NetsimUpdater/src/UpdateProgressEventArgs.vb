''' <summary>
''' Holds a file name, percent complete and message for download progress. Message is set only
''' through its property.
''' </summary>
Class UpdateProgressEventArgs
    Private _message As String
    Private _percentComplete As Integer
    Private _filename As String

    Public Property Filename As String
        Get
            Return _filename
        End Get
        Set(value As String)
            _filename = value
        End Set
    End Property

    Public Property PercentComplete As Integer

        Get
            Return _percentComplete
        End Get

        Set(value As Integer)
            _percentComplete = value
        End Set

    End Property

    Public Property Message As String
        Get
            Return _message
        End Get

        Set(value As String)
            _message = value
        End Set
    End Property

    ''' <summary>
    ''' Constructor used by webClients event Progress Changed.  
    ''' </summary>
    ''' <param name="FileName">the file name of the file being downloaded</param>
    ''' <param name="PercentComplete">the percent complete of the file download being tracked in eventArgs</param>
    Public Sub New(ByVal FileName As String, ByVal PercentComplete As String)
        _filename = FileName
        _percentComplete = CInt(PercentComplete)
    End Sub

End Class
