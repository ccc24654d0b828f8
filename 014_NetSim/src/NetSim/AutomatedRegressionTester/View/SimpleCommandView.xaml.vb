Namespace NetSim.AutomatedRegressionTester.View
	Partial Public Class SimpleCommandView

	End Class
End Namespace
