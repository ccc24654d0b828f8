' Chooses the data sources for a NetSim regression run from three constructor strings; each call
' builds a new manager.
Imports NetSim.AutomatedRegressionTester.Data
Imports NetSim.EngineHelper

Namespace NetSim.AutomatedRegressionTester.Data
''' <summary>
''' Collects a ILabManager and ITestScriptManager to use for NetSim regression testing.
''' </summary>
Public Class NetSimTestEnvironmentFactory
    Implements ITestEnvironmentFactory

    Private _LabSourcePath As String
    Private _LabMappingPath As String
    Private _LabSource As String

    Public Sub New(labSourcePath As String, labMappingPath As String, labSource As String)
        _LabMappingPath = labMappingPath
        _LabSourcePath = labSourcePath
        _LabSource = labSource
    End Sub

#Region "ITestEnvironmentFactory"

    Public Function GetLabManager() As ILabManager Implements ITestEnvironmentFactory.GetLabManager
        ' Only the exact value Database selects the database lab manager. Any other value,
        ' including Nothing, falls back to files under the lab source path.
        If _LabSource = "Database" Then
            Return New Database.LabManager()

        Else
            ' Use file
            Return New File.LabManager(_LabSourcePath)
        End If
    End Function

    Public Function GetTestScriptManager() As ITestScriptManager Implements ITestEnvironmentFactory.GetTestScriptManager
        ' Test scripts always come from the lab mapping file, whichever lab source was chosen.
        Return New File.TestScriptManager(_LabMappingPath)
    End Function
#End Region

End Class
End Namespace
