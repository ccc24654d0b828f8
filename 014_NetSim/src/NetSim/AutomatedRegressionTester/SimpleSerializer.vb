Imports System.IO
Imports System.Windows
Imports System.Xml.Serialization

Namespace NetSim.AutomatedRegressionTester
''' <summary>
''' Wrapper to utilize the XMLSerializer in a convenient way.
''' </summary>
''' <typeparam name="T">The type to serialize.</typeparam>
Public Class SimpleSerializer(Of T)

    ''' <summary>
    ''' Function to write the file.
    ''' </summary>
    ''' <param name="fileName">The name for the file.</param>
    ''' <param name="object">The object to be serialized, and written to file.</param>
    ''' <returns>Returns false if file exists and overwrite is not permitted, else true</returns>
    Public Function WriteFile(ByVal fileName As String, ByVal [object] As T, Optional ByVal overWrite As Boolean = True) As Boolean

        ' With overWrite False, an existing file is left untouched and False is returned. In every
        ' other case the file is written.
        If File.Exists(fileName) AndAlso overWrite = False Then
            Return False
        Else

            ' StreamWriter creates the file or truncates an existing one. Serialization exceptions
            ' propagate to the caller.
            Using writer As New StreamWriter(fileName)
                Dim xmlSerializer As New XmlSerializer(GetType(T))
                xmlSerializer.Serialize(writer, [object])
                writer.Close()
            End Using

            Return True
        End If

    End Function

    ''' <summary>
    ''' Function to read in a config file.
    ''' </summary>
    ''' <param name="fileName">The file name of the config file.</param>
    ''' <returns>The constructed object.</returns>
    Public Function ReadFile(ByVal fileName As String) As T

        ' A missing file gives Nothing back with no message shown.
        If File.Exists(fileName) Then

            Try
                Using reader As New StreamReader(fileName)

                    Dim _xmlSerializer As New XmlSerializer(GetType(T))
                    Return CType(_xmlSerializer.Deserialize(reader), T)

                End Using
            Catch ex As Exception
                ShowLoadError(fileName)
            End Try


        End If

        ' Reached only when the file does not exist; for a reference type T this is Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' Kept out of ReadFile, so that reading a file loads no WPF assembly until one fails.
    ''' </summary>
    Private Shared Sub ShowLoadError(ByVal fileName As String)
        ' Any read or parse failure shows a message and ends the whole process with exit
        ' code 0, so the caller never sees the exception. OK is the only button, so Exit
        ' always runs.
        Dim result As MessageBoxResult = MessageBox.Show("File: " & fileName & " Failed to load. Please correct the test script and relaunch the tester.", "XML Parse Error", MessageBoxButton.OK, MessageBoxImage.Question)
        If result = MessageBoxResult.OK Then
            Environment.Exit(0)
        End If
    End Sub

End Class
End Namespace
