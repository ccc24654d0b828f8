' Holds one lab for saving to or loading from an XML file: a topology file, an optional network
' configuration file, its router files, and the DB lab ID and page. ToFile and FromFile run
' XmlSerializer over the class, which hands control to WriteXml and ReadXml. These write and read
' the child elements in one fixed order: Topology, Nwc, Rtrs, IsDBLab, DBLabID, LabPage. Any
' change to one method must be matched in the other.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports System.IO
Imports System.Collections.ObjectModel

Public Class Sim
    Implements IXmlSerializable

    Private mTopology As SimFile
    Private mNwc As SimFile
    Private mRtrs As List(Of SimFile)

    Public Sub New(ByVal pTopology As SimFile)
        mTopology = pTopology
        mRtrs = New List(Of SimFile)
    End Sub

    ''' <summary>
    ''' FromFile uses this constructor when no instance is supplied, and ReadXml relies on the empty
    ''' topology it creates, which it fills in place.
    ''' </summary>
    Private Sub New()
        mTopology = New SimFile
        mRtrs = New List(Of SimFile)
    End Sub

    Public ReadOnly Property Topology As SimFile
        Get
            Return mTopology
        End Get
    End Property

    Public ReadOnly Property Nwc As SimFile
        Get
            Return mNwc
        End Get
    End Property

    ''' <summary>
    ''' Each call returns a new read-only wrapper over the live list, so later changes to the list
    ''' show through it.
    ''' </summary>
    Public ReadOnly Property Rtrs As ReadOnlyCollection(Of SimFile)
        Get
            Return New ReadOnlyCollection(Of SimFile)(mRtrs)
        End Get
    End Property

    Public Property IsDBLab As Boolean

    Public Property DBLabID As Guid

    Public Property LabPage As Integer

    ''' <summary>
    ''' pRtrFiles is stored by reference in a List field, so it must actually be a List(Of SimFile)
    ''' or the run-time conversion throws. The result is always True.
    ''' </summary>
    Public Function SetNetworkConfigurations(ByVal pNwcFile As SimFile, _
                                             ByVal pRtrFiles As IEnumerable(Of SimFile)) _
                                             As Boolean
        mNwc = pNwcFile
        mRtrs = pRtrFiles
        Return True
    End Function

    ''' <summary>
    ''' Unlike FromFile, failures here propagate to the caller; True is returned only after the
    ''' whole object has been written.
    ''' </summary>
    Public Shared Function ToFile(ByRef pLab As Sim, _
                                  ByVal pPath As String) As Boolean
        Using writer As New StreamWriter(pPath)
            If pLab Is Nothing Then Throw New ArgumentNullException("pLab")
            Dim serializer As XmlSerializer = New XmlSerializer(pLab.GetType)
            serializer.Serialize(writer, pLab)
            writer.Close()
            Return True
        End Using
    End Function

    ''' <summary>
    ''' On success pLab is replaced by the deserialized instance. Any failure returns False,
    ''' including a document with a DTD, which the settings prohibit. A Nothing pLab is first
    ''' replaced with an empty Sim, and that replacement stays after a failure.
    ''' </summary>
    Public Shared Function FromFile(ByRef pLab As Sim, _
                                    ByVal pPath As String) As Boolean
        Try
            Using reader As New StreamReader(pPath)
                ' IF THE CALLER DOES NOT SUPPLY A CLASS, WE WILL TRY TO MAKE ONE
                If pLab Is Nothing Then pLab = New Sim
                Dim serializer As XmlSerializer = New XmlSerializer(pLab.GetType)
                Dim settings As New XmlReaderSettings
                settings.DtdProcessing = DtdProcessing.Prohibit
                settings.XmlResolver = Nothing
                settings.IgnoreWhitespace = True
                Using safeReader As XmlReader = XmlReader.Create(reader, settings)
                    pLab = serializer.Deserialize(safeReader)
                End Using
                reader.Close()
                Return True
            End Using
        Catch ex As Exception
        End Try
        Return False
    End Function

#Region "IXML"

    Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements IXmlSerializable.GetSchema
        Return Nothing
    End Function

    Public Sub ReadXml(reader As XmlReader) Implements IXmlSerializable.ReadXml
        ' Works whether or not the reader sits on the Sim wrapper; the wrapper is closed at the
        ' end only if it was opened here.
        Dim startsAtSim As Boolean = (reader.Name = "Sim")
        If startsAtSim Then reader.ReadStartElement("Sim")
        ' =========================================START CUSTOM CODE
        reader.ReadStartElement("Topology")
        mTopology.ReadXml(reader)
        reader.ReadEndElement() ' CLOSE TOPOLOGY OBJ
        ' WriteXml emits an empty Nwc element when there is no configuration, and it reads back as
        ' self-closing, so only a non-empty element yields a new SimFile.
        If reader.IsEmptyElement Then
            reader.ReadStartElement("Nwc")
        Else
            reader.ReadStartElement("Nwc")
            mNwc = New SimFile
            mNwc.ReadXml(reader)
            reader.ReadEndElement() ' CLOSE NWC OBJ
        End If
        If reader.IsEmptyElement Then
            reader.ReadStartElement("Rtrs")
        Else
            reader.ReadStartElement("Rtrs")
            Dim moreRtrs As Boolean = True
            Dim rtr As SimFile
            ' Reads Rtr elements until a different element name appears, appending each one to the
            ' existing list.
            Do While moreRtrs
                If reader.Name = "Rtr" Then
                    rtr = New SimFile
                    reader.ReadStartElement("Rtr")
                    rtr.ReadXml(reader)
                    reader.ReadEndElement() ' CLOSE RTR OBJ
                    mRtrs.Add(rtr) ' ADD RTR TO COLLECTION
                Else
                    moreRtrs = False
                End If
            Loop
            reader.ReadEndElement() ' CLOSE RTRS OBJ
        End If
        Me.IsDBLab = CBool(reader.ReadElementString("IsDBLab"))
        ' Parses the Guid text written by Guid.ToString in WriteXml.
        Me.DBLabID = New Guid(reader.ReadElementString("DBLabID"))
        Me.LabPage = CInt(reader.ReadElementString("LabPage"))
        ' =========================================FINISH CUSTOM CODE
        If startsAtSim Then reader.ReadEndElement()
    End Sub

    Public Sub WriteXml(writer As XmlWriter) Implements IXmlSerializable.WriteXml
        ' =========================================START CUSTOM CODE
        writer.WriteStartElement("Topology")
        mTopology.WriteXml(writer)
        writer.WriteEndElement()

        writer.WriteStartElement("Nwc")
        If mNwc IsNot Nothing Then
            mNwc.WriteXml(writer)
        End If
        writer.WriteEndElement()

        writer.WriteStartElement("Rtrs")
        For Each item As SimFile In mRtrs
            writer.WriteStartElement("Rtr")
            item.WriteXml(writer)
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()

        writer.WriteElementString("IsDBLab", Me.IsDBLab.ToString)
        writer.WriteElementString("DBLabID", Me.DBLabID.ToString)
        writer.WriteElementString("LabPage", Me.LabPage.ToString)
        ' =========================================FINISH CUSTOM CODE
    End Sub

#End Region

End Class
