' Routes each lab ID to one of three underlying lab managers: file-based NetSim, NSX content, or
' file-based standalone. The choice depends on which script list first contains that ID. The
' routing table is built once in the constructor, and every ILabManager call then looks up the ID
' and delegates to the chosen manager. Unknown IDs and delegate failures are logged and returned
' as Nothing.
Imports System.IO
Imports NetSim.Data
Imports NetSim.AutomatedRegressionTester.Data

Namespace NetSim.AutomatedRegressionTester.Data.File
Public Class AggregatedLabManager
  Implements ILabManager

#Region "Variables"
  Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(AggregatedLabManager))

  ''' <summary>
  ''' Many keys point to the same three manager instances, so each source is loaded only once
  ''' however many scripts it has.
  ''' </summary>
  Private _LabManagers As IDictionary(Of Guid, ILabManager)
#End Region

#Region "Methods"

  Public Sub New(ByVal netsimLabMappingPath As String, ByVal nsxMappingPath As String, ByVal nsxFolderPath As String, ByVal standAloneLabMappingPath As String, ByVal scriptManager As AggregatedScriptManager)
    Dim netsimLabManager As ILabManager = New LabManager(netsimLabMappingPath)
    Dim nsxLabManager As ILabManager = New NsxContentManager(nsxMappingPath, nsxFolderPath)
    Dim standAloneLabManager As ILabManager = New LabManager(standAloneLabMappingPath)

    _LabManagers = New Dictionary(Of Guid, ILabManager)

    For Each script In scriptManager.NetSimTestScripts
      ' NetSim scripts are added first, so they win any ID clash with the NSX or standalone lists.
      If Not _LabManagers.ContainsKey(script.ID) Then _LabManagers.Add(script.ID, netsimLabManager)
    Next

    For Each script In scriptManager.NsxTestScripts
      ' An ID already in the dictionary keeps its first entry. This includes an ID
      ' that also appears in NetSim or is repeated here.
      If Not _LabManagers.ContainsKey(script.ID) Then _LabManagers.Add(script.ID, nsxLabManager)
    Next

    For Each script In scriptManager.StandAloneTestScripts
      ' Standalone scripts only claim IDs that neither earlier list used.
      If Not _LabManagers.ContainsKey(script.ID) Then _LabManagers.Add(script.ID, standAloneLabManager)
    Next

  End Sub

#End Region

#Region " Implements ILabManager "

  Public Function GetCompletedRtrs(ByVal id As System.Guid) As System.Collections.Generic.List(Of String()) Implements ILabManager.GetCompletedRtrs
    Try
      Dim myManager As ILabManager
      If (_LabManagers.ContainsKey(id)) Then
        myManager = _LabManagers(id)
      Else
        ' Caught just below, so an ID that no script list contained yields Nothing after logging.
        Throw New ArgumentOutOfRangeException("id is not valid")
      End If

      ' Results from the delegate, including Nothing or empty lists, pass through unchanged.
      Return myManager.GetCompletedRtrs(id)

    Catch ex As Exception
      Log.Error(ex)
    End Try

    Return Nothing
  End Function

  Public Function GetLoadingText(ByVal id As System.Guid) As String() Implements ILabManager.GetLoadingText
    Try
      Dim manager As ILabManager

      If (_LabManagers.ContainsKey(id)) Then
        manager = _LabManagers(id)
      Else
        ' Same lookup rule as GetCompletedRtrs: an unknown ID logs and returns Nothing, not an
        ' empty array.
        Throw New ArgumentOutOfRangeException("id is not valid")
      End If

      Return manager.GetLoadingText(id)

    Catch ex As Exception
      Log.Error(ex)
    End Try

    Return Nothing
  End Function

  Public Function GetTopologyText(ByVal id As System.Guid) As String Implements ILabManager.GetTopologyText
    Try
      Dim manager As ILabManager

      If (_LabManagers.ContainsKey(id)) Then
        manager = _LabManagers(id)
      Else
        Throw New ArgumentOutOfRangeException("id is not valid")
      End If

      ' Delegates with the same ID, so the chosen manager must know the lab under that exact GUID.
      Return manager.GetTopologyText(id)

    Catch ex As Exception
      Log.Error(ex)
    End Try

    Return Nothing
  End Function

#End Region

End Class
End Namespace
