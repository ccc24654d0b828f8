' Describes one recently opened lab by ID and name, and reads the saved list of them from XML.
' ReturnRecentLabItemsFromXmlFile deserializes the whole LimitedObservableCollection at once.
' Equality compares IDs only, so two items with the same ID but different names count as equal.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Public Class RecentLabItem
    Implements IEquatable(Of RecentLabItem)

    Private _ID As Guid
    ''' <summary>
    ''' The program's logger (Application.Logger), reached by name so that this class needs no
    ''' WPF type.
    ''' </summary>
    Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger("NetSim.UI.Logger")
    Private _Name As String

    Public Property ID() As System.Guid
        Get
            Return _ID
        End Get
        Set(ByVal value As System.Guid)
            _ID = value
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

    Public Sub New(ByVal pID As Guid, ByVal pName As String)
        Me.ID = pID
        Me.Name = pName
    End Sub

    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor to create each item while
    ''' deserializing.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' On a missing file or a read or parse error, this returns an empty collection and logs a
    ''' warning instead of throwing.
    ''' </summary>
    Public Shared Function ReturnRecentLabItemsFromXmlFile(ByVal pFilePath As String) As LimitedObservableCollection(Of RecentLabItem)
        Dim RecentLabItems As New LimitedObservableCollection(Of RecentLabItem)
        If IO.File.Exists(pFilePath) Then
            Try
                Using reader = New StreamReader(pFilePath)
                    ' The serializer is built for the runtime collection type, so the file's root
                    ' must match LimitedObservableCollection(Of RecentLabItem).
                    Dim xmls = New XmlSerializer(RecentLabItems.GetType())

                    RecentLabItems = CType(xmls.Deserialize(XmlReader.Create(reader)), LimitedObservableCollection(Of RecentLabItem))
                    reader.Close()
                End Using
            Catch ex As Exception
                Log.Warn(String.Format("There was an error opening the xml file '{0}'; {1}", pFilePath, ex.ToString()))
            End Try
        Else
            Log.Warn(String.Format("Path for Recent Lab item does not exist; {0}", pFilePath))
        End If

        Return RecentLabItems
    End Function

    Public Overloads Function Equals(other As RecentLabItem) As Boolean Implements IEquatable(Of RecentLabItem).Equals
        Return Me.ID = other.ID
    End Function
End Class
