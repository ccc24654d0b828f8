Namespace RouteLists

''' <summary>
''' Entries are matched by their AuthenticationMethod; the first entry is the primary method and
''' the second the secondary.
''' </summary>
Friend Class ConnectionList
    Inherits List(Of nsEngine.[global].AuthenticationSettings)

    Public Function Includes(ByVal pEntry As nsEngine.[global].AuthMethod) As Boolean

        Dim i As Integer
            For i = 0 To Me.Count - 1
                'If the caller is looking for a pointer that is already in the list
                If (Me(i).AuthenticationMethod = pEntry) Then
                    Return True
                End If
            Next

        Return False

    End Function

    Public Sub RemoveEntry(ByVal pEntry As nsEngine.[global].AuthMethod)


        Dim i As Integer
            For i = 0 To Me.Count - 1
            'If the caller is looking for a pointer that is already in the list
            If (Me(i).AuthenticationMethod = pEntry) Then
                    ' Exits right after removing, so only the first match goes. The loop bound was
                    ' fixed before the list shrank.
                    Me.RemoveAt(i)
                    Exit For
            End If
            Next


    End Sub

    Public Function IsPrimary(ByVal pEntry As nsEngine.[global].AuthMethod) As Boolean
        ' These checks look only at position 0 or 1. The Count guard keeps short lists from
        ' throwing.
        If Me.Count > 0 Then
            'If the first element in the list is the one we seek
            If (Me(0).AuthenticationMethod = pEntry) Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Function IsSecondary(ByVal pEntry As nsEngine.[global].AuthMethod) As Boolean
        If Me.Count > 1 Then
            'If the second element in the list is the one we seek
            If (Me(1).AuthenticationMethod = pEntry) Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Function FindEntry(ByVal pEntry As nsEngine.[global].AuthMethod) As nsEngine.[global].AuthenticationSettings

        Dim i As Integer
            For i = 0 To Me.Count - 1
                'If the caller is looking for a pointer that is already in the list
                If (Me(i).AuthenticationMethod = pEntry) Then
                    Return Me(i)
                End If
            Next

        ' No entry holds that method.
        Return Nothing

    End Function


End Class

End Namespace
