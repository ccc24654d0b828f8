' Shared MessageReceived event inherited by IAsynchronousTestManager and ICommandExecuter.
Namespace NetSim.AutomatedRegressionTester
	Public Interface INotifyMessageReceived
		Event MessageReceived As EventHandler(Of MessageReceivedEventArgs)
	End Interface
End Namespace
