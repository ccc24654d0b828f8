Namespace AccessLists
    ''' <summary>
    ''' The as-path access lists of a device by number.
    ''' </summary>
    Friend Class AsPathListTable
        Inherits SortedList(Of Integer, AccessList)

        ''' <summary>
        ''' Returns Nothing when no list has this number.
        ''' </summary>
        Public Function FindAsPathList(ByVal number As Integer) As AccessList
            Dim list As AccessList = Nothing
            Me.TryGetValue(number, list)
            Return list
        End Function
    End Class
End Namespace
