' Supplies the two data services: an ILabManager and an ITestScriptManager.
Namespace NetSim.AutomatedRegressionTester.Data
	Public Interface ITestEnvironmentFactory
		Function GetLabManager() As ILabManager
		Function GetTestScriptManager() As ITestScriptManager
	End Interface
End Namespace
