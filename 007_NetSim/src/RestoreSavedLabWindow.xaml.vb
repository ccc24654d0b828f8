''' <summary>
''' Asks whether to resume a saved lab or start over. The shared Show hides the base Show and
''' returns the modal result: True for Resume and Cancel, False for Start Over. When the checkbox is
''' ticked, Resume or Start Over stores the choice and sets RememberRestoreLabDecision, while Cancel
''' stores nothing. The constructor builds the exclamation image and sets the main window as owner
''' before InitializeComponent.
''' </summary>
Public Class RestoreSavedLabDialog

    ''' <summary>
    ''' Exposes the exclamation icon to the user as Image source to show in our WPF dialog
    ''' </summary>
    Public Property ImageSource As System.Windows.Media.ImageSource

    Private Sub ResumeButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If SettingCheckBox.IsChecked = True Then
            MyUserSettings.RestoreLabDecision = True
            MyUserSettings.RememberRestoreLabDecision = True
        End If

        DialogResult = True
        Me.Close()
    End Sub

    Private Sub StartOverButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If SettingCheckBox.IsChecked Then
            MyUserSettings.RestoreLabDecision = False
            MyUserSettings.RememberRestoreLabDecision = True
        End If
        DialogResult = False
        Me.Close()
    End Sub

    Public Shared Shadows Function Show() As Boolean
        Dim App As New RestoreSavedLabDialog

        Return App.ShowDialog
    End Function

    Private Sub CancelButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        DialogResult = True
        Me.Close()
    End Sub

    Public Sub New()
        ImageSource = Common.ToImageSource(System.Drawing.SystemIcons.Exclamation)
        Owner = Application.Current.MainWindow
        InitializeComponent()
    End Sub
End Class
