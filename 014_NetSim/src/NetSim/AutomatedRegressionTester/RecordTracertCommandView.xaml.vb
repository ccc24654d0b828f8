' Declares RecordTracertCommandView with no members or behaviour of its own.
Namespace NetSim.AutomatedRegressionTester
	Public Class RecordTracertCommandView

	End Class
End Namespace
