Namespace View

    Partial Public Class ActivateKeysView

        ''' <summary>
        ''' Builds the named controls from the XAML. The code-behind adds no logic of its own.
        ''' </summary>
        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

        End Sub

    End Class

End Namespace
