' Named group of Lab objects within a LabPack; the list starts empty.
Namespace Dto
Public Class Section
    Property Name As String
    Property Labs As List(Of Lab) = New List(Of Lab)
End Class
End Namespace
