Imports System.Windows

Namespace NetSim.AutomatedRegressionTester.View

	Partial Public Class RecordScriptView

		Private Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)

		End Sub
	End Class
End Namespace
