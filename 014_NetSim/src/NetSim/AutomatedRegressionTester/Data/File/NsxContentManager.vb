' Builds, once at construction, a lookup from lab Guid to lab folder by scanning an NSX folder
' tree and joining it to a mapping file, then serves files from those folders by Guid. The
' constructor passes the results of FindNetSimXItemsInDirectory and the deserialized NetSimXVO
' records to FindNetSimXPairsFromData, which produces _NsxDiscoveredPairs, the only state the
' ILabManager methods read. Each method finds the topology file through the TopFile key of the
' folder's setup.ini, and failures are logged and returned as Nothing.
Imports log4net
Imports System.IO
Imports NetSim.Data
Imports NetSim.EngineHelper
Imports NSimE = NetSim.AutomatedRegressionTester.Exam.NetSimXExtensions
Imports NetSim.AutomatedRegressionTester.Exam

Namespace NetSim.AutomatedRegressionTester.Data.File
''' <summary>
''' Collects NSX files from given location and uses NSX mappings file to associate labs with a Guid
''' </summary>
Public Class NsxContentManager
    Implements ILabManager

    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(NsxContentManager))
    Private ReadOnly _NsxMappingPath As String
    Private ReadOnly _NsxFolderPath As String
    Private ReadOnly _NsxMappings As List(Of NetSimXVO)
    Private ReadOnly _NsxMappingRootPath As String
    ''' <summary>
    ''' Maps each Guid to a lab folder path. A mapped ID with no matching folder holds an empty
    ''' string, and folders with no mapping or no QuestionID sit under random Guids that are made
    ''' anew on each construction.
    ''' </summary>
    Private ReadOnly _NsxDiscoveredPairs As IDictionary(Of Guid, String)

    Public Sub New(nsxMappingPath As String, nsxFolderPath As String)
        ' Both start as Nothing on purpose: the first FindNetSimXItemsInDirectory call creates
        ' them through its ByRef parameters, and later calls add to the same instances.
        Dim emptyItems As IList(Of String) = Nothing
        Dim contentDict As IDictionary(Of String, String) = Nothing
        Try
            'Collect all NSX folder paths from given root path
            If Directory.Exists(nsxFolderPath) Then

                'Ex. of nsxFolderPath (ONLY ONE parent folder with a bunch of labfolders)
                Dim dataDirs = Directory.GetDirectories(nsxFolderPath)
                ' Each subfolder is treated as one exam folder whose name becomes the SKU part of
                ' the keys, e.g. NSEX20S_Q2 for a case folder whose setup.ini has QuestionID Q2.
                For Each item In dataDirs
                    NSimE.FindNetSimXItemsInDirectory(item, contentDict, emptyItems)
                Next
            Else
                Log.ErrorFormat("Path to NSX item root folder does not exist; expected path: '{0}'", nsxFolderPath)
                ' Leaving here, or at the mapping check below, keeps _NsxDiscoveredPairs as
                ' Nothing, so each getter later hits its catch and returns Nothing.
                Exit Sub
            End If

            'Create a List of NSX mappings
            'this will typically read in a TestCaseMapping.xml file which map SKU_QuestionID to an ID.
            If System.IO.File.Exists(nsxMappingPath) Then
                Dim deserializer = New SimpleSerializer(Of List(Of NetSimXVO))
                _NsxMappings = deserializer.ReadFile(nsxMappingPath)
            Else
                Log.ErrorFormat("Path to NSX Mapping file does not exist; expected path: '{0}'", nsxMappingPath)
                Exit Sub
            End If

            ' Only mapping records whose ExsimExamSku_QuestionID key matches a discovered folder
            ' get a real path. Two records with the same ID make Dictionary.Add throw, which lands
            ' in the catch below.
            _NsxDiscoveredPairs = NSimE.FindNetSimXPairsFromData(content:=contentDict, _
                                                                 nsxItems:=_NsxMappings, _
                                                                 emptyPairs:=emptyItems)

            _NsxFolderPath = nsxFolderPath
            _NsxMappingPath = nsxMappingPath
            _NsxMappingRootPath = Path.GetDirectoryName(nsxMappingPath)

        Catch ex As Exception
            Log.Error(ex)
        End Try


    End Sub

#Region "ILabManager"

    Public Function GetCompletedRtrs(id As Guid) As System.Collections.Generic.List(Of String()) Implements ILabManager.GetCompletedRtrs
        Dim rtrs As New List(Of String())
        Try
            If _NsxDiscoveredPairs.ContainsKey(id) Then
                Dim labPath = _NsxDiscoveredPairs(id)
                Dim devCount As Integer
                ' An empty path, meaning a mapping with no folder, yields an empty list rather
                ' than Nothing, so callers can tell a missing lab from an unknown id.
                If String.IsNullOrEmpty(labPath) = False Then
                    Dim setupIni As New NetSim.AutomatedRegressionTester.Ini.IniFile(Path.Combine(labPath, "setup.ini"))
                    Dim topFile As New NetSim.AutomatedRegressionTester.Ini.IniFile(Path.Combine(labPath, setupIni.IniReadValue("Setup", "TopFile")))
                    Dim R As String = topFile.IniReadValue("General", "NumberOfRouters")
                    Dim S As String = topFile.IniReadValue("General", "NumberOfSwitches")
                    Dim P As String = topFile.IniReadValue("General", "NumberOfPCs")
                    ' The device count sums the three General counts in the topology file. For
                    ' example, 2 routers, 1 switch and 1 PC give 4, so grading1.rtr through
                    ' grading4.rtr are read. A missing or non-numeric count makes CInt throw, and
                    ' the method returns Nothing.
                    devCount = CInt(R) + CInt(S) + CInt(P)
                    ' grading.nwc only gates the loop and its own contents are not returned; each
                    ' .rtr file comes back as an array of its lines.
                    If System.IO.File.Exists(Path.Combine(labPath, "grading.nwc")) = True Then
                        For i As Integer = 1 To devCount
                            rtrs.Add((System.IO.File.ReadLines(Path.Combine(labPath, "grading" & i & ".rtr")).ToArray))
                        Next
                    End If
                End If
                Return rtrs
            End If
        Catch ex As Exception
            Log.Error(ex)
        End Try

        Return Nothing
    End Function

    Public Function GetLoadingText(id As Guid) As String() Implements ILabManager.GetLoadingText
        Try
            If _NsxDiscoveredPairs.ContainsKey(id) Then
                Dim labPath = _NsxDiscoveredPairs(id)
                If String.IsNullOrEmpty(labPath) Then Return Nothing
                Dim devCount As Integer
                Dim setupIni As New NetSim.AutomatedRegressionTester.Ini.IniFile(Path.Combine(labPath, "setup.ini"))
                Dim topFile As New NetSim.AutomatedRegressionTester.Ini.IniFile(Path.Combine(labPath, setupIni.IniReadValue("Setup", "TopFile")))
                Dim R As String = topFile.IniReadValue("General", "NumberOfRouters")
                Dim S As String = topFile.IniReadValue("General", "NumberOfSwitches")
                Dim P As String = topFile.IniReadValue("General", "NumberOfPCs")
                devCount = CInt(R) + CInt(S) + CInt(P)
                ' VB array bounds are inclusive, so this holds devCount + 1 slots: slot 0 for
                ' loading.nwc and slots 1 to devCount for loadingN.rtr. Without loading.nwc, every
                ' slot stays Nothing.
                Dim result(devCount) As String
                If System.IO.File.Exists(Path.Combine(labPath, "loading.nwc")) = True Then
                    result(0) = System.IO.File.ReadAllText(Path.Combine(labPath, "loading.nwc"))
                    For i As Integer = 1 To devCount
                        result(i) = System.IO.File.ReadAllText(Path.Combine(labPath, "loading" & i & ".rtr"))
                    Next
                End If

                Return result
            End If
        Catch ex As Exception
            Log.Error(ex)
        End Try

        Return Nothing
    End Function

    Public Function GetTopologyText(id As Guid) As String Implements ILabManager.GetTopologyText
        Try
            If _NsxDiscoveredPairs.ContainsKey(id) Then
                Dim labPath = _NsxDiscoveredPairs(id)
                If String.IsNullOrEmpty(labPath) Then Return Nothing
                Dim setupIni As New NetSim.AutomatedRegressionTester.Ini.IniFile(Path.Combine(labPath, "setup.ini"))
                Return System.IO.File.ReadAllText(Path.Combine(labPath, setupIni.IniReadValue("Setup", "TopFile")))
            End If
        Catch ex As Exception
            Log.Error(ex)
        End Try

        Return Nothing
    End Function
#End Region

End Class
End Namespace
