' Builds an ICommandExecuter for each kind of command, with one method per concrete command type,
' so every executer shares the same ExecuteCommand and event contract.
' ICommandExecuterProvider.GetCommandExecuter receives this factory, so an object that knows its
' own command type can call the matching method instead of the caller testing types.
Namespace NetSim.AutomatedRegressionTester
	Public Interface ICommandExecuterFactory
		Function GetSimpleCommandExecuter(command As SimpleCommand) As ICommandExecuter
		Function GetPingCommandExecuter(command As PingCommand) As ICommandExecuter
		Function GetShowCommandExecuter(command As ShowCommand) As ICommandExecuter
		Function GetTracerouteCommandExecuter(command As TracerouteCommand) As ICommandExecuter
		Function GetPauseCommandExecuter(command As PauseCommand) As ICommandExecuter
		Function GetIPConfigCommandExecuter(command As IpconfigCommand) As ICommandExecuter
		Function GetCtrlShift6XCommandExecuter(command As CtrlShift6XCommand) As ICommandExecuter
		Function GetNoteCommandExecuter(command As NoteCommand) As ICommandExecuter
		Function GetTracertCommandExecuter(command As TracertCommand) As ICommandExecuter
		Function GetDelayedDebugCommandExecuter(command As DelayedDebugCommand) As ICommandExecuter
		Function GetInstantDebugCommandExecuter(command As InstantDebugCommand) As ICommandExecuter

	End Interface
End Namespace
