Namespace nsEngine
    ''' <summary>
    ''' Provides access members for ini files that stores INI data in a collection
    ''' </summary>
    Public Class MemoryIni : Implements IIniSourceProvider

        Dim mBase As memIni

        Public Function LoadFile(ByVal source As String) As Boolean Implements IIniSourceProvider.LoadFile
            ' The argument is INI text, not a file name. Each call replaces the earlier data, and
            ' the result is always False.
            mBase = New memIni
            mBase.LoadFromString(source)
            Return False
        End Function

        Public Function ReadString(ByVal selection As String, ByVal key As String) As String Implements IIniSourceProvider.ReadString
            ' Before LoadFile this returns String.Empty. Once data is loaded, a missing key
            ' returns Nothing.
            If Not mBase Is Nothing Then
                Return mBase.ReadString(selection, key)
            Else
                Return String.Empty
            End If
        End Function

    End Class


End Namespace
