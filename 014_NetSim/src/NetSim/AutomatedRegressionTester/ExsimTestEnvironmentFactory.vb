' Supplies NSX-only lab and script managers, both built from the same mapping path. Each Get call
' creates a new manager, so two calls never share an instance.
Imports NetSim.AutomatedRegressionTester.Data

Namespace NetSim.AutomatedRegressionTester
Public Class ExsimTestEnvironmentFactory
  Implements NetSim.AutomatedRegressionTester.Data.ITestEnvironmentFactory

  Private _NsxMappingPath As String
  Private _NsxSourcePath As String

  Sub New(ByVal labSourcePath As String, ByVal labMappingPath As String)
    _NsxMappingPath = labMappingPath
    _NsxSourcePath = labSourcePath
  End Sub

  Public Function GetLabManager() As ILabManager Implements ITestEnvironmentFactory.GetLabManager
    ' The constructor takes the source path first, but NsxContentManager takes the mapping path
    ' first.
    Return New File.NsxContentManager(_NsxMappingPath, _NsxSourcePath)
  End Function

  Public Function GetTestScriptManager() As ITestScriptManager Implements ITestEnvironmentFactory.GetTestScriptManager
    Return New File.NsxScriptManager(_NsxMappingPath)
  End Function

End Class
End Namespace
