Namespace View

    Partial Public Class ActivationModeView

        ''' <summary>
        ''' Builds the layout from the XAML. This view holds no logic of its own.
        ''' </summary>
        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

        End Sub

    End Class

End Namespace
