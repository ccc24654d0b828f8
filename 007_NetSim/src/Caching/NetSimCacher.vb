' Single shared cache of NetSim statements built on DataCacherV2, kept in a file under the common
' application data Cache folder. GetInstance creates the one instance on first use after making
' sure the folder exists. The constructor ties automatic upload to the DataCachingEnabled user
' setting and keeps it in step through the PropertyChanged handler. Both upload methods point the
' inherited upload delegate at an UploadHelper built from the given user's credentials before
' sending.
Imports log4net
Imports Selnero.OfflineDataCache.TinCan
Imports Selnero.OfflineDataCache
Imports Selnero.Shared.Caching
Imports System.IO

Namespace Caching
Public Class NetSimCacher
    Inherits DataCacherV2(Of NetSimStatement)

    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(NetSimCacher))

    ''' <summary>
    ''' Endpoint name handed to every UploadHelper created here.
    ''' </summary>
    Private Const _LrsEndPointName As String = "HT2LabsLRS"

    ''' <summary>
    ''' The short filename of the cache data file
    ''' </summary>
    Private Const _Filename As String = "data"
    ''' <summary>
    ''' The folder under CurUserAppData where cached files are stored.
    ''' </summary>
    Private Const _Folder As String = "Cache"

    Private Shared _SingleInstance As NetSimCacher
    ''' <summary>
    ''' Held so the PropertyChanged handler can read the current DataCachingEnabled value.
    ''' </summary>
    Private _UserSettings As Settings


    Private Sub New(ByVal path As String)
        MyBase.New(path)
        _UserSettings = Settings.Default
        'subscribe to property changes
        AddHandler _UserSettings.PropertyChanged, AddressOf UserSettings_PropertyChanged
        'bind our autouploading property
        Me.AutoUpload = IIf(_UserSettings.DataCachingEnabled, EnabledState.Enabled, EnabledState.Disabled)
        ' AutoWriteData is enabled unconditionally; only AutoUpload follows the user setting.
        Me.AutoWriteData = EnabledState.Enabled
    End Sub

    Public Sub Upload(ByVal user As User)
        Dim UploadHelper As New UploadHelper(user.Email, user.Password, _LrsEndPointName)
        UploadStatementsFunc = AddressOf UploadHelper.UploadStatements
        MyBase.Upload()
    End Sub

    Public Sub UploadSingle(ByVal user As User, ByVal item As NetSimStatement)
        ' Built outside the Try, so a null user throws to the caller instead of being logged.
        Dim UploadHelper As New UploadHelper(user.Email, user.Password, _LrsEndPointName)

        Try
            If item IsNot Nothing Then
                UploadStatementsFunc = AddressOf UploadHelper.UploadStatements
                ' The item is wrapped in a one-element list so it goes through the same
                ' upload-started, UploadData and upload-completed sequence as a batch, with the
                ' completed flag taken from UploadData's result.
                Dim singleItem As IEnumerable(Of NetSimStatement) = New List(Of NetSimStatement)(New NetSimStatement(0) {item})

                OnDataUploadStarted(singleItem)

                If UploadData(singleItem) Then
                    OnDataUploadCompleted(singleItem, True)
                Else
                    OnDataUploadCompleted(singleItem, False)
                End If
            Else
                Log.Debug("Single item upload was nothing.")
            End If
        Catch ex As Exception
            Log.Error(ex)
        End Try
    End Sub

    Public Shared Function GetInstance() As NetSimCacher
        ' Creation is lazy; if the folder cannot be created the error is logged and the instance
        ' is still built on that path.
        If _SingleInstance Is Nothing Then
            Dim FolderPath = System.IO.Path.Combine(Common.MyCommonApplicationDataDirectory, _Folder)
            Dim Path As String = System.IO.Path.Combine(FolderPath, _Filename)
            Try
                If Not Directory.Exists(FolderPath) Then
                    Directory.CreateDirectory(FolderPath)
                End If
            Catch ex As Exception
                Log.Error($"Cannot create directory '{FolderPath}'.", ex)
            End Try
            _SingleInstance = New NetSimCacher(Path)
        End If

        Return _SingleInstance
    End Function

    Protected Overrides Sub DeleteHardData(path As String)
        Dim DestinationFile As String

        Try
            If IO.File.Exists(path) Then
                Dim PathInfo As New IO.FileInfo(path)

                ' The copy is named after the cache file with a _yyyy-MM-dd-HHmmss suffix taken
                ' from local time.
                DestinationFile = IO.Path.Combine(PathInfo.Directory.FullName, $"{PathInfo.Name}_{Date.Now.ToString("yyyy-MM-dd-HHmmss")}", PathInfo.Extension)

                If Not IO.File.Exists(DestinationFile) Then
                    WriteHardData(DestinationFile, _OfflineData)
                End If
            End If
        Catch ex As Exception
            Log.Error($"Cannot create directory '{DestinationFile}'.", ex)
        End Try

        ' Runs even when writing the copy failed, so the original is deleted either way.
        MyBase.DeleteHardData(path)
    End Sub

    Private Sub UserSettings_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case NameOf(_UserSettings.DataCachingEnabled)
                Me.AutoUpload = IIf(_UserSettings.DataCachingEnabled, EnabledState.Enabled, EnabledState.Disabled)
        End Select
    End Sub

End Class
End Namespace
