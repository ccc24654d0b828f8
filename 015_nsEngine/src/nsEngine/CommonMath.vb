Namespace nsEngine
Partial Module CommonMath


    'Boolean AND.  Performs a bit by bit AND.
    Function New_BOOLEAN_AND(ByRef X As String, ByRef Y As String, ByRef Length As Int16) As Double
        Dim vCounter As Integer
        If Len(Y) < 4 Then
            Y = Right("0000" & Y, 4)
        End If
        Dim vBrutesum As Double = 0
        For vCounter = 1 To Length
            Dim vHoststr As String = Mid(X, vCounter, 1)
            Dim vNetpart As String = Mid(Y, vCounter, 1)
            'if vHostStr and vNetPart are both "1"
            If vHoststr = "1" And vNetpart = "1" Then
                vBrutesum = vBrutesum + 2 ^ (Length - vCounter)
            End If
        Next vCounter
        New_BOOLEAN_AND = vBrutesum
    End Function
End Module
End Namespace
