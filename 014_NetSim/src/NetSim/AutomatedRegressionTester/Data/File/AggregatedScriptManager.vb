' Loads test scripts once at construction from three sources: two file-based TestScriptManager
' instances and one NsxScriptManager. It keeps each source's scripts in its own list and also
' builds a combined list. AggregatedLabManager reads the separate lists to route lab IDs, while
' ITestScriptManager callers get the combined list. If any step throws, it is logged, and fields
' not yet assigned stay Nothing.
Imports System.Diagnostics.CodeAnalysis
Imports NetSim.Data
Imports NetSim.AutomatedRegressionTester.Data

Namespace NetSim.AutomatedRegressionTester.Data.File
Public Class AggregatedScriptManager
  Implements ITestScriptManager

#Region "Variables"
  Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(AggregatedScriptManager))

  Private _NetSimScriptManager As ITestScriptManager
  Private _NsxScriptManager As ITestScriptManager
  Private _StandAloneManager As ITestScriptManager

  ''' <summary>
  ''' Order is NetSim, then NSX, then standalone, and duplicate IDs are kept.
  ''' </summary>
  Private _TestScripts As List(Of ITestScript)

  Private _NetSimTestScripts As IList(Of ITestScript)
  Private _NsxTestScripts As IList(Of ITestScript)
  Private _StandAloneTestScripts As IList(Of ITestScript)
#End Region

#Region "Methods"
  Public Sub New(ByVal netsimScriptMappingPath As String, ByVal nsxScriptMappingPath As String, ByVal standAloneMappingPath As String)
    Try

      Log.DebugFormat("NetSim Script Path '{0}'", netsimScriptMappingPath)
      Log.DebugFormat("NetSimX Script Path '{0}'", nsxScriptMappingPath)
      Log.DebugFormat("Standalone Script Path '{0}'", standAloneMappingPath)

      _NetSimScriptManager = New File.TestScriptManager(netsimScriptMappingPath)
      _NsxScriptManager = New NsxScriptManager(nsxScriptMappingPath)
      _StandAloneManager = New File.TestScriptManager(standAloneMappingPath)

      ' Each list is a new copy taken now, so later changes in a source manager's list are not
      ' seen here.
      _NetSimTestScripts = New List(Of ITestScript)(_NetSimScriptManager.GetTestScripts)
      _NsxTestScripts = New List(Of ITestScript)(_NsxScriptManager.GetTestScripts)
      _StandAloneTestScripts = New List(Of ITestScript)(_StandAloneManager.GetTestScripts)

      Log.DebugFormat("Number of NetSim/NetSimX/Standalone scripts found '{0}/{1}/{2}'",
                      _NetSimTestScripts.Count, _NsxTestScripts.Count, _StandAloneTestScripts.Count)

      _TestScripts = New List(Of ITestScript)
      _TestScripts.AddRange(_NetSimTestScripts)
      _TestScripts.AddRange(_NsxTestScripts)
      _TestScripts.AddRange(_StandAloneTestScripts)

    Catch ex As Exception
      Log.Error(ex)
    End Try
  End Sub

#End Region

  ''' <summary>
  ''' Returns Nothing if construction failed before this list was assigned.
  ''' </summary>
  Public ReadOnly Property NetSimTestScripts As IEnumerable(Of ITestScript)
    Get
      Return _NetSimTestScripts
    End Get
  End Property

  Public ReadOnly Property NsxTestScripts As IEnumerable(Of ITestScript)
    Get
      Return _NsxTestScripts
    End Get
  End Property

  Public ReadOnly Property StandAloneTestScripts As IEnumerable(Of ITestScript)
    Get
      Return _StandAloneTestScripts
    End Get
  End Property

#Region " Implements ITestScriptManager "

  ''' <summary>
  ''' Returns the same list instance on every call, so a caller that changes it changes what later
  ''' callers see.
  ''' </summary>
  Public Function GetTestScripts() As System.Collections.Generic.List(Of ITestScript) Implements ITestScriptManager.GetTestScripts
    Return _TestScripts
  End Function

#End Region

End Class
End Namespace
