''' <summary>
''' Event arguments that carry a set of cached items, typed as plain objects.
''' </summary>
Public Class OfflineDataEventArgs
    Inherits EventArgs

    Public Property Data As IEnumerable(Of Object)

End Class
