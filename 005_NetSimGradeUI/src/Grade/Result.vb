Namespace Global.NetSim.Grade.Result

    ''' <summary>
    ''' The graded lines of one device, in configuration order.
    ''' </summary>
    Public Class File
        Public Property Lines As New List(Of Line)
    End Class

    Public Class Line
        Public Property Type As DiffType
        Public Property Text As String
    End Class

End Namespace
