Namespace QuabeRia.AutomatedRegressionTester.View

    ''' <summary>
    ''' Interaction logic for PauseCommandView.xaml
    ''' </summary>
    Public Partial Class PauseCommandView

        ''' <summary>
        ''' InitializeComponent loads the XAML and sets the named fields, so it must run before they
        ''' are used.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
        End Sub

    End Class

End Namespace
