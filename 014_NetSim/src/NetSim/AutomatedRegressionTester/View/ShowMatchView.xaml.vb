Namespace NetSim.AutomatedRegressionTester.View
	Partial Public Class ShowMatchView

	End Class
End Namespace
