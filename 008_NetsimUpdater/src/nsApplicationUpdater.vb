Imports NetsimUpdaterShared
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Windows.Forms
Imports log4net
Imports CytaFen
Imports System.Web
Imports System.Web.Services.Protocols

Public Class nsApplicationUpdater

    Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(nsApplicationUpdater))

    Private _url As String
    Private _applicationPath As String
    Private _commonAppDataPath As String
    Private _binEnvironmentVariable As String
    Private _CommonAppDataEnvironmentVariable As String
    Private _proxy As nsProxy
    Private _fileNameToFind As String
    Private WithEvents _CreateManifestWorker As System.ComponentModel.BackgroundWorker

    Private _fileCompareMethod As _fileCompareMethodEnum
    Private _manifestUrl As String
    Private _requireNewInstaller As Boolean = False
    Private _filesToUpdate As List(Of nsFileInfo)

#Region "Events"
    Public Event FileDownloadProgressChanged(ByVal percentProgress As Integer)
    Public Event FileDownLoadSizeChanges(ByVal fileDownloadSize As Long)
    Public Event FileDownloadError(ByVal ex As Exception)
    Public Event FileDownloadComplete()
    Public Event FileDownloadNameChanged(ByVal fileName As String)
    Public Event FileIntegrityCheckFailed(ByVal message As String)
    Public Event FilesToUpdateCountChanged(ByVal numberOfFilesToUpdate As Integer)
    Public Event PromptForNewInstaller()
#End Region

    Public Enum _fileCompareMethodEnum
        timestamp = 1
        hash = 2
        all = 3
        random = 4
    End Enum

    Private _processUpdatesAndRestart As Boolean
#Region "Properties"

    ReadOnly Property ProcessUpdatesAndRestart As Boolean
        Get
            Return _processUpdatesAndRestart
        End Get

    End Property

    'Read only
    ReadOnly Property FilesToUpdate As List(Of nsFileInfo)
        Get
            Return _filesToUpdate
        End Get

    End Property
    ''' <summary>
    ''' Sets or returns the URL to the manifest created by UpdaterService Web Service
    ''' </summary>
    ''' <value>String</value>
    ''' <returns></returns>
    ''' <remarks>This will likely be moved from this class in the future</remarks>
    Property ManifestURL As String
        Get
            Return _manifestUrl
        End Get
        Set(ByVal value As String)
            _manifestUrl = value
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the _fileCompareMethodEnum value associated with ApplicationUpdater class
    ''' </summary>
    ''' <value>_fileCompareMethodEnum</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property FileCompareMethod As _fileCompareMethodEnum
        Get
            Return _fileCompareMethod
        End Get
        Set(ByVal value As _fileCompareMethodEnum)
            _fileCompareMethod = value
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns a string value representing the BinEnvironmentalVariable.  This is set in the ApplicationUpdater class and used for building the manifest
    ''' For example, @BIN for the directory to the bin folder.
    ''' </summary>
    ''' <value>String</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property BinEnvironmentVariable As String
        Get
            Return _binEnvironmentVariable
        End Get
        Set(ByVal value As String)
            _binEnvironmentVariable = value
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns a string value representing the CommonAppDataEnvironmentVariable.  This is set in the ApllicationUpdater class and used for building the manifest
    ''' For example, @WINDCOM for C:\Windows\Common..
    ''' </summary>
    ''' <value>String</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property CommonAppDataEnvironmentVariable As String
        Get
            Return _CommonAppDataEnvironmentVariable
        End Get
        Set(value As String)
            _CommonAppDataEnvironmentVariable = value
        End Set
    End Property
    ''' <summary>
    ''' Sets and returns the URL used for retrieving the latest set of updates
    ''' </summary>
    ''' <value>String</value>
    ''' <returns></returns>
    ''' <remarks>For normal use, set the URL through the Settings.Designer.vb file in order to persist the changed value.  This can be done manually for testing purposes.</remarks>
    Property URL() As String
        Get
            Return _url
        End Get
        Set(ByVal Value As String)
            _url = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the path used to apply updates. For normal use, set the ApplicationPath through the Settings.Designer.vb file in order to persist the changed value.
    '''  This can be done manually for testing purposes.
    ''' </summary>
    ''' <value>String</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property ApplicationPath() As String
        Get
            Return _applicationPath
        End Get
        Set(ByVal Value As String)
            _applicationPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the path used to applies to the low level data files.  This will come from a Settings file for the specific application.
    ''' For example, this might be C:\Users\{username}\AppData\Roaming for VS08.
    ''' </summary>
    ''' <value>String</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property CommonAppDataPath() As String
        Get
            Return _commonAppDataPath
        End Get
        Set(value As String)
            _commonAppDataPath = value
        End Set
    End Property
    ''' <summary>
    ''' Sets/or returns the proxy information.  The proxy should be created and passed from SelneroUpdate if the proxy settings
    ''' were not determined automatically. If they were then this object can be null (default)
    ''' </summary>
    ''' <value>nsProxy</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Proxy() As nsProxy
        Get
            Return _proxy
        End Get
        Set(ByVal Value As nsProxy)
            _proxy = Value
        End Set
    End Property
#End Region

#Region "Download Update Methods"

    ''' <summary>
    ''' Checks the server side application manifest to determine if a new 'installer' is required prior to updating.  
    ''' If this is 'false' then the application can proceed down the normal update path, otherwise it must prompt the end-user to go to the website 
    ''' and download the newest version of the installer from the website.
    ''' </summary>
    ''' <param name="currentInstallerVersion"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Function RequireNewInstaller(ByVal currentInstallerVersion As Long) As Boolean
        Dim updaterService As New applicationupdates.ApplicationUpdates
        log.Debug(updaterService.Url)
        If Proxy IsNot Nothing Then
            updaterService.Proxy = Proxy.Proxy
        End If

        Return updaterService.RequireNewInstaller(currentInstallerVersion)
    End Function

    ''' <summary>
    ''' Output the list of files needing update to the log file.
    ''' </summary>
    ''' <param name="updateList"></param>
    ''' <remarks></remarks>
    Private Sub PrintUpdateListToLog(ByVal updateList As List(Of nsFileInfo))
        If updateList IsNot Nothing AndAlso updateList.Count > 0 Then
            For Each fi As nsFileInfo In updateList
                log.Info("Filename: " & fi.FileName)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sorts a list of updates returning a priority sorted list.
    ''' </summary>
    ''' <param name="updatelist"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SortUpdateList(ByVal updatelist As List(Of nsFileInfo)) As List(Of nsFileInfo)
        'Sort the files based on their update priority
        Dim sortedUpdateList As New List(Of nsFileInfo)
        If updatelist IsNot Nothing Then
            'add critical updates to the list first
            For i As Integer = nsFileInfo.updatePriorityEnum.critical To 0 Step -1
                For Each fi As nsFileInfo In updatelist
                    If fi.UpdatePriority = i Then
                        sortedUpdateList.Add(fi)
                    End If
                Next
            Next

            Return sortedUpdateList
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Downloads the set of NSDN updates specified in the supplied updateList.
    ''' </summary>
    ''' <param name="updateList"></param>
    ''' <remarks></remarks>
    Public Sub RetrieveUpdates(ByVal updateList As List(Of nsFileInfo))
        Dim serverURI As Uri
        Dim backupPath As String
        Dim pathToLocalFile As String
        Dim targetPath As String

        Dim isAUCUpdateNeeded As Boolean = False
        If updateList IsNot Nothing Then
            'Update filecount
            RaiseEvent FilesToUpdateCountChanged(updateList.Count - 1)

            For Each nsfi As nsFileInfo In updateList
                Try
                    Application.DoEvents()
                    serverURI = New Uri(nsfi.URL)
                    If nsfi.UpdatePriority = nsFileInfo.updatePriorityEnum.critical Then
                        pathToLocalFile = ExpandFilePath(nsfi.PathToFile) & ".u2"
                        isAUCUpdateNeeded = True
                    Else
                        pathToLocalFile = ExpandFilePath(nsfi.PathToFile) & ".nsfu"
                    End If

                    If Not IsPathInsideUpdateFolders(pathToLocalFile) Then
                        log.Info("Skipping update outside of the application folders: " & nsfi.PathToFile)
                        Continue For
                    End If

                    If DownloadFile(serverURI.ToString, pathToLocalFile) Then
                        If Not CheckFileIntegrity(nsfi, pathToLocalFile) Then
                            RaiseEvent FileIntegrityCheckFailed("File integrity check failed for " & pathToLocalFile)
                        Else
                            If nsfi.UpdatePriority <> nsFileInfo.updatePriorityEnum.critical Or nsfi.FileName = "Updates.Helper.exe" Then

                                If Not isAUCUpdateNeeded Or nsfi.FileName = "Updates.Helper.exe" Then
                                    Try
                                        targetPath = Path.GetDirectoryName(pathToLocalFile) & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(pathToLocalFile)

                                        backupPath = Path.GetDirectoryName(pathToLocalFile) & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(pathToLocalFile) & ".bak"

                                        If File.Exists(targetPath) Then
                                            If File.Exists(backupPath) Then
                                                File.SetAttributes(backupPath, FileAttributes.Normal)
                                                File.Delete(backupPath)
                                            End If

                                            File.SetAttributes(targetPath, FileAttributes.Normal)
                                            File.Copy(targetPath, backupPath)
                                            File.Delete(targetPath)
                                        End If
                                        Try
                                            File.Move(pathToLocalFile, targetPath)
                                            File.SetAttributes(backupPath, FileAttributes.Normal)
                                            File.Delete(backupPath)
                                        Catch ex As Exception
                                            log.Info(ex.ToString)
                                            If File.Exists(backupPath) Then
                                                File.Move(backupPath, targetPath)
                                            End If
                                        End Try
                                    Catch ex As Exception
                                        log.Info(ex.ToString)
                                    End Try

                                Else
                                    _processUpdatesAndRestart = True
                                    ProcessCriticalUpdates(True)
                                    System.Threading.Thread.Sleep(1000)
                                    Exit Sub
                                End If

                            End If

                        End If

                    End If

                Catch ex As Exception
                    log.Info(ex.ToString)
                End Try

            Next


            If isAUCUpdateNeeded Then
                _processUpdatesAndRestart = isAUCUpdateNeeded
                ProcessCriticalUpdates(True)
                System.Threading.Thread.Sleep(1000)
                Return
            End If

        Else
            RaiseEvent FilesToUpdateCountChanged(0)

        End If


        Application.DoEvents()


    End Sub

    Private Sub ProcessCriticalUpdates(ByVal restart As Boolean)

        Dim res As DialogResult
        Dim procStart As Process
        Dim psi As ProcessStartInfo = New ProcessStartInfo
        procStart = Nothing
        'Does version admin if it needs to.
        res = MessageBox.Show("One or more updates require the updater to pause and restart.  Click Ok to process these updates and restart the Selnero Updater application.", "Selnero Updater", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        If res = Windows.Forms.DialogResult.OK Then
            If Environment.OSVersion.Version.Major >= 6 Then
                psi.Verb = "runas"
            End If

            Try
                psi.Arguments = "/restart"
                psi.FileName = Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location) & Path.DirectorySeparatorChar & "Updates.Helper.exe"
                psi.WindowStyle = ProcessWindowStyle.Normal
                psi.UseShellExecute = True
            Catch ex As Exception
                log.Info("Could not set properties for processstartinfo")
                log.Debug(ex.ToString)
            End Try

            Try
                procStart = Process.Start(psi)

            Catch ex As Exception
                log.Info("Error launching Updates.Helper.exe. " & ex.ToString)
            End Try
            If procStart IsNot Nothing Then
                procStart.Dispose()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns a filepath that contains the ApplicationPath or CommonAppDataPath instead of the environmental variable.
    ''' </summary>
    ''' <param name="shortFilePath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ExpandFilePath(ByVal shortFilePath As String) As String
        If InStr(shortFilePath, CommonAppDataEnvironmentVariable) <> 0 Then
            'This is a common application data path
            Return Replace(shortFilePath, CommonAppDataEnvironmentVariable, CommonAppDataPath)

        ElseIf InStr(shortFilePath, BinEnvironmentVariable) <> 0 Then
            'this is a bin path
            Return Replace(shortFilePath, BinEnvironmentVariable, ApplicationPath)

        Else
            'this has already been 'expanded'
            Return shortFilePath
        End If

    End Function

    ''' <summary>
    ''' Verifies that the remote.nsfu and file we've just downloaded from the server are the same file.  This compares the actual
    ''' file hashes to make sure that they match. 
    ''' </summary>
    ''' <param name="nsfi"></param>
    ''' <param name="pathToLocalFile"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckFileIntegrity(ByVal nsfi As nsFileInfo, ByVal pathToLocalFile As String) As Boolean
        'When the actual file is downloaded, the hashes should be matching. Are the hashes for the file that was just downloaded
        'and the hash of the pathToLocalFile the same?   
        Dim hashLocalFile As String = nsFileInfo.getFileHash(pathToLocalFile)
        Dim fi As New FileInfo(pathToLocalFile)

        If hashLocalFile <> nsfi.Hash Then
            log.Info("File integrity check failed for " & pathToLocalFile & ".  Hash = " & hashLocalFile)
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Downloads a file directly into memory.
    ''' </summary>
    ''' <param name="URL"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DownloadFileBytes(ByVal URL As String) As Byte()

        Dim buffer(256) As Byte
        Dim Result() As Byte = New Byte() {0}
        Dim ms As New MemoryStream
        Dim ReadCount As Integer
        Dim DataStream As Stream
        Dim totalBytesDownloaded As Int32

        Try
            Dim request As WebRequest = WebRequest.Create(URL)
            If Proxy IsNot Nothing Then
                request.Proxy = Proxy.Proxy
            End If
            Dim myReponse As WebResponse = request.GetResponse
            DataStream = myReponse.GetResponseStream()
            Do
                ReadCount = DataStream.Read(buffer, 0, buffer.Length)
                ms.Write(buffer, 0, ReadCount)
                totalBytesDownloaded += ReadCount
                System.Threading.Thread.Sleep(0)
            Loop Until ReadCount = 0

            DataStream.Close()
            ms.Seek(0, 0)
            ReDim Result(ms.Length - 1)
            ms.Read(Result, 0, ms.Length)

            ms.Close()

        Catch ex As Exception
            log.Info("Problem downloading file " & URL & " :: " & ex.ToString)
            Result = Nothing
            If ms IsNot Nothing Then
                ms.Close()
            End If

            If DataStream IsNot Nothing Then
                DataStream.Close()
            End If

        End Try

        Return Result

    End Function
    ''' <summary>
    ''' Downloads a file from the bosonnetsim update server
    ''' </summary>
    ''' <param name="URL"></param>
    ''' <param name="PathToLocalFile"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DownloadFile(ByVal URL As String, ByVal PathToLocalFile As String) As Boolean
        Dim buffer(256) As Byte
        Dim fstream As FileStream
        Dim localFile As String
        Dim ReadCount As Integer
        Dim totalBytesDownloaded As Int32
        Dim myReponse As WebResponse = Nothing
        Try
            localFile = Path.GetFileNameWithoutExtension(PathToLocalFile)
            RaiseEvent FileDownloadNameChanged(localFile)

            If (Not Directory.Exists(Path.GetDirectoryName(PathToLocalFile))) Then
                Directory.CreateDirectory(Path.GetDirectoryName(PathToLocalFile))
            End If

            fstream = New FileStream(PathToLocalFile, FileMode.Create)

            Dim request As WebRequest = WebRequest.Create(URL)
            If Proxy IsNot Nothing Then
                request.Proxy = Proxy.Proxy
            End If
            myReponse = request.GetResponse
            RaiseEvent FileDownLoadSizeChanges((myReponse.ContentLength / 1000)) 'Total expected KB download
            Dim DataStream As Stream = myReponse.GetResponseStream()

            Do
                ReadCount = DataStream.Read(buffer, 0, buffer.Length)
                fstream.Write(buffer, 0, ReadCount)
                totalBytesDownloaded += ReadCount

                If myReponse.ContentLength < totalBytesDownloaded Then
                    RaiseEvent FileDownloadProgressChanged(100)
                Else
                    RaiseEvent FileDownloadProgressChanged((totalBytesDownloaded / myReponse.ContentLength * 100))
                End If

                System.Threading.Thread.Sleep(0)
            Loop Until ReadCount = 0

            DataStream.Close()
            fstream.Close()
            RaiseEvent FileDownloadComplete()

            Return True

        Catch ex As Exception
            If fstream IsNot Nothing Then
                fstream.Close()
                fstream = Nothing
            End If
            If myReponse IsNot Nothing Then
                myReponse.Close()
            End If
            RaiseEvent FileDownloadError(ex)

            Return False

        End Try

    End Function


#End Region

#Region "Create Files List Functions"
    Private Function createManifest_Async() As List(Of nsFileInfo)
        Return Nothing
    End Function

    Private Function createManifest() As List(Of nsFileInfo)
        'Creates a shared nsFileManifest that contains all the file information

        Dim fileList As New List(Of nsFileInfo)

        Dim nsFileInfoManifest As New NetsimUpdaterShared.nsFileManifest

        nsFileInfoManifest.PathToBinFolder = ApplicationPath
        nsFileInfoManifest.PathToCommonAppDataFolder = CommonAppDataPath
        nsFileInfoManifest.BinEnvironmentVariable = BinEnvironmentVariable
        nsFileInfoManifest.CommonAppDataEnvironmentVariable = CommonAppDataEnvironmentVariable

        fileList = nsFileInfoManifest.CreateManifest(New String() {ApplicationPath, CommonAppDataPath}, fileList)

        Return fileList
    End Function

    Private Function createServerManifest() As List(Of nsFileInfo)
        Dim serverFileList As New List(Of nsFileInfo)
        Dim manifest As New NetsimUpdaterShared.nsFileManifest
        Dim serverManiFestByteString() As Byte
        Try
            serverManiFestByteString = DownloadFileBytes(ManifestURL)

        Catch ex As Exception
            log.Info("Unable to download manifest file from " & ManifestURL & " :: " & ex.ToString)
        End Try

        If serverManiFestByteString IsNot Nothing Then
            serverFileList = manifest.deserializeXmlToList(serverManiFestByteString)
        End If

        Return serverFileList

    End Function

    ''' <summary>
    ''' Compares the current client manifest to the manifest available on the web server.
    ''' If the file hash or last update timestamp differs, then add these items to the return list.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateUpdateList() As List(Of nsFileInfo)
        'createManifest creates an xml document of the files that will need to be downloaded
        'and returns a list of nsFileInfo objects.

        Dim nsfi As nsFileInfo
        Dim localManifest As New List(Of nsFileInfo)
        Dim serverManifest As New List(Of nsFileInfo)
        Dim updateFiles As New List(Of nsFileInfo)

        'Return the current manifest from the client machine
        localManifest = createManifest()

        'Return the manifest from the server
        serverManifest = createServerManifest()

        'determine if there are any new files that exist on the server, but not on the client
        For Each fi As nsFileInfo In serverManifest
            _fileNameToFind = fi.PathToFile
            nsfi = localManifest.Find(AddressOf FindFileName)

            'This means the file exists on the server, but not on the client, so we need to update it
            If nsfi Is Nothing Then
                updateFiles.Add(fi)
            End If

        Next

        'determine if there are any files that need updated.
        For Each fi As nsFileInfo In localManifest

            _fileNameToFind = fi.PathToFile
            nsfi = serverManifest.Find(AddressOf FindFileName)

            If nsfi IsNot Nothing Then
                'Found a match, so now we need to see if we need to update it
                If FileCompareMethod = _fileCompareMethodEnum.timestamp Or FileCompareMethod = _fileCompareMethodEnum.all Then
                    If fi.ModifiedUTC <> nsfi.ModifiedUTC Then
                        'Files are not the same, so if we've already determined that 
                        If FileCompareMethod = _fileCompareMethodEnum.all Then
                            If fi.Hash <> nsfi.Hash Then
                                updateFiles.Add(nsfi)
                            End If

                        Else
                            'This is strictly checks to see if the dates are different.
                            updateFiles.Add(nsfi)

                        End If
                    End If


                Else
                    If fi.Hash <> nsfi.Hash Then
                        updateFiles.Add(nsfi)
                    End If

                End If
            End If
            Application.DoEvents()

        Next

        If updateFiles IsNot Nothing Then
            log.Debug("updatefiles obj is not null")
            If updateFiles.Count > 0 Then
                log.Debug("some files need updating")

                Try
                    Dim serializedUpdatedList As String = SerializeObject(updateFiles)
                    Dim uniqueKey As Byte() = NativeMethods.getUniqueKey()
                    Dim uniqueKeyStr As String
                    If uniqueKey IsNot Nothing Then
                        uniqueKeyStr = convertUniqueKeyToString(uniqueKey)
                    End If
                    Dim updaterService As New applicationupdates.ApplicationUpdates
                    If Me.Proxy IsNot Nothing Then
                        updaterService.Proxy = Me.Proxy.Proxy
                    End If

                    If updaterService.CreateLocalizedManifest(serializedUpdatedList, uniqueKeyStr) Then
                        FileCompareMethod = _fileCompareMethodEnum.random
                    End If
                Catch ex As Exception
                    log.Debug("err: " & ex.ToString)
                End Try

            End If
        End If


        'find the updater package.
        nsfi = localManifest.Find(AddressOf FindUpdater)

        'Sort the list by priority so the most important files are downloaded first.
        updateFiles = SortUpdateList(updateFiles)

        _filesToUpdate = updateFiles
        'Return the list of files to download so that we can create a dialog 
        'to download the files, just in case they don't want them updated automatically.
        Return updateFiles

    End Function

#End Region

#Region "Helper Functions"
    Private Function FindFileName(ByVal nsfi As nsFileInfo)

        If nsfi.PathToFile.ToLower = _fileNameToFind.ToLower Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Serializes the object used to store the arguments for transmission to the webserver
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SerializeObject(ByVal obj As Object) As String

        Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim ms As New MemoryStream
        Dim serializedObject As String

        Try
            bf.Serialize(ms, obj)
            serializedObject = Convert.ToBase64String(ms.ToArray())
        Catch ex As Exception
            serializedObject = ex.ToString
        Finally
            ms.Close()
        End Try

        Return serializedObject

    End Function
    ''' <summary>
    ''' Converts a Unique Key from from a Byte into a String.
    ''' </summary>
    ''' <param name="uniqueKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsPathInsideUpdateFolders(ByVal fullPath As String) As Boolean
        Dim target As String = Path.GetFullPath(fullPath)
        For Each baseFolder As String In New String() {ApplicationPath, CommonAppDataPath}
            Dim root As String = Path.GetFullPath(If(String.IsNullOrEmpty(baseFolder), ".", baseFolder))
            If Not root.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                root &= Path.DirectorySeparatorChar
            End If
            If target.StartsWith(root, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Function convertUniqueKeyToString(uniqueKey As Byte()) As String
        Dim uniqueKeyString As String = String.Empty
        Dim byteValue As Byte
        For Each byteValue In uniqueKey
            uniqueKeyString = uniqueKeyString + String.Format("{0:x2}", byteValue)
        Next
        Return uniqueKeyString
    End Function

#End Region


    Public Sub New()
        'default construction for this class
        FileCompareMethod = _fileCompareMethodEnum.all
        InitializeBackgroundWorkers()

    End Sub

    Private Sub InitializeBackgroundWorkers()
        _CreateManifestWorker = New System.ComponentModel.BackgroundWorker
        _CreateManifestWorker.WorkerReportsProgress = True
        _CreateManifestWorker.WorkerSupportsCancellation = True
    End Sub

    Private Sub _CreateManifestWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles _CreateManifestWorker.DoWork

    End Sub

    Private Function FindUpdater(ByVal nsfi As nsFileInfo)
        If nsfi.FileName = "Updates.Helper.exe" Then
            Return True
        Else
            Return False
        End If

    End Function


End Class
