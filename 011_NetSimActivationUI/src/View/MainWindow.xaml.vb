Imports System.Windows
Imports NetSim.Activation.UI.ViewModel

Namespace View

    ''' <summary>
    ''' The activation wizard. It closes when its view model asks to (RequestClose).
    ''' </summary>
    Partial Public Class MainWindow

        Private Sub MainWindow_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
            Dim vm = TryCast(e.NewValue, WorkspaceViewModel)
            If vm IsNot Nothing Then AddHandler vm.RequestClose, Sub() Close()
        End Sub

    End Class

End Namespace
