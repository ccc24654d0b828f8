Imports System.IO

Namespace NetworkDesigner.Miscellaneous
''' <summary>
''' The device catalogue: one NVDataRow per model, read once from DeviceCatalogue.csv, which is
''' embedded in this assembly. Its first line names the columns; each row holds Model, Series and
''' DeviceType, then the counts in NVDataRow's constructor order (options may stop early, the rest
''' are 0), and CiscoModel last.
''' </summary>
Public Class NVDataTable
    Inherits List(Of NVDataRow)

    Private Shared m_Instance As NVDataTable

    Private Sub New()
    End Sub

    Public Shared Function GetInstance() As NVDataTable
        If m_Instance Is Nothing Then
            Dim catalogue As New NVDataTable
            Using reader As New StreamReader(GetType(NVDataTable).Assembly.GetManifestResourceStream("DeviceCatalogue.csv"))
                reader.ReadLine()
                Do While reader.Peek <> -1
                    catalogue.Add(ReadRow(reader.ReadLine()))
                Loop
            End Using
            m_Instance = catalogue
        End If
        Return m_Instance
    End Function

    Private Shared Function ReadRow(ByVal _Line As String) As NVDataRow
        Dim fields() As String = _Line.Split(","c)
        Dim n(53) As Integer
        For i As Integer = 3 To fields.Length - 2
            n(i - 3) = CInt(fields(i))
        Next
        Return New NVDataRow(fields(0), fields(1), fields(2), n(0), n(1), n(2), n(3), n(4), n(5), n(6), n(7), n(8), n(9), n(10), n(11), n(12), n(13), n(14), n(15), n(16), n(17), n(18), n(19), n(20), n(21), n(22), n(23), n(24), n(25), n(26), n(27), n(28), n(29), n(30), n(31), n(32), n(33), n(34), n(35), n(36), n(37), n(38), n(39), n(40), n(41), n(42), n(43), n(44), n(45), n(46), n(47), n(48), n(49), n(50), n(51), n(52), n(53), CBool(fields(fields.Length - 1)))
    End Function

End Class
End Namespace
