' Describes one distributable file as a set of fields: version, last-write time, update priority,
' name, size, path and a content hash and download URL. The class serializes itself through
' IXmlSerializable, writing eight child elements in a fixed order that ReadXml consumes in that
' same order, so the two methods must always change together. Two shared helpers work straight
' from a path on disk: one gives a Base64 SHA-256 digest of the file's bytes, the other its length
' in thousands of bytes. Failures in these helpers are logged rather than thrown.
Imports System
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Security.Cryptography

<Serializable()> _
Public Class nsFileInfo
    Implements IXmlSerializable

    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger (GetType(nsFileInfo))

    ''' <summary>
    ''' The numeric values set the sort order used by CompareTo, so NORMAL ranks below HIGH, which
    ''' ranks below CRITICAL.
    ''' </summary>
    Public Enum updatePriorityEnum
        NORMAL = 0
        HIGH = 1
        CRITICAL = 2
    End Enum

    Private _modifiedUTC As String
    Private _hash As String
    Private _fileName As String
    Private _pathToFile As String
    Private _URL As String
    Private _updatePriority As updatePriorityEnum
    Private _version As Version
    Private _fileSize As Long

    Public Property FileSize() As Long
        Get
            Return _fileSize
        End Get
        Set(ByVal value As Long)
            _fileSize = value
        End Set
    End Property

    Public Property Version() As Version
        Get
            Return _version
        End Get
        Set(ByVal value As Version)
            _version = value
        End Set
    End Property

    Public Property UpdatePriority() As updatePriorityEnum
        Get
            Return _updatePriority
        End Get
        Set(ByVal value As updatePriorityEnum)
            _updatePriority = value
        End Set
    End Property

    Public Property URL() As String
        Get
            Return _URL
        End Get
        Set(ByVal value As String)
            _URL = value
        End Set
    End Property

    Public Property ModifiedUTC() As String
        Get
            Return _modifiedUTC
        End Get
        Set(ByVal value As String)
            _modifiedUTC = value
        End Set
    End Property

    Public Property Hash() As String
        Get
            Return _hash
        End Get
        Set(ByVal value As String)
            _hash = value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return _fileName
        End Get
        Set(ByVal value As String)
            _fileName = value
        End Set
    End Property

    Public Property PathToFile() As String
        Get
            Return _pathToFile
        End Get
        Set(ByVal value As String)
            _pathToFile = value
        End Set
    End Property

    ''' <summary>
    ''' Takes the version of the assembly running this code, not of the file being described.
    ''' </summary>
    Private Sub SetVersion()
        _version = Assembly.GetExecutingAssembly.GetName().Version
    End Sub

    ''' <summary>
    ''' Returning Nothing leaves the XML layout defined only by WriteXml and ReadXml.
    ''' </summary>
    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
        Return Nothing
    End Function

    Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
        ' Version must be set before serializing, since ToString is called on it directly.
        writer.WriteElementString("nsFileInfoVersion", Version.ToString)
        writer.WriteElementString("ModifiedUTC", ModifiedUTC)
        ' The enum converts implicitly to its numeric text, so CRITICAL is written as "2".
        writer.WriteElementString("UpdatePriority", UpdatePriority)
        writer.WriteElementString("FileName", FileName)
        writer.WriteElementString("FileSize", FileSize.ToString)
        writer.WriteElementString("PathToFile", PathToFile)
        writer.WriteElementString("Hash", Hash)
        writer.WriteElementString("URL", URL)
    End Sub

    Public Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
        ' This first Read steps past the wrapper element's start tag. ReadElementString then
        ' demands each name in exactly the order WriteXml used and throws otherwise.
        reader.Read()
        Version = New Version(reader.ReadElementString("nsFileInfoVersion"))
        ModifiedUTC = reader.ReadElementString("ModifiedUTC")
        ' The text converts back through its number, so "2" becomes CRITICAL.
        UpdatePriority = reader.ReadElementString("UpdatePriority")
        FileName = reader.ReadElementString("FileName")
        FileSize = reader.ReadElementString("FileSize")
        PathToFile = reader.ReadElementString("PathToFile")
        Hash = reader.ReadElementString("Hash")
        URL = reader.ReadElementString("URL")
        ' Consumes the wrapper's end tag so the outer serializer can go on to the next item.
        reader.Read()
    End Sub

    ''' <summary>
    ''' Returns the 32-byte digest as a 44-character Base64 string. If the file cannot be opened or
    ''' read, the error is logged and Nothing is returned.
    ''' </summary>
    Public Shared Function getFileHash(ByVal pathToFile As String) As String
        Dim fi As New System.IO.FileInfo(pathToFile)
        Dim fileStream As System.IO.FileStream = Nothing
        Dim strHash As String
        Try
            fileStream = fi.OpenRead()
            Dim byteHash() As Byte
            Dim hashAlg As HashAlgorithm = SHA256.Create
            byteHash = hashAlg.ComputeHash(fileStream)
            fileStream.Close()
            strHash = Convert.ToBase64String(byteHash)

        Catch e As Exception
            log.Info(e.Message)
        Finally
            If fileStream IsNot Nothing Then fileStream.Close()
        End Try
        Return strHash
    End Function

    Public Shared Function getFileSize(ByVal pathToFile As String) As Long
        Dim fileSize As Long = 0
        Try
            Dim fi As New System.IO.FileInfo(pathToFile)
            ' The division gives a Double that is rounded to even when stored as Long: 1500 bytes
            ' becomes 2, and 2500 bytes also becomes 2. On error the result stays 0.
            fileSize = (fi.Length) / 1000
        Catch e As Exception
            log.Info("Error calculating file size: " & e.ToString)
        End Try
        Return fileSize
    End Function

    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor to create instances before calling
    ''' ReadXml.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(pathToFile As String)
        Me.PathToFile = pathToFile
    End Sub
End Class
