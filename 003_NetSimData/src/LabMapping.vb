''' <summary>
''' Plain holder for a lab's ID, paths and device count; every property except Path is exposed
''' through ILabMapping.
''' </summary>
Public Class LabMapping
    Implements ILabMapping

    Public Property ID As System.Guid Implements ILabMapping.ID
    Public Property Path As String
    Public Property TopologyPath As String Implements ILabMapping.TopologyPath
    Public Property DocumentPath As String Implements ILabMapping.DocumentPath
    Public Property LoadingPath As String Implements ILabMapping.LoadingPath
    Public Property CompletedPath As String Implements ILabMapping.CompletedPath
    Public Property DeviceCount As Integer Implements ILabMapping.DeviceCount
End Class
