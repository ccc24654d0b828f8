' Groups one named lab's File objects: single files, plus two lists that start empty, not Nothing.
Namespace Dto
Public Class Lab
    Property Name As String
    Property Topology As File
    Property LoadingNwc As File
    Property LoadingRtrs As List(Of File) = New List(Of File)
    Property CompletedNwc As File
    Property CompletedRtrs As List(Of File) = New List(Of File)
    Property LabText As File
End Class
End Namespace
