Namespace View

    Partial Public Class ActivationKeyView

        ''' <summary>
        ''' Builds the key text box, SKU text and status button from the XAML. No logic is added
        ''' here.
        ''' </summary>
        Public Sub New()
            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

        End Sub

    End Class

End Namespace
