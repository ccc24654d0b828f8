' Window that shows tips and closes either on request from its view model or when any key is
' pressed. Closing the window runs the view model's CloseCommand, so removing highlight adorners
' and saving settings happen however the window is closed.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input

Namespace View
Public Class TipWindowView

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub OnDataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        ' Wiring CloseExecuted to Close lets the view model shut the window when Next passes the
        ' last tip.
        If TypeOf e.NewValue Is ViewModel.WorkspaceViewModel Then
            AddHandler CType(e.NewValue, ViewModel.TipWindowViewModel).CloseExecuted, AddressOf Close
        End If
    End Sub

    Protected Overrides Sub OnClosing(e As System.ComponentModel.CancelEventArgs)
        MyBase.OnClosing(e)
        ' A cancelled close must not run the close command, because that command removes adorners
        ' and saves settings.
        If e.Cancel Then Exit Sub

        ' Notify the close command of this window's desire to be closed
        Dim workspace As ViewModel.TipWindowViewModel = TryCast(Me.DataContext, ViewModel.TipWindowViewModel)
        If workspace IsNot Nothing Then
            workspace.CloseCommand.Execute(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Any key press closes the window.
    ''' </summary>
    Private Sub TipWindowView_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Me.Close()
    End Sub

End Class
End Namespace
