' Holds one named file's text data, its FileType and an integer ordinal.
Namespace Dto
Public Class File
    Property Name As String
    Property Data As String
    Property FileType As FileType
    Property Ordinal As Integer

End Class
End Namespace
