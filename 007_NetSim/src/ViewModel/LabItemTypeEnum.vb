Namespace ViewModel
''' <summary>
''' Type of what the tree view node represents
''' </summary>
''' <remarks></remarks>
Public Enum LabItemTypeEnum
    ''' <summary>
    ''' Lab pack. A single zip file
    ''' </summary>
    ''' <remarks></remarks>
    LabPack
    ''' <summary>
    ''' A section within a lab pack. A directory in the zip file containing zip files directly under it
    ''' </summary>
    ''' <remarks></remarks>
    Section
    ''' <summary>
    ''' A single lab
    ''' </summary>
    ''' <remarks></remarks>
    Lab
End Enum
End Namespace
