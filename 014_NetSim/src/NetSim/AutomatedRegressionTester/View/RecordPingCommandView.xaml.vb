Namespace NetSim.AutomatedRegressionTester.View
	Partial Public Class RecordPingCommandView

	End Class
End Namespace
