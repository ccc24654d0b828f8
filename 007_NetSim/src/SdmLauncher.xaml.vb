''' <summary>
''' Modal prompt for an address. Launch closes with DialogResult True and Cancel closes with False,
''' and after the dialog closes the caller reads the entered text through Address.
''' </summary>
Public Class SdmLauncher

    Public Sub New()
        InitializeComponent()
    End Sub

    Public ReadOnly Property Address As String
        Get
            Return AddressTextBox.Text
        End Get
    End Property

    Private Sub LaunchButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles LaunchButton.Click
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles CancelButton.Click
        Me.DialogResult = False
        Me.Close()
    End Sub
End Class
