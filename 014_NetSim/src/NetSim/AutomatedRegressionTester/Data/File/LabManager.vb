' Serves lab text from files listed in a mapping file that is deserialized at construction.
' Relative paths in each mapping are resolved against the mapping file's folder. Every method
' takes the first mapping whose ID matches, then reads the topology, loading or per-device .rtr
' files. If the mapping file is missing, mLabMappings stays Nothing, so each later call logs an
' exception and returns Nothing.
Imports System.IO
Imports NetSim.AutomatedRegressionTester.Data
Imports System.Linq
Imports NetSim.Data

Namespace NetSim.AutomatedRegressionTester.Data.File
Public Class LabManager
  Implements ILabManager

#Region "Variables"
  Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(LabManager))

  Private mLabMappingPath As String
  Private mLabMappings As List(Of LabMapping)
  Private mLabRoot As String

#End Region

#Region "Methods"

  Public Sub New(ByVal labMappingPath As String)
    Try
      If System.IO.File.Exists(labMappingPath) Then
        Dim mySerializer As New SimpleSerializer(Of List(Of LabMapping))
        mLabMappings = mySerializer.ReadFile(labMappingPath)

        mLabMappingPath = labMappingPath
        ' mLabRoot is the base folder for every path read later.
        mLabRoot = Path.GetDirectoryName(labMappingPath)
      Else
        Log.ErrorFormat("Path to Lab Mapping file does not exist; expected path: '{0}'", labMappingPath)
      End If
    Catch ex As Exception
      Log.Error(ex)
    End Try

  End Sub

#End Region

#Region " Implements ILabManager "

  Public Function GetCompletedRtrs(ByVal id As System.Guid) As List(Of String()) Implements ILabManager.GetCompletedRtrs

    Dim myList As New List(Of String())
    Try
      Dim myLab = mLabMappings.Where(Function(lm) (lm.ID = id)).FirstOrDefault

      If myLab Is Nothing Then
        Throw New ArgumentOutOfRangeException("id is not valid")
      End If

      ' Only the base name of CompletedPath is used; its own folder and extension are ignored.
      Dim fn = Path.GetFileNameWithoutExtension(myLab.CompletedPath)

      ' Devices are numbered from 1. For example, CompletedPath "done.txt" with DeviceCount 2
      ' reads done1.rtr and done2.rtr from myLab.Path under mLabRoot.
      For i = 1 To myLab.DeviceCount
        ' A missing device file throws, and the partly filled list is dropped in favour of
        ' Nothing.
        myList.Add(System.IO.File.ReadLines(Path.Combine(mLabRoot, myLab.Path, fn & i & ".rtr")).ToArray)
      Next

      Return myList

    Catch ex As Exception
      Log.Error(ex)
    End Try
    Return Nothing
  End Function

  Public Function GetLoadingText(ByVal id As System.Guid) As String() Implements ILabManager.GetLoadingText
    Try
      Dim myLab = mLabMappings.Where(Function(lm) (lm.ID = id)).FirstOrDefault

      ' An unknown ID gives an empty array here, while the other two methods give Nothing.
      If myLab Is Nothing Then Return (New String() {})

      If myLab.LoadingPath IsNot Nothing Then
        ' This has DeviceCount + 1 slots. For example, LoadingPath "x/load.nwc" with 2 devices
        ' gives {load.nwc text, load1.rtr text, load2.rtr text}, each as one whole string rather
        ' than split into lines.
        Dim myList(myLab.DeviceCount) As String

        myList(0) = System.IO.File.ReadAllText(Path.Combine(mLabRoot, myLab.LoadingPath))
        Dim fn = Path.GetFileNameWithoutExtension(myLab.LoadingPath)

        For i = 1 To myLab.DeviceCount
          myList(i) = System.IO.File.ReadAllText(Path.Combine(mLabRoot, myLab.Path, fn & i & ".rtr"))
        Next

        Return myList
      End If

      ' A lab without a LoadingPath also yields an empty array.
      Return (New String() {})

    Catch ex As Exception
      Log.Error(ex)
    End Try

    Return Nothing
  End Function

  Public Function GetTopologyText(ByVal id As System.Guid) As String Implements ILabManager.GetTopologyText
    Try
      Dim myLab = mLabMappings.Where(Function(lm) (lm.ID = id)).FirstOrDefault

      If myLab Is Nothing Then
        Throw New ArgumentOutOfRangeException("id is not valid")
      End If

      Return System.IO.File.ReadAllText(Path.Combine(mLabRoot, myLab.TopologyPath))

    Catch ex As Exception
      Log.Error(ex)
    End Try
    Return Nothing
  End Function

#End Region

End Class
End Namespace
