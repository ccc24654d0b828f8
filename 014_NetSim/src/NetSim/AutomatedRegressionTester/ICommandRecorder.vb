Namespace NetSim.AutomatedRegressionTester
	''' <summary>
	''' Call IsValidCommand before GetCommandRecord, which promises a valid command object.
	''' </summary>
	Public Interface ICommandRecorder

		''' <summary>
		''' Returns IsValidCommand
		''' </summary>
		''' <returns>true or false</returns>
		Function IsValidCommand() As Boolean

		''' <summary>
		''' Returns GetCommandRecord
		''' </summary>
		''' <returns>Returns a valid command object.</returns>
		Function GetCommandRecord() As BaseCommand

	End Interface
End Namespace
