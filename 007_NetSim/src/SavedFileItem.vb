' Describes a saved file by path, display name and ID, and reads a list of them from XML in the
' same way as RecentLabItem. Equality compares only FullPath, so entries naming the same path
' match even with different names or IDs.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO

Public Class SavedFileItem
    Implements IEquatable(Of SavedFileItem)

    Private _FullPath As String
    Private _Name As String
    Private _ID As Guid

    Public Property FullPath() As String
        Get
            Return _FullPath
        End Get
        Set(ByVal value As String)
            _FullPath = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property ID() As Guid
        Get
            Return _ID
        End Get
        Set(value As Guid)
            _ID = value
        End Set
    End Property

    Public Sub New(ByVal pFullPath As String, ByVal pName As String, ByVal pID As Guid)
        Me.FullPath = pFullPath
        Me.Name = pName
        Me.ID = pID
    End Sub

    ''' <summary>
    ''' Needed by XmlSerializer, which creates each item with this constructor before filling its
    ''' properties.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' A missing file, or a read or parse error, yields an empty collection and a warning in
    ''' Application.Logger rather than an exception to the caller.
    ''' </summary>
    Public Shared Function ReturnSavedFileItemsFromXmlFile(ByVal pFilePath As String) As LimitedObservableCollection(Of SavedFileItem)
        Dim SavedFileItems As New LimitedObservableCollection(Of SavedFileItem)
        If IO.File.Exists(pFilePath) Then
            Try
                Using reader = New StreamReader(pFilePath)
                    ' The root element must match LimitedObservableCollection(Of SavedFileItem),
                    ' the runtime type used to build the serializer.
                    Dim xmls = New XmlSerializer(SavedFileItems.GetType())
                    SavedFileItems = CType(xmls.Deserialize(XmlReader.Create(reader)), LimitedObservableCollection(Of SavedFileItem))
                    reader.Close()
                End Using
            Catch ex As Exception
                Application.Logger.Warn(String.Format("There was an error opening the xml file '{0}'; {1}", pFilePath, ex.ToString()))
            End Try
        Else
            Application.Logger.Warn(String.Format("Path for Recent Saved item does not exist; {0}", pFilePath))
        End If

        Return SavedFileItems
    End Function

    Public Overloads Function Equals(other As SavedFileItem) As Boolean Implements IEquatable(Of SavedFileItem).Equals
        Return Me.FullPath = other.FullPath
    End Function
End Class
