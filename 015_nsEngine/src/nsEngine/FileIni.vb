' Reads INI values through loadini, using a path that LoadFile stores; LoadFile checks nothing and
' always returns False.
Namespace nsEngine
    ''' <summary>
    ''' Provides access members for ini files 
    ''' </summary>
    Public Class FileIni : Implements IIniSourceProvider


        Dim mFilePath As String
        Public Function LoadFile(ByVal source As String) As Boolean Implements IIniSourceProvider.LoadFile
            mFilePath = source
            Return False
        End Function

        Public Function ReadString(ByVal selection As String, ByVal key As String) As String Implements IIniSourceProvider.ReadString
            ' LoadFile must run first, since mFilePath is Nothing until then; an empty path gives
            ' an empty string.
            If mFilePath.Length > 0 Then
                Return loadini(selection, key, mFilePath)
            Else
                Return String.Empty
            End If
        End Function

    End Class


End Namespace
