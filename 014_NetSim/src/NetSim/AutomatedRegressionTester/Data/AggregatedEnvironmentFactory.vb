' Builds one aggregated script manager and one aggregated lab manager over three sources (a NetSim
' mapping, an NSX mapping with its folder, and a standalone mapping), all at construction. Both
' Get methods then hand out those same instances. The lab manager is built from the script
' manager, so the script manager must be created first.
Imports NetSim.Data

Namespace NetSim.AutomatedRegressionTester.Data
Public Class AggregatedEnvironmentFactory
  Implements ITestEnvironmentFactory

  Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(AggregatedEnvironmentFactory))

  Private ReadOnly _NetSimScriptPath As String
  Private ReadOnly _NsxScriptPath As String
  Private ReadOnly _NsxFolderSource As String
  Private ReadOnly _StandAloneScriptPath As String
  Private _LabManager As ILabManager
  Private _ScriptManager As ITestScriptManager

  Public Sub New(ByVal netsimScriptMappingPath As String, ByVal nsxScriptMappingPath As String, ByVal nsxFolderSource As String, ByVal standAloneScriptPath As String)
    _NetSimScriptPath = netsimScriptMappingPath
    _NsxScriptPath = nsxScriptMappingPath
    _NsxFolderSource = nsxFolderSource
    _StandAloneScriptPath = standAloneScriptPath

    InitializeContentManagers()
  End Sub

  Private Sub InitializeContentManagers()
    ' Order matters: AggregatedLabManager reads the script lists from this manager to decide which
    ' source serves each lab ID, so swapping these two lines would pass Nothing.
    _ScriptManager = New File.AggregatedScriptManager(_NetSimScriptPath, _NsxScriptPath, _StandAloneScriptPath)
    _LabManager = New File.AggregatedLabManager(_NetSimScriptPath, _NsxScriptPath, _NsxFolderSource, _StandAloneScriptPath, _ScriptManager)
  End Sub

  ''' <summary>
  ''' Returns the shared instance made in the constructor, so every caller works with the same
  ''' routing table.
  ''' </summary>
  Public Function GetLabManager() As ILabManager Implements ITestEnvironmentFactory.GetLabManager
    Return _LabManager
  End Function

  Public Function GetTestScriptManager() As ITestScriptManager Implements ITestEnvironmentFactory.GetTestScriptManager
    Return _ScriptManager
  End Function

End Class
End Namespace
