Imports System.Windows

Namespace NetSim.AutomatedRegressionTester.View

	Partial Public Class RecordScriptView

		Private Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)

		End Sub

		''' <summary>
		''' File > Close (the view model's CloseEditCommand) raises ExitEdit, which closes the window.
		''' </summary>
		Private Sub RecordScriptView_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
			Dim vm = TryCast(e.NewValue, RecordScriptViewModel)
			If vm IsNot Nothing Then AddHandler vm.ExitEdit, Sub() Close()
		End Sub
	End Class
End Namespace
