Imports Selnero.Engine
Imports Selnero.OfflineDataCache
Imports Selnero.Shared.Caching
Imports log4net

Namespace Caching
    Partial Public Class NetSimCacher
        Inherits Selnero.OfflineDataCache.TinCan.DataCacherV2(Of NetSimStatement)

#Region "Constructors"

        ''' <summary>
        ''' Private so GetInstance is the only way to build the cacher. The handler keeps AutoUpload
        ''' in step with the DataCachingEnabled setting for the life of this instance.
        ''' </summary>
        Private Sub New(path As String)

            MyBase.New(path)
            _UserSettings = UserSettings.GetUserSettings()
            AddHandler _UserSettings.PropertyChanged, AddressOf UserSettings_PropertyChanged

            ' AutoUpload starts from the user's current choice. AutoWriteData is always enabled,
            ' so statements are written to the local cache file whether or not uploading is
            ' allowed.
            MyBase.AutoUpload = IIf(_UserSettings.DataCachingEnabled, EnabledState.Enabled, EnabledState.Disabled)
            MyBase.AutoWriteData = EnabledState.Enabled

        End Sub

#End Region

#Region "Members"

#End Region

#Region "Methods"


        ''' <summary>
        ''' Performs upload activity.
        ''' </summary>
        ''' <param name="user">The user.</param>
        Public Sub Upload(user As User)
            ' A new helper is built on each call from the user's current email and password, so
            ' changed credentials apply to the next upload.
            Dim uploadHelper As New UploadHelper(user.Email, user.Password, _LrsEndPointName)

            'Overriding the UploadStatementsFunc to provide the best combination of force, offset, and created tincan statements as well as the actual httpclient used to upload.
            MyBase.UploadStatementsFunc = AddressOf uploadHelper.UploadStatements

            ' The base Upload uses UploadStatementsFunc, so the assignment above must come first.
            MyBase.Upload()
        End Sub

        ''' <summary>
        ''' Uploads a single data item to the LRS.
        ''' </summary>
        ''' <param name="item"></param>
        Public Sub UploadSingle(user As User, item As NetSimStatement)
            ' Uploads only the given item, as a one-item list. The start and completed events are
            ' raised with that list, and completion reports whether UploadData returned True. This
            ' also replaces UploadStatementsFunc for later uploads. Exceptions are logged and
            ' never reach the caller.
            Dim uploadHelper As New UploadHelper(user.Email, user.Password, _LrsEndPointName)
            Try
                If item IsNot Nothing Then
                    'Overriding the UploadStatementsFunc to provide the best combination of force, offset, and created tincan statements as well as the actual httpclient used to upload.

                    MyBase.UploadStatementsFunc = AddressOf uploadHelper.UploadStatements
                    Dim cache = New List(Of NetSimStatement) From {item}
                    Me.OnDataUploadStarted(cache)
                    If Me.UploadData(cache) Then
                        'push or report success.
                        Me.OnDataUploadCompleted(cache, True)
                    Else
                        'report failure.
                        Me.OnDataUploadCompleted(cache, False)
                    End If
                Else
                    ' A Nothing item raises no upload events.
                    Log.Debug("Single item upload was nothing.")
                End If
            Catch ex As Exception
                Log.Error(ex)
            End Try
        End Sub


        ''' <summary>
        ''' Gets the cacher instance.
        ''' </summary>
        ''' <returns>Return the single instance of this class.</returns>
        Public Shared Function GetInstance() As NetSimCacher

            ' The instance is created on the first call. Later calls return the same instance, so
            ' the folder and path are fixed from then on.
            If _SingleInstance Is Nothing Then

                Dim folder = IO.Path.Combine(Common.MyCommonApplicationDataDirectory, _Folder)
                Dim path As String = IO.Path.Combine(folder, _Filename)
                ' A failure to create the folder is only logged. The cacher is still constructed
                ' with the path.
                Try
                    If Not IO.Directory.Exists(folder) Then
                        IO.Directory.CreateDirectory(folder)
                    End If
                Catch ex As Exception
                    Log.Error(String.Format("Cannot create directory '{0}'.", folder), ex)
                End Try

                _SingleInstance = New NetSimCacher(path)
            End If

            Return _SingleInstance

        End Function

        ''' <summary>
        ''' Before the base deletes the cache file, the in-memory offline data is written to a
        ''' timestamped copy. If that copy fails, the error is logged and deletion still goes ahead.
        ''' </summary>
        Protected Overrides Sub DeleteHardData(path As String)
            Dim newPath As String
            Try
                If IO.File.Exists(path) Then
                    Dim fi = New IO.FileInfo(path)
                    newPath = IO.Path.Combine(fi.Directory.FullName, fi.Name & "_" & DateTime.Now.ToString("yyyy-MM-dd-HHmmss"), fi.Extension)

                    ' An existing copy with the same name is never overwritten.
                    If Not IO.File.Exists(newPath) Then
                        WriteHardData(newPath, _OfflineData)
                    End If
                End If
            Catch ex As Exception
                Log.Error(String.Format("Cannot create directory '{0}'.", newPath), ex)
            End Try
            MyBase.DeleteHardData(path)
        End Sub

        ''' <summary>
        ''' Watches for settings of the user settings object when it changes.
        ''' </summary>
        ''' <param name="sender">Unused.</param>
        ''' <param name="e">The object that triggered this event.</param>
        Private Sub UserSettings_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
            ' Only DataCachingEnabled affects the cacher. Other setting changes are ignored.
            If e.PropertyName = "DataCachingEnabled" Then
                MyBase.AutoUpload = IIf(_UserSettings.DataCachingEnabled, EnabledState.Enabled, EnabledState.Disabled)
            End If
        End Sub

#End Region

    End Class
End Namespace
