''' <summary>
''' Common interface for any class that handles offline data caching.
''' </summary>
Public Interface IOfflineDataCacher(Of T)

    ''' <summary>
    ''' Returns the cached data.
    ''' </summary>
    ''' <returns>An enumerable set of the cached data.</returns>
    Function GetCachedData() As IEnumerable(Of T)

    ''' <summary>
    ''' Destroys the cached data and its cache file.
    ''' </summary>
    Sub EraseOfflineData()

    ''' <summary>
    ''' Persists the cached data, if any, to the backing file.
    ''' </summary>
    Sub WriteOfflineData()

    ''' <summary>
    ''' Uploads the offline queued data online.
    ''' </summary>
    Sub Upload()

    ''' <summary>
    ''' Stores the data provided to a cache (either in memory, or on disk). No uploading to a remote server is done.
    ''' </summary>
    ''' <param name="data">The data to store.</param>
    Sub Store(ByVal data As T)

End Interface
