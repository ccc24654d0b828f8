Namespace nsEngine
''' <summary>
''' Picks the HSRP track entries of one track object (TargetId), for List.RemoveAll.
''' </summary>
Friend Class KeyFilter
    Public Property TargetId As Integer

    Public Function Matches(ByVal entry As [global].TrackNumber) As Boolean
        Return entry.counter = TargetId
    End Function
End Class
End Namespace
