' Test script contract: Guid and product identity, a list of BaseCommand tests, TestResults, a
' manual-test flag, PreTest/PostTest and TestComplete.
Imports NetSim.Grade.Model

Namespace NetSim.EngineHelper
	Public Interface ITestScript
		Property ID As Guid
		Property ProductID As String
		Property ProductType As String
		Property Name As String
		Property Tests As List(Of BaseCommand)
		Property Results As TestResults
		Property ManualTestFlag As Boolean
		Sub PreTest()
		Sub PostTest()
		Event TestComplete()
	End Interface
End Namespace
