' Named top-level pack of Sections; the list starts empty, not Nothing.
Namespace Dto
Public Class LabPack

    Property Name As String
    Property Sections As List(Of Section) = New List(Of Section)

End Class
End Namespace
