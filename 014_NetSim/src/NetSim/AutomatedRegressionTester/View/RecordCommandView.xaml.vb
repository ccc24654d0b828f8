Namespace NetSim.AutomatedRegressionTester.View
	Partial Public Class RecordCommandView

	End Class
End Namespace
