' Shows release notes that are read lazily from the XML file at MyReleaseNotesPath, and marks the
' first note as the latest. The checkbox starts from the DisplayReleaseNotes user setting, and its
' state is written back when the window closes.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Windows

Partial Class ReleaseNotesWindow
    Public Sub New()
        InitializeComponent()
        DisplayNotesCheckbox.IsChecked = MyUserSettings().DisplayReleaseNotes
    End Sub

    Private privateNotes As List(Of ReleaseNote)
    Public ReadOnly Property Notes As List(Of ReleaseNote)
        Get
            ' If opening the file fails, the field stays Nothing and the next read tries again. If
            ' deserializing fails, the empty list from the line below is kept.
            If privateNotes Is Nothing Then
                Try
                    Using mySR As New StreamReader(MyReleaseNotesPath)
                        privateNotes = New List(Of ReleaseNote)
                        ' The empty list is only used to give the serializer its type.
                        Dim SerializerObj As New XmlSerializer(privateNotes.GetType)

                        privateNotes = DirectCast(SerializerObj.Deserialize(mySR), List(Of ReleaseNote))
                        mySR.Close()

                        'Set the latest release note
                        If privateNotes.Count > 0 Then
                            ' The first entry in the file is treated as the newest, so the notes
                            ' must be stored newest first.
                            privateNotes(0).IsLatest = True
                        End If
                    End Using
                Catch ex As Exception
                    Application.Logger.Error(ex.ToString)
                End Try
            End If

            Return privateNotes
        End Get
    End Property

    Private Sub Button_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Me.Close()
    End Sub

    Private Sub ReleaseNotes_Closing(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        MyUserSettings().DisplayReleaseNotes = DisplayNotesCheckbox.IsChecked
    End Sub
End Class
