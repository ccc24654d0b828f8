''' <summary>
''' Orders nsFileInfo items by UpdatePriority alone, ascending, so NORMAL sorts before HIGH and
''' CRITICAL.
''' </summary>
Public Class nsFileInfoComparer
    Implements IComparer(Of nsFileInfo)

    Public Function Compare(ByVal x As nsFileInfo, ByVal y As nsFileInfo) As Integer Implements System.Collections.Generic.IComparer(Of nsFileInfo).Compare
        Return x.UpdatePriority.CompareTo(y.UpdatePriority)
    End Function
End Class
