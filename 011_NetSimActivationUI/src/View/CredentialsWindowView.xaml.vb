Imports System.ComponentModel
Imports NetSim.Activation.UI.ViewModel

Namespace View

    ''' <summary>
    ''' Interaction logic for CredentialsWindowView.xaml
    ''' </summary>
    Public Partial Class CredentialsWindowView

        Public Property IsClosing As Boolean

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

        End Sub

        ''' <summary>
        ''' A close started by the window itself is sent through the view model's close command. The
        ''' check on HasRequestedClose skips this when the close began with that command.
        ''' </summary>
        Private Sub CredentialsWindowView_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
            Dim LCredentialsWindowViewModel As CredentialsWindowViewModel = TryCast(DataContext, CredentialsWindowViewModel)
            If LCredentialsWindowViewModel IsNot Nothing Then
                If Not LCredentialsWindowViewModel.HasRequestedClose Then
                    ' IsClosing is already True when the command runs.
                    IsClosing = True
                    LCredentialsWindowViewModel.CloseCommand.Execute(Nothing)
                End If
            End If
        End Sub

    End Class

End Namespace
