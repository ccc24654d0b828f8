' Declares a contract whose implementers return their test scripts as a list.
Imports NetSim.AutomatedRegressionTester.Data

Namespace NetSim.AutomatedRegressionTester.Data
Public Interface ITestScriptManager
    Function GetTestScripts() As List(Of ITestScript)

End Interface

End Namespace
