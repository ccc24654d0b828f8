''' <summary>
''' This class holds the Name, description, and tags
''' </summary>
Public Class LabMetaData
    Public Property Name As String
    Public Property Description As String
    ''' <summary>
    ''' Tags starts as an empty list for each new instance.
    ''' </summary>
    Public Property Tags As New List(Of String)
End Class
