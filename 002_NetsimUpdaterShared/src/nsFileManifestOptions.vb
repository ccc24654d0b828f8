''' <summary>
''' Holds options for building a manifest: whether an installer is required, and a list of entries
''' whose hashes, when matched case-insensitively during a scan, mark a scanned file CRITICAL.
''' </summary>
<Serializable()> _
Public Class nsFileManifestOptions

    Private _requireInstaller As Boolean
    ''' <summary>
    ''' Starts as an empty list, so a search on a fresh instance finds nothing instead of failing.
    ''' </summary>
    Private _criticalUpdates As New List(Of nsFileInfo)

    Public Property RequireInstaller As Boolean
        Get
            Return _requireInstaller
        End Get
        Set(value As Boolean)
            _requireInstaller = value
        End Set
    End Property

    Public Property CriticalUpdates As List(Of nsFileInfo)
        Get
            Return _criticalUpdates
        End Get
        Set(value As List(Of nsFileInfo))
            _criticalUpdates = value
        End Set
    End Property

End Class
