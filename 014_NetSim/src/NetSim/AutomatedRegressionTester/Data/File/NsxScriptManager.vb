' Loads the ExSim test scripts named in an NSX mapping file once, at construction, and hands out
' the same list on every GetTestScripts call. Each NetSimXVO's TestScriptName is resolved against
' the mapping file's own folder, deserialized as a TestScript, and tagged with that name and the
' product type ExSim. If the mapping file is missing or cannot be read, the list stays Nothing and
' GetTestScripts returns Nothing.
Imports log4net
Imports NetSim.EngineHelper
Imports NetSim.Data
Imports System.IO
Imports NetSim.AutomatedRegressionTester.Exam

Namespace NetSim.AutomatedRegressionTester.Data.File
''' <summary>
''' Returns an enumerable list of TestScripts that are in the lab mapping source directory.
''' </summary>
Public Class NsxScriptManager
    Implements ITestScriptManager

    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(NsxScriptManager))
    Private _Scripts As List(Of ITestScript)

    Public Sub New(scriptMappingPath As String)
        Try
            If System.IO.File.Exists(scriptMappingPath) Then
                Dim deserializer = New SimpleSerializer(Of List(Of NetSimXVO))()
                Dim mappings = deserializer.ReadFile(scriptMappingPath)
                If mappings IsNot Nothing Then
                    Dim testDeserializer = New SimpleSerializer(Of TestScript)
                    Dim scripts As New List(Of ITestScript)
                    Dim mappingPath = Path.GetDirectoryName(scriptMappingPath)
                    For Each mapping As NetSimXVO In mappings
                        ' TestScriptName is a file name relative to the mapping file's folder,
                        ' e.g. natTrans.artf beside the mapping file. A missing script is only
                        ' logged at debug level and skipped, so the list can be shorter than the
                        ' mappings.
                        Dim testPath = Path.Combine(mappingPath, mapping.TestScriptName)
                        If System.IO.File.Exists(testPath) Then
                            Dim script As TestScript = Nothing
                            script = testDeserializer.ReadFile(testPath)
                            If script IsNot Nothing Then
                                script.Name = mapping.TestScriptName
                                script.ProductType = "ExSim"
                                scripts.Add(script)
                            End If
                        Else
                            Log.DebugFormat("Expected script path does not exist. '{0}'", testPath)
                        End If
                    Next
                    ' Assigned only after the loop, so an exception partway through leaves
                    ' GetTestScripts returning Nothing rather than a partial list.
                    _Scripts = scripts
                Else
                    Log.Error("Simple serializer could not cast List of LabMappings")
                End If

            Else
                Log.ErrorFormat("Path to Lab Mapping file does not exist; expected path: '{0}'", scriptMappingPath)
            End If
        Catch ex As Exception
            Log.Error(ex)
        End Try
    End Sub

    Public Function GetTestScripts() As System.Collections.Generic.List(Of EngineHelper.ITestScript) Implements ITestScriptManager.GetTestScripts
        Return _Scripts
    End Function

End Class

End Namespace
