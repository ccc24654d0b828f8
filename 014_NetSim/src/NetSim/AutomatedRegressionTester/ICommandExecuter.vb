' Runs a command via ExecuteCommand and signals through MessageReceived and CommandCompleted
' events.
Namespace NetSim.AutomatedRegressionTester
	Public Interface ICommandExecuter
		Inherits INotifyMessageReceived

		Event CommandCompleted As EventHandler(Of CommandCompletedEventArgs)
		Sub ExecuteCommand()
	End Interface
End Namespace
