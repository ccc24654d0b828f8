' A named block of file bytes tagged with a FileType, an ordinal and a modification stamp, which
' can write itself as XML elements inside the wrapper that Sim supplies. Size tracks the byte
' count. The constructors and the Data setter set it from the bytes, while ReadXml takes it from
' the XML.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.Schema

Public Class SimFile
    Implements IXmlSerializable
    Implements IFile

#Region "PROPERTIES"

    Dim mData As Byte()
    Dim mSize As Integer

    Public Property Name As String Implements IFile.Name
    Public Property Type As FileType Implements IFile.Type
    Public Property Ordinal As Integer Implements IFile.Ordinal

    Public Property ModifiedUtc As Integer

    Public Property Data As Byte() Implements IFile.Data
        Get
            Return mData
        End Get
        Set(ByVal value As Byte())
            ' Replaces the bytes and Size only when the contents differ, so assigning an equal
            ' array keeps the existing reference.
            If Not Common.ByteArraysEqual(mData, value) Then
                mData = value
                mSize = mData.Count
            End If
        End Set
    End Property

    Public ReadOnly Property Size As Integer Implements IFile.Size
        Get
            Return mSize
        End Get
    End Property

#End Region

#Region "CTOR"

    Friend Sub New()

    End Sub

    Public Sub New(ByVal pName As String, _
                   ByVal pData As String, _
                   ByVal pType As FileType, _
                   ByVal pModifiedUtc As Integer)
        Me.New(pName, pData, pType, pModifiedUtc, 0)
    End Sub

    Public Sub New(ByVal pName As String, _
                   ByVal pData As String, _
                   ByVal pType As FileType, _
                   ByVal pModifiedUtc As Integer, _
                   ByVal pOrdinal As Integer)
        Me.Name = pName
        ' ASCII encoding turns any character outside ASCII into a question mark, so Size is one
        ' per character, for example 5 for "hello".
        mData = System.Text.Encoding.ASCII.GetBytes(pData)
        mSize = mData.Count
        Me.Type = pType
        Me.ModifiedUtc = pModifiedUtc
        Me.Ordinal = pOrdinal
    End Sub

    Public Sub New(ByVal pName As String, _
                   ByVal pData As Byte(), _
                   ByVal pType As FileType, _
                   ByVal pModifiedUtc As Integer)
        Me.New(pName, pData, pType, pModifiedUtc, 0)
    End Sub

    Public Sub New(ByVal pName As String, _
                   ByVal pData As Byte(), _
                   ByVal pType As FileType, _
                   ByVal pModifiedUtc As Integer, _
                   ByVal pOrdinal As Integer)
        Me.Name = pName
        ' The array is stored by reference, not copied, so changes the caller makes to it
        ' afterwards show in Data.
        mData = pData
        mSize = mData.Count
        Me.Type = pType
        Me.ModifiedUtc = pModifiedUtc
        Me.Ordinal = pOrdinal
    End Sub

#End Region

#Region "IXML"

    Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
        Return Nothing
    End Function

    Public Sub ReadXml(reader As System.Xml.XmlReader) Implements IXmlSerializable.ReadXml
        Me.Name = reader.ReadElementString("Name")
        ' Data is Base64 so that any bytes survive as XML text. The elements must come in the
        ' order WriteXml writes them.
        Me.mData = Convert.FromBase64String(reader.ReadElementString("Data"))
        ' Size comes from the XML as written, not from the decoded bytes.
        Me.mSize = reader.ReadElementString("Size")
        ' Type is parsed from its name, such as GradingRTR, as written by Type.ToString.
        Me.Type = [Enum].Parse(Me.Type.GetType, reader.ReadElementString("Type"))
        Me.Ordinal = reader.ReadElementString("Ordinal")
    End Sub

    ''' <summary>
    ''' ModifiedUtc is not written, so a file read back from XML has 0 there.
    ''' </summary>
    Public Sub WriteXml(writer As System.Xml.XmlWriter) Implements IXmlSerializable.WriteXml
        writer.WriteElementString("Name", Me.Name)
        writer.WriteElementString("Data", Convert.ToBase64String(mData))
        writer.WriteElementString("Size", mSize.ToString)
        writer.WriteElementString("Type", Me.Type.ToString)
        writer.WriteElementString("Ordinal", Me.Ordinal.ToString)
    End Sub

#End Region

End Class
