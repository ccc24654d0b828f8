' Picks access lists out of a sequence into new lists, by their remark text and by whether the
' name reads as a number, and finds the position of a name. Numeric names go only to
' WhereNumericName, whatever their remark. The two remark filters take only non-numeric names.
Namespace Utilities
    Module EntryQueries
        ''' <summary>
        ''' Finds the index of a name in a collection
        ''' </summary>
        ''' <param name="entries">The entries to search</param>
        ''' <param name="name">The name to find</param>
        ''' <returns>The index of the entry, or -1 if not found</returns>
        Friend Function FindIndexByName(ByVal entries As IEnumerable(Of nsEngine.[global].AccessList), ByVal name As String) As Integer
            Dim index As Integer = 0

            ' Count and ElementAtOrDefault can each walk the sequence again when it is not a list;
            ' the first matching index is returned.
            For j As Integer = index To entries.Count - 1
                If entries.ElementAtOrDefault(j).AclName = name Then
                    Return j
                End If
            Next

            Return -1
        End Function

        Friend Function WhereStandardNonNumeric(ByVal entries As IEnumerable(Of nsEngine.[global].AccessList)) As IEnumerable(Of nsEngine.[global].AccessList)
            Dim STList As New List(Of nsEngine.[global].AccessList)

            For Each entry As nsEngine.[global].AccessList In entries
                If entry.AclRemark = "STANDARD" AndAlso (Not IsNumeric(entry.AclName)) Then
                    STList.Add(entry)
                End If
            Next

            Return STList
        End Function

        ''' <summary>
        ''' kind defaults to False, which converts to the enum member with value 0.
        ''' </summary>
        Friend Function WhereExtendedOfKind(ByVal entries As IEnumerable(Of nsEngine.[global].AccessList), Optional ByVal kind As nsEngine.[global].AccessList.AccessListKind = False) As IEnumerable(Of nsEngine.[global].AccessList)
            Dim EXTList As New List(Of nsEngine.[global].AccessList)

            For Each entry As nsEngine.[global].AccessList In entries
                If entry.AclRemark = "EXTENDED" AndAlso (Not IsNumeric(entry.AclName)) AndAlso entry.Kind = kind Then
                    EXTList.Add(entry)
                End If
            Next

            Return EXTList
        End Function

        Friend Function WhereNumericName(ByVal entries As IEnumerable(Of nsEngine.[global].AccessList)) As IEnumerable(Of nsEngine.[global].AccessList)
            Dim ORGList As New List(Of nsEngine.[global].AccessList)

            For Each entry As nsEngine.[global].AccessList In entries
                ' IsNumeric also accepts forms such as "1.5", so such names count as numeric here.
                If IsNumeric(entry.AclName) Then
                    ORGList.Add(entry)
                End If
            Next

            Return ORGList
        End Function


    End Module
End Namespace
