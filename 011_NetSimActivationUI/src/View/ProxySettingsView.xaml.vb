Namespace View

    ''' <summary>
    ''' Interaction logic for ProxySettingsView.xaml
    ''' </summary>
    Partial Public Class ProxySettingsView

        ''' <summary>
        ''' Builds the radio button and proxy button from the XAML. No logic is added here.
        ''' </summary>
        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

        End Sub

    End Class

End Namespace
