' Per-Guid lab lookups: topology text, loading text lines, and a list of completed Rtrs arrays.
Namespace NetSim.AutomatedRegressionTester.Data
	Public Interface ILabManager
		Function GetTopologyText(ByVal id As Guid) As String
		Function GetLoadingText(ByVal id As Guid) As String()
		Function GetCompletedRtrs(ByVal id As Guid) As List(Of String())
	End Interface
End Namespace
