' Code-behind for the credentials view. Its hyperlink handler opens the clicked link's address
' with the system's default handler through Process.Start.
Imports System.Diagnostics
Imports System.Windows.Controls
Imports System.Windows.Navigation

Namespace View 
    ''' <summary>
    '''     Interaction logic for UserCredentialsView.xaml
    ''' </summary>
    Public Class UserCredentialsView
        Private Sub Hyperlink_RequestNavigate(sender As Object, e As RequestNavigateEventArgs)
            Process.Start(e.Uri.ToString())
        End Sub
    End Class
End Namespace
