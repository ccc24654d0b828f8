''' <summary>
''' Orders strings for sorting. When both pass IsNumeric they compare by Int32 value, so "9" comes
''' before "10". A numeric string comes before any non-numeric one. Two non-numeric strings compare
''' case-insensitively, so "abc" and "ABC" are equal.
''' </summary>
Public Class DeviceSeriesComparer
    Implements IComparer(Of String)

    Public Function Compare(ByVal x As String, ByVal y As String) As Integer Implements System.Collections.Generic.IComparer(Of String).Compare

        If (IsNumeric(x) = True) AndAlso (IsNumeric(y) = True) Then
            If Convert.ToInt32(x) > Convert.ToInt32(y) Then
                Return 1
            ElseIf Convert.ToInt32(x) < Convert.ToInt32(y) Then
                Return -1
            Else
                Return 0
            End If

        ElseIf IsNumeric(x) = True And IsNumeric(y) = False Then
            Return -1
        ElseIf IsNumeric(x) = False And IsNumeric(y) = True Then
            Return 1
        Else
            Return String.Compare(x, y, True)
        End If

    End Function

End Class
