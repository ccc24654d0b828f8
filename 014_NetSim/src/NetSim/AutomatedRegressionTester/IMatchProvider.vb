' Supplies a MatchPair through GetMatch alongside a read-only MatchString.
Namespace NetSim.AutomatedRegressionTester
	Public Interface IMatchProvider
		Function GetMatch() As MatchPair

		ReadOnly Property MatchString As String

	End Interface
End Namespace
