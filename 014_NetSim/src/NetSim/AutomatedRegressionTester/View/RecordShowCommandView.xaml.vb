Namespace NetSim.AutomatedRegressionTester.View
	Partial Public Class RecordShowCommandView

	End Class
End Namespace
