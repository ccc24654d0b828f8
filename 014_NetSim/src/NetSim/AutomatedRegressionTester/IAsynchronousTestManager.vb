' Contract for running ITestScript items, with progress, completion and message events.
Namespace NetSim.AutomatedRegressionTester
	Public Interface IAsynchronousTestManager
		Inherits INotifyMessageReceived

		Event TestProgressChanged As EventHandler(Of TestProgressChangedEventArgs)
		Event TestCompleted As EventHandler(Of TestCompletedEventArgs)

		ReadOnly Property Tests As IEnumerable(Of ITestScript)

		Sub PreTest()
		Sub PostTest()

		''' <summary>
		''' ByRef lets an implementation replace the caller's script reference.
		''' </summary>
		Sub RunTest(ByRef test As ITestScript)
		Sub CancelTest()
	End Interface
End Namespace
