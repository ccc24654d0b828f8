''' <summary>
''' Adds a Boolean Result to the offline data event arguments.
''' </summary>
Public Class UploadOfflineDataEventArgs
    Inherits OfflineDataEventArgs

    Public Property Result As Boolean

End Class
