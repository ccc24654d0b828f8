' Lets an object choose its executer from a supplied ICommandExecuterFactory.
Namespace NetSim.AutomatedRegressionTester
	Public Interface ICommandExecuterProvider
		Function GetCommandExecuter(factory As ICommandExecuterFactory) As ICommandExecuter
	End Interface
End Namespace
