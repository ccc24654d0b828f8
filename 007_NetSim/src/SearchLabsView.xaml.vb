''' <summary>
''' Code-behind whose constructor only loads the view's XAML-defined interface.
''' </summary>
Class SearchLabsView
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
