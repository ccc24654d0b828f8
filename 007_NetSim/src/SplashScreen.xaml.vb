''' <summary>
''' Splash window that, once loaded, shows the application's major.minor.build version and an
''' initial status message. Callers can then replace the status text with UpdateProgress and the
''' image with SetSplashImageSource.
''' </summary>
Class SplashWindow
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Window1_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles SplashScreen.Loaded
        txbVersion.Text = String.Format("Version {0}.{1}.{2}", My.Application.Info.Version.Major.ToString, My.Application.Info.Version.Minor.ToString, My.Application.Info.Version.Build.ToString)
        UpdateProgress("Checking user credentials")
    End Sub

    Public Sub SetSplashImageSource(ByVal pImageSource As System.Windows.Media.Imaging.BitmapImage)
        ibSplash.Source = pImageSource
    End Sub

    Public Sub UpdateProgress(ByVal pString As String)
        txbProgress.Text = pString
    End Sub
End Class
