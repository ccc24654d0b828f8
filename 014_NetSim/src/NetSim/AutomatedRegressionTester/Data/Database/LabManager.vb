' Reads lab content from a SQL CE database file, through DataManagement. Each public method looks
' up a lab by its GUID and turns stored byte data into ASCII text. Errors are logged and reported
' as Nothing rather than thrown. If the constructor fails, mDataContext stays Nothing, so every
' later call logs an exception and returns Nothing.
Imports NetSim.Data
Imports System.IO
Imports NetSim.AutomatedRegressionTester.Data
Imports NetSim.AutomatedRegressionTester

Namespace NetSim.AutomatedRegressionTester.Data.Database
Public Class LabManager
  Implements ILabManager

#Region "Variables"
  Private mDataContext As NetSim.Data.DataManagement
#End Region

#Region "Methods"
  Sub New()
    Try
      mDataContext = New NetSim.Data.DataManagement(MyStandardDBConnectionString, DataManagement.RDBMS_Enum.SQLCE)
    Catch ex As Exception
      Log.Error(ex)
    End Try
  End Sub

  Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(LabManager))

  ''' <summary>
  ''' Builds the common application data folder plus two fixed subfolders, joined with the platform
  ''' separator.
  ''' </summary>
  Private Function MyCommonApplicationDataDirectory() As String
    Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & _
           Path.DirectorySeparatorChar & "Selnero Software" & Path.DirectorySeparatorChar & "Selnero NetSim 10"
  End Function

  ''' <summary>
  ''' The database file always sits directly in that folder, so the path does not depend on any
  ''' argument.
  ''' </summary>
  Private Function MyStandardDBPath() As String
    Return MyCommonApplicationDataDirectory() & Path.DirectorySeparatorChar & "NetSimData.sdf"
  End Function

  Private Function MyStandardDBConnectionString() As String
    Return "Data Source=" & MyStandardDBPath() & _
          ";Password=<db-password>" & _
          ";Persist Security Info=True"
  End Function

  ''' <summary>
  ''' ASCII decoding turns any byte above 127 into '?'. Splitting on CR LF means a text such as "a"
  ''' CR LF "b" CR LF gives {"a", "b", ""}, and lines ending in LF alone stay joined.
  ''' </summary>
  Private Function GetConvertedData(ByVal pData() As Byte) As String()
    Return Split(System.Text.ASCIIEncoding.ASCII.GetString(pData), vbCrLf)
  End Function


  ''' <summary>
  ''' Produces one line array per file, in the order the files are enumerated.
  ''' </summary>
  Private Function GetConvertedDataList(ByVal pFiles As IEnumerable(Of NetSim.Data.IFile)) As List(Of String())
    Dim myList As New List(Of String())
    For Each myRtrs In pFiles
      myList.Add(GetConvertedData(myRtrs.Data))
    Next
    Return myList
  End Function


  Public Function GetCompletedRtrs(ByVal id As System.Guid) As System.Collections.Generic.List(Of String()) Implements ILabManager.GetCompletedRtrs
    Try
      Return GetConvertedDataList(mDataContext.GetLabCompletedRtrsByID(id))
    Catch ex As Exception
      Log.Error(ex)
    End Try
    Return Nothing
  End Function

  ''' <summary>
  ''' SingleOrDefault throws if two sim rows share the lab ID; that is caught below and gives
  ''' Nothing. An unknown ID gives an empty array, so empty means "not found" and Nothing means
  ''' "error".
  ''' </summary>
  Public Function GetLoadingText(ByVal id As System.Guid) As String() Implements ILabManager.GetLoadingText
    Try
      Dim mySim = (
                  From loadData In mDataContext.Sim_DB
                  Where loadData.DBLabID = id
                  ).SingleOrDefault

      If mySim Is Nothing Then Return (New String() {})

      ' A lab with no routers returns an empty array even when it has Nwc data.
      If mySim.Rtrs.Count > 0 Then
        ' A VB bound of Count makes Count + 1 slots: slot 0 holds the Nwc text and slots 1 to
        ' Count hold the routers. For example, 3 routers give 4 strings.
        Dim myReturnList(mySim.Rtrs.Count) As String
        myReturnList(0) = System.Text.ASCIIEncoding.ASCII.GetString(mySim.Nwc.Data, 0, mySim.Nwc.Data.Count)
        For i = 1 To mySim.Rtrs.Count
          myReturnList(i) = System.Text.ASCIIEncoding.ASCII.GetString(mySim.Rtrs(i - 1).Data, 0, mySim.Rtrs(i - 1).Data.Count)
        Next
        Return myReturnList
      End If
      Return (New String() {})
    Catch ex As Exception
      Log.Error(ex)
    End Try
    Return Nothing
  End Function

  Public Function GetTopologyText(ByVal id As System.Guid) As String Implements ILabManager.GetTopologyText
    Try

      Dim mySim = (
                  From loadData In mDataContext.Sim_DB
                  Where loadData.DBLabID = id
                  ).SingleOrDefault

      If mySim Is Nothing Then
        ' This is caught just below, so callers get Nothing rather than the exception.
        Throw New ArgumentOutOfRangeException("id is not valid")
      End If

      Return System.Text.ASCIIEncoding.ASCII.GetString(mySim.Topology.Data, 0, mySim.Topology.Data.Count)

    Catch ex As Exception
      Log.Error(ex)
    End Try
    Return Nothing
  End Function

#End Region
End Class
End Namespace
