Imports System
Imports System.IO
Imports System.IO.Compression
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Text
Imports System.Security.Cryptography
''' <summary>
''' Scans the base directories into nsFileInfo entries, raises priorities, and serializes the list
''' for clients.
''' </summary>
Public Class nsFileManifest

    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger (GetType(nsFileManifest))

    Private _filelist As List(Of nsFileInfo)
    Private _pathToBinFolder As DirectoryInfo
    Private _pathToCommonAppDataFolder As DirectoryInfo
    Private _binEnvironmentVariable As String
    Private _CommonAppDataEnvironmentVariable As String
    Private _URLBase As String
    Private _options As nsFileManifestOptions
    Private _fileHashToFind As String
    Private _criticalFiles As List(Of String)

    Public Enum FileManifestErrorCodes
        AUTHENTICATION_FAILED = 1
        FILE_ACCESS_ERROR = 2
        MANIFEST_CREATE_ERROR = 3
        UNKNOWN_RESPONSE = 4
    End Enum

    Public Property CriticalFiles As List(Of String)
        Get
            Return _criticalFiles
        End Get
        Set(value As List(Of String))
            _criticalFiles = value
        End Set
    End Property

    Private Property FileList() As List(Of nsFileInfo)
        Get
            Return _filelist
        End Get
        Set(ByVal value As List(Of nsFileInfo))
            _filelist = value
        End Set
    End Property

    Public Property Options() As nsFileManifestOptions
        Get
            Return _options
        End Get
        Set(value As nsFileManifestOptions)
            _options = value
        End Set
    End Property

    Public Property URLBase() As String
        Get
            Return _URLBase
        End Get
        Set(ByVal value As String)
            _URLBase = value
        End Set
    End Property

    ''' <summary>
    ''' Both folder paths must be set before CreateManifest runs. Every scanned file reads them.
    ''' </summary>
    Public Property PathToBinFolder() As String
        Get
            Return _pathToBinFolder.FullName
        End Get
        Set(ByVal value As String)
            _pathToBinFolder = New DirectoryInfo(value)
        End Set
    End Property

    Public Property PathToCommonAppDataFolder() As String
        Get
            Return _pathToCommonAppDataFolder.FullName
        End Get
        Set(ByVal value As String)
            _pathToCommonAppDataFolder = New DirectoryInfo(value)
        End Set
    End Property

    Public Property BinEnvironmentVariable() As String
        Get
            Return _binEnvironmentVariable
        End Get
        Set(ByVal value As String)
            _binEnvironmentVariable = value
        End Set
    End Property

    Public Property CommonAppDataEnvironmentVariable()
        Get
            Return _CommonAppDataEnvironmentVariable
        End Get
        Set(ByVal value)
            _CommonAppDataEnvironmentVariable = value
        End Set
    End Property

    Public Function CreateSerializedManifest(ByVal baseDirectories() As String, ByVal filelist As List(Of nsFileInfo), Optional ByVal OnlyCriticalFiles As Boolean = False) As String
        Return CreateSerializedManifest(baseDirectories, filelist, Nothing, OnlyCriticalFiles)
    End Function

    ''' <summary>
    ''' Files are marked critical by hash inside CreateManifest and by path in MarkCriticalFiles.
    ''' The path marking runs after the OnlyCriticalFiles filter, so a file that is critical only by
    ''' path is not included when that flag is True.
    ''' </summary>
    Public Function CreateSerializedManifest(ByVal baseDirectories() As String, ByVal filelist As List(Of nsFileInfo), ByVal criticalFiles As List(Of nsFileInfo), Optional ByVal OnlyCriticalFiles As Boolean = False) As String
        ' PUBLIC ENTRY POINT TO CREATING A MANIFEST
        ' Create the manifest of nsFileInfo objects
        Dim manifest As List(Of nsFileInfo) = CreateManifest(baseDirectories, filelist, _
                                                             criticalFiles, OnlyCriticalFiles)
        ' Mark any of them as critical as specified in our options
        MarkCriticalFiles(manifest)
        ' Serialize the manifest to XML
        Dim serializedManifest As String = serializeListToXml(manifest)
        ' Return the XML
        Return serializedManifest
    End Function

    ''' <summary>
    ''' Matches the rewritten PathToFile, which starts with the environment variable, using an
    ''' exact, case-sensitive comparison. It only raises priority to CRITICAL and never lowers it.
    ''' </summary>
    Private Function MarkCriticalFiles(ByRef manifest As List(Of nsFileInfo))
        If Not _criticalFiles Is Nothing AndAlso Not _criticalFiles.Count = 0 Then
            For Each file As nsFileInfo In manifest
                If _criticalFiles.Contains(file.PathToFile) Then
                    file.UpdatePriority = nsFileInfo.updatePriorityEnum.CRITICAL
                End If
            Next
        End If
    End Function

    Public Function CreateManifest(ByVal baseDirectories() As String, ByVal filelist As List(Of nsFileInfo)) As List(Of nsFileInfo)
        Return CreateManifest(baseDirectories, filelist, Nothing, False)
    End Function

    ''' <summary>
    ''' Scanned files are appended to the caller's filelist, and that same list is returned. When
    ''' baseDirectories is empty, filelist comes back unchanged and criticalFiles is not applied.
    ''' </summary>
    Public Function CreateManifest(ByVal baseDirectories() As String, ByVal filelist As List(Of nsFileInfo), ByVal criticalFiles As List(Of nsFileInfo), ByVal OnlyCriticalFiles As Boolean) As List(Of nsFileInfo)

        Dim sourceList As New List(Of System.IO.DirectoryInfo)

        ' Validate input
        If baseDirectories.Count < 1 Then
            Return filelist
        End If
        For dirCount As Integer = 0 To baseDirectories.Count - 1
            sourceList.Add(New DirectoryInfo(baseDirectories(dirCount)))
        Next
        ' Get a list of files for each requested directory
        ' Do this recursively
        For Each dirinfo As DirectoryInfo In sourceList
            getDirectoriesRecursive(dirinfo, filelist)
        Next

        Dim criticalFile, file As nsFileInfo
        ' Matches entries by hash and copies the given priority, which may be any level. This
        ' applies to every entry in filelist, including ones passed in before the scan.
        If Not criticalFiles Is Nothing Then
            For Each criticalFile In criticalFiles
                For Each file In filelist
                    If file.Hash = criticalFile.Hash Then
                        file.UpdatePriority = criticalFile.UpdatePriority
                    End If
                Next
            Next
        End If

        ' Returns a new list. The caller's filelist still holds every entry.
        If OnlyCriticalFiles Then
            Dim temp As New List(Of NetsimUpdaterShared.nsFileInfo)
            For Each tmpFile In filelist
                If tmpFile.UpdatePriority = nsFileInfo.updatePriorityEnum.CRITICAL Then
                    temp.Add(tmpFile)
                End If
            Next
            Return temp
        End If

        Return filelist
    End Function

    ''' <summary>
    ''' Walks depth first. A directory's files are added before its subdirectories are scanned.
    ''' </summary>
    Private Sub getDirectoriesRecursive(dinfo As DirectoryInfo, ByRef flist As List(Of nsFileInfo))
        ' Call our function to populate the files list
        getFilesRecursive(dinfo, flist)
        ' Recurse subdirectories
        For Each dinner As DirectoryInfo In dinfo.GetDirectories
            getDirectoriesRecursive(dinner, flist)
        Next
    End Sub

    Private Sub getFilesRecursive(dinfo As DirectoryInfo, ByRef flist As List(Of nsFileInfo))
        ' First, iterate through the DirectoryInfo we were passed
        ' and make our nsFileInfo objects and such
        For Each finfo As FileInfo In dinfo.GetFiles

            ' A failure on one file is logged and skips only that file.
            Try
                Dim localFile = New nsFileInfo
                ' Set the values on the file object, this will be sent to client
                localFile.Version = New Version("1.0")
                localFile.FileName = finfo.Name
                localFile.Hash = nsFileInfo.getFileHash(finfo.FullName)
                localFile.UpdatePriority = nsFileInfo.updatePriorityEnum.NORMAL
                ' Uses the same thousand-byte rounding as getFileSize.
                localFile.FileSize = (finfo.Length) / 1000

                If Not Options Is Nothing Then
                    ' FindFileHash reads this field, so it must be set just before Find. Because
                    ' of this, one instance must not scan on two threads at once.
                    _fileHashToFind = localFile.Hash
                    Dim res = Options.CriticalUpdates.Find(AddressOf FindFileHash)
                    If Not res Is Nothing Then
                        localFile.UpdatePriority = nsFileInfo.updatePriorityEnum.CRITICAL
                    End If
                End If

                ' Figure out which environment variable to use, common or bin, and modify the path to file based 
                ' on that info. This is depending on which base directory the file was enumerated from.
                If finfo.FullName.Contains(_pathToBinFolder.FullName) Then
                    ' FullName = C:\Program Files\NetSim\bin\some-dll.dll
                    ' _binBinaryDirectory = C:\Program Files
                    ' _binEnvironmentVariable = %ProgramFiles%
                    ' _pathToBinFolder.Name (last component after last backslash) = NetSim
                    ' plan: %ProgramFiles% + \NetSim\some-dll.dll, where %ProgramFiles% maps to the
                    ' appropriate path on client machine, x86 or x64 program files. Current version only supports
                    ' setting the same path in common code for setting NetSim files since our only goal
                    ' is to have the same DIR structure on client as we have on the server. 
                    localFile.PathToFile = Replace(finfo.FullName, _pathToBinFolder.FullName, BinEnvironmentVariable)
                    ' Contains is a substring test, not a prefix test. For example, with bin
                    ' folder C:\srv\bin, the file C:\srv\bin\sub\x.dll gets the URL URLBase &
                    ' "bin/sub/x.dll". Any backslashes in URLBase also become "/".
                    localFile.URL = Replace(Replace(finfo.FullName, _pathToBinFolder.FullName, URLBase & _pathToBinFolder.Name), "\", "/")
                Else
                    ' Every file not matched as bin is treated as common app data. If its path is
                    ' under neither folder, Replace leaves the full local path as it is.
                    localFile.PathToFile = Replace(finfo.FullName, _pathToCommonAppDataFolder.FullName, CommonAppDataEnvironmentVariable)
                    localFile.URL = Replace(Replace(finfo.FullName, _pathToCommonAppDataFolder.FullName, URLBase & _pathToCommonAppDataFolder.Name), "\", "/")
                End If
                ' The date becomes a string in the current culture's format.
                localFile.ModifiedUTC = finfo.LastWriteTimeUtc
                ' Add the nsFileInfo object to our list
                flist.Add(localFile)
            Catch e As Exception
                log.Info(e.ToString)
            End Try
            ' Yield to other threads so the scan doesn't create
            ' a huge spike of I/O.
            Threading.Thread.Sleep(0)
        Next
    End Sub

    ''' <summary>
    ''' If serialization fails, the error is logged and whatever text was already written is
    ''' returned, which may be empty.
    ''' </summary>
    Private Function serializeListToXml(flist As List(Of nsFileInfo)) As String
        ' This will be the final string that we send to the client.
        Dim serializedXml As New StringBuilder
        ' Create the serializer, but first, we need to make sure we add the proper attributes
        ' required by nsFileInfo's IXmlSerializable interface.
        Dim serializer As XmlSerializer = New XmlSerializer(GetType(List(Of nsFileInfo)))
        ' Use our special writer that allows the proper xml encoding tag with UTF-8 support
        ' Otherwise, the default is UTF-16, which causes exceptions when it hits the .NET XML parser.
        Dim writer As New StringWriterWithEncoding(Encoding.UTF8)
        Try
            ' Serialize to our special writer
            serializer.Serialize(writer, flist)
        Catch e As Exception
            log.Info(e.ToString)
        End Try
        Return writer.ToString
    End Function

    Public Function deserializeXmlToList(serializedXml As Byte()) As List(Of nsFileInfo)
        Dim flist As New List(Of nsFileInfo)
        ' On failure this overload returns an empty list, not Nothing.
        Dim fileStream As New MemoryStream(serializedXml)
        Dim serializer As XmlSerializer = New XmlSerializer(GetType(List(Of nsFileInfo)))
        Dim streamReader As StreamReader = New StreamReader(fileStream)
        ' Set the position if it's been moved
        fileStream.Seek(0, SeekOrigin.Begin)
        ' Usefull for debugging, in theory 
        Dim contents As String = streamReader.ReadToEnd()
        Try
            ' ReadToEnd left the stream at its end. Without this seek, Deserialize would find no
            ' data.
            fileStream.Seek(0, SeekOrigin.Begin)
            flist = CType(serializer.Deserialize(fileStream), List(Of nsFileInfo))
            fileStream.Close()
        Catch e As Exception
            log.Info(e.ToString)
        End Try
        Return flist
    End Function

    Public Function deserializeXmlToList(serializedXml As String) As List(Of nsFileInfo)
        Dim xml As Byte()
        Try
            ' The text is encoded as UTF-8 to match the declared encoding. A Nothing input throws
            ' here, is caught, and makes this method return Nothing.
            xml = Encoding.UTF8.GetBytes(serializedXml)
        Catch e As Exception
            log.Info(e.ToString)
        End Try
        If xml Is Nothing Then
            Return Nothing
        Else
            Return deserializeXmlToList(xml)
        End If
    End Function

    Private Function FindFileHash(nsfi As nsFileInfo)
        ' Compares hashes without regard to case.
        If nsfi.Hash.ToLower = _fileHashToFind.ToLower Then
            Return True
        End If
        Return False
    End Function

    Public Sub New()

    End Sub

End Class
