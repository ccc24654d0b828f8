Imports System.Windows
Imports NetSim.Activation.UI.ViewModel

Namespace View

    ''' <summary>
    ''' The window for activating more keys. It closes when its view model asks to (RequestClose).
    ''' </summary>
    Partial Public Class ActivateWindowView

        Public Sub New(ByVal pOwner As Window)
            InitializeComponent()
            Owner = pOwner
        End Sub

        Private Sub ActivateWindowView_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
            Dim vm = TryCast(e.NewValue, WorkspaceViewModel)
            If vm IsNot Nothing Then AddHandler vm.RequestClose, Sub() Close()
        End Sub

    End Class

End Namespace
