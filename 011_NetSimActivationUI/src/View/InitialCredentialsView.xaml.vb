Imports System.Windows
Imports System.Windows.Navigation
Imports System.Diagnostics

Namespace View

    ''' <summary>
    ''' Interaction logic for InitialCredentialsView.xaml
    ''' </summary>
    Partial Public Class InitialCredentialsView

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

        End Sub

        ''' <summary>
        ''' Opens the link target through the shell, which for a web address means the default
        ''' browser.
        ''' </summary>
        Private Sub Hyperlink_RequestNavigate(sender As Object, e As RequestNavigateEventArgs)
            Process.Start(e.Uri.ToString())
        End Sub

    End Class

End Namespace
