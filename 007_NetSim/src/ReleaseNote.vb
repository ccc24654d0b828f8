' Holds one release note for XML serialization. NoteHeader and IsLatest are left out of the XML,
' so IsLatest must be set after loading.
Imports System.Xml.Serialization

Public Class ReleaseNote

    Public Property Version() As String
    Public Property ReleaseDate() As Date
    Public Property Notes() As String

    <XmlIgnore()>
    Public ReadOnly Property NoteHeader() As String
        Get
            Return String.Format("{0} - {1}", Version, ReleaseDate.ToShortDateString)
        End Get
    End Property

    <XmlIgnore()>
    Public Property IsLatest() As Boolean
End Class
