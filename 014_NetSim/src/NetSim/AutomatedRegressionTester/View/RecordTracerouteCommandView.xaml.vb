Namespace NetSim.AutomatedRegressionTester.View
	Partial Public Class RecordTracerouteCommandView

	End Class
End Namespace
