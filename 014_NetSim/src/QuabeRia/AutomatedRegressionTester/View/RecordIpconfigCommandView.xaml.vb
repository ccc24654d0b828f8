Namespace QuabeRia.AutomatedRegressionTester.View

    ''' <summary>
    ''' Interaction logic for RecordIpconfigCommandView.xaml
    ''' </summary>
    Public Partial Class RecordIpconfigCommandView

        ''' <summary>
        ''' InitializeComponent loads the XAML and sets the named fields, so it must run before they
        ''' are used.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
        End Sub

    End Class

End Namespace
