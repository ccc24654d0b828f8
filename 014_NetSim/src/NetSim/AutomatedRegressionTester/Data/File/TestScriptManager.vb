' Loads test scripts from a lab mapping file once, at construction, and returns that same list
' from GetTestScripts. Each LabMapping's Path names a lab folder beside the mapping file; that
' folder's test.artf is deserialized as a TestScript and named after the folder. A missing or
' unreadable mapping file leaves the list Nothing.
Imports log4net
Imports NetSim.EngineHelper
Imports NetSim.Data
Imports System.IO

Namespace NetSim.AutomatedRegressionTester.Data.File
''' <summary>
''' Returns an enumerable list of TestScripts that are in the lab mapping source directory.
''' </summary>
Public Class TestScriptManager
    Implements ITestScriptManager

    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(TestScriptManager))
    Private mScripts As List(Of ITestScript)

    Public Sub New(labMappingPath As String)
        Try
            If System.IO.File.Exists(labMappingPath) Then
                Dim deserializer = New SimpleSerializer(Of List(Of LabMapping))()
                Dim mappings = deserializer.ReadFile(labMappingPath)
                If mappings IsNot Nothing Then
                    Dim testDeserializer = New SimpleSerializer(Of TestScript)
                    Dim scripts As New List(Of ITestScript)
                    Dim mappingPath = Path.GetDirectoryName(labMappingPath)
                    For Each mapping As LabMapping In mappings
                        ' For example, a mapping file in C:\labs with Path Lab1 looks for
                        ' C:\labs\Lab1\test.artf. Unlike the NSX variant, no ProductType is set
                        ' here.
                        Dim testPath = Path.Combine(mappingPath, mapping.Path, "test.artf")
                        If System.IO.File.Exists(testPath) Then
                            Dim script As TestScript
                            script = testDeserializer.ReadFile(testPath)
                            If script IsNot Nothing Then
                                script.Name = mapping.Path
                                scripts.Add(script)
                            End If
                        Else
                            Log.DebugFormat("Expected script path does not exist. '{0}'", testPath)
                        End If
                    Next
                    ' Assigned only after the loop, so an exception partway through leaves
                    ' GetTestScripts returning Nothing rather than a partial list.
                    mScripts = scripts
                Else
                    Log.Error("Simple serializer could not cast List of LabMappings")
                End If

            Else
                Log.ErrorFormat("Path to Lab Mapping file does not exist; expected path: '{0}'", labMappingPath)
            End If
        Catch ex As Exception
            Log.Error(ex)
        End Try
    End Sub

    Public Function GetTestScripts() As System.Collections.Generic.List(Of EngineHelper.ITestScript) Implements ITestScriptManager.GetTestScripts
        Return mScripts
    End Function

End Class

End Namespace
