Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' Keeps records in memory and, while AutoWriteData is enabled, in an XML file at the given path,
''' until an upload succeeds. The file is read back when a cacher opens the same path.
''' </summary>
''' <typeparam name="T">The type of the records; it must be XML serializable.</typeparam>
Public MustInherit Class BaseSimpleCacher(Of T)
    Implements IOfflineDataCacher(Of T)

    Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(BaseSimpleCacher(Of T)))

    Private ReadOnly _Path As String

    ''' <summary>
    ''' The records not yet uploaded.
    ''' </summary>
    Protected _OfflineData As New List(Of T)

    ''' <summary>
    ''' When disabled, Upload sends nothing and the records stay cached.
    ''' </summary>
    Public Property AutoUpload As EnabledState

    ''' <summary>
    ''' When enabled, every Store writes the cache file.
    ''' </summary>
    Public Property AutoWriteData As EnabledState

    Public Event DataUploadStarted As EventHandler(Of OfflineDataEventArgs)

    Public Event DataUploadCompleted As EventHandler(Of UploadOfflineDataEventArgs)

    ''' <summary>
    ''' Creates the cacher and loads the records left in the file at path, if any. An unreadable
    ''' file is logged and the cache starts empty.
    ''' </summary>
    ''' <param name="path">The path to the cache file.</param>
    Sub New(ByVal path As String)
        _Path = path
        Try
            If File.Exists(path) Then
                Using stream = File.OpenRead(path)
                    _OfflineData = CType(New XmlSerializer(GetType(List(Of T))).Deserialize(stream), List(Of T))
                End Using
            End If
        Catch e As Exception
            Log.Error($"Cannot read the cache file '{path}'.", e)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the given records; True when the receiver took them all.
    ''' </summary>
    Protected MustOverride Function UploadData(ByVal data As IEnumerable(Of T)) As Boolean

    Public Sub Store(ByVal data As T) Implements IOfflineDataCacher(Of T).Store
        _OfflineData.Add(data)
        If AutoWriteData = EnabledState.Enabled Then WriteOfflineData()
    End Sub

    ''' <summary>
    ''' Uploads every cached record in one batch and erases the cache when it succeeds; on failure
    ''' the records stay cached for the next upload.
    ''' </summary>
    Public Sub Upload() Implements IOfflineDataCacher(Of T).Upload
        If AutoUpload = EnabledState.Disabled OrElse _OfflineData.Count = 0 Then Return

        Dim data As IEnumerable(Of T) = _OfflineData.ToList()
        OnDataUploadStarted(data)
        Dim result = UploadData(data)
        If result Then EraseOfflineData()
        OnDataUploadCompleted(data, result)
    End Sub

    Public Function GetCachedData() As IEnumerable(Of T) Implements IOfflineDataCacher(Of T).GetCachedData
        Return _OfflineData.ToList()
    End Function

    Public Sub EraseOfflineData() Implements IOfflineDataCacher(Of T).EraseOfflineData
        DeleteHardData(_Path)
        _OfflineData.Clear()
    End Sub

    Public Sub WriteOfflineData() Implements IOfflineDataCacher(Of T).WriteOfflineData
        If _OfflineData.Count > 0 Then WriteHardData(_Path, _OfflineData)
    End Sub

    Protected Sub OnDataUploadStarted(ByVal data As IEnumerable(Of T))
        RaiseEvent DataUploadStarted(Me, New OfflineDataEventArgs With {.Data = data.Cast(Of Object)().ToList()})
    End Sub

    Protected Sub OnDataUploadCompleted(ByVal data As IEnumerable(Of T), ByVal result As Boolean)
        RaiseEvent DataUploadCompleted(Me, New UploadOfflineDataEventArgs With {.Data = data.Cast(Of Object)().ToList(), .Result = result})
    End Sub

    ''' <summary>
    ''' Deletes the cache file, if it exists.
    ''' </summary>
    Protected Overridable Sub DeleteHardData(ByVal path As String)
        If File.Exists(path) Then File.Delete(path)
    End Sub

    ''' <summary>
    ''' Writes the records to the file at path as XML, replacing it.
    ''' </summary>
    Protected Overridable Sub WriteHardData(ByVal path As String, ByVal data As List(Of T))
        Using stream = File.Create(path)
            Call New XmlSerializer(GetType(List(Of T))).Serialize(stream, data)
        End Using
    End Sub

End Class
