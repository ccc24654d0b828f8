''' <summary>
''' Contracts for stored files, lab path mappings and items carrying an Ordinal; SimFile implements
''' IFile and Section implements IOrderable.
''' </summary>
Public Interface IFile

    Property Name As String
    Property Data As Byte()
    ReadOnly Property Size As Integer
    Property Type As FileType
    Property Ordinal As Integer

End Interface

Public Interface ILabMapping

    Property ID As Guid
    Property TopologyPath As String
    Property DocumentPath As String
    Property CompletedPath As String
    Property LoadingPath As String
    Property DeviceCount As Integer

End Interface

Public Interface IOrderable

    Property Ordinal As Integer

End Interface
