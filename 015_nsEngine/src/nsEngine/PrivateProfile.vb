Namespace nsEngine
''' <summary>
''' The INI-file calls the engine made through kernel32, done in .NET over the engine's own memIni:
''' same names, same results (length copied, default for a missing key, 0 for a failed write).
''' </summary>
Public Module PrivateProfile

    Private Function ReadIniValue(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpFileName As String) As String
        If String.IsNullOrEmpty(lpFileName) OrElse Not IO.File.Exists(lpFileName) Then Return Nothing
        Dim ini As New memIni
        Try
            ini.LoadFromFile(lpFileName)
        Catch ex As IO.FileNotFoundException
            Return Nothing
        End Try
        Return ini.ReadString(lpApplicationName, lpKeyName)
    End Function

    ''' <summary>
    ''' Copies the value (or lpDefault when the file, section or key is missing) into
    ''' lpReturnedString followed by a null, at most nSize - 1 characters, and returns how many
    ''' characters were copied.
    ''' </summary>
    Public Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByRef lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        If nSize <= 0 Then Return 0
        Dim value As String = ReadIniValue(lpApplicationName, lpKeyName, lpFileName)
        If value Is Nothing Then value = If(lpDefault, "")
        If value.Length > nSize - 1 Then value = value.Substring(0, nSize - 1)
        Dim rest As String = ""
        If lpReturnedString IsNot Nothing AndAlso lpReturnedString.Length > value.Length + 1 Then
            rest = lpReturnedString.Substring(value.Length + 1)
        End If
        lpReturnedString = value & ChrW(0) & rest
        Return value.Length
    End Function

    Public Function GetPrivateProfileInt(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer
        Dim value As String = ReadIniValue(lpApplicationName, lpKeyName, lpFileName)
        If String.IsNullOrEmpty(value) Then Return nDefault
        Return CInt(Fix(Val(value)))
    End Function

    Public Function WritePrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lsString As String, ByVal lplFilename As String) As Integer
        Dim ini As New memIni
        Try
            If IO.File.Exists(lplFilename) Then
                ini.LoadFromFile(lplFilename)
            Else
                ini.LoadFromString("")
            End If
            ini.WriteString(lpApplicationName, lpKeyName, lsString)
            Return If(ini.SaveToFile(lplFilename), 1, 0)
        Catch ex As Exception
            Return 0
        End Try
    End Function

End Module
End Namespace
