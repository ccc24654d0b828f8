Namespace NetSim.AutomatedRegressionTester.Ini
''' <summary>
''' An INI file read once into the engine's memIni.
''' </summary>
Public Class IniFile
    Inherits nsEngine.memIni

    ''' <summary>
    ''' A file that cannot be read throws FileNotFoundException.
    ''' </summary>
    Public Sub New(ByVal path As String)
        LoadFromFile(path)
    End Sub

    ''' <summary>
    ''' Section and key are matched case-insensitively; Nothing when the key is absent.
    ''' </summary>
    Public Function IniReadValue(ByVal section As String, ByVal key As String) As String
        Return ReadString(section, key)
    End Function

    Public Function GetAllKeysInSection(ByVal section As String) As String()
        Dim keys As New ObjectModel.Collection(Of String)
        ReadSectionValues(section, keys)
        Return keys.ToArray()
    End Function

End Class
End Namespace
