' Declares the data-access contracts: one manager per stored kind, plus IDataManager, which hands
' out each manager and commits through Save. The creation methods take the parent's ID, forming a
' chain of product, lab pack, section, lab and file, and curricula can be listed by lab. Lookups
' go by Guid, except that a product can also be found by Sku.
Imports System.Data.SqlServerCe

Namespace Model

    Public Interface IProductManager

        Function NewProduct(ByVal sku As String) As Product
        Function DeleteProduct(ByVal id As Guid) As Boolean

        Function GetProductBySku(ByVal sku As String) As Product
        Function GetProduct(ByVal id As Guid) As Product

    End Interface

    Public Interface ILabPackManager

        Function NewLabPack(ByVal productID As Guid) As LabPack
        Function DeleteLabPack(ByVal id As Guid) As Boolean

        Function GetLabPack(ByVal id As Guid) As LabPack

    End Interface

    Public Interface ISectionManager

        Function NewSection(ByVal labPackID As Guid) As Section
        Function DeleteSection(ByVal id As Guid) As Boolean

        Function GetSection(ByVal id As Guid) As Section

    End Interface

    Public Interface ILabManager

        Function NewLab() As Lab
        ''' <summary>
        ''' A lab can be created either with no section or under the section whose ID is given.
        ''' </summary>
        Function NewLab(ByVal sectionID As Guid) As Lab
        Function DeleteLab(ByVal id As Guid) As Boolean

        Function GetLab(ByVal id As Guid) As Lab
        Function GetLabName(ByVal id As Guid) As String

        Function Labs() As List(Of Lab)

    End Interface

    Public Interface IFileManager

        Function NewFile(ByVal labID As Guid) As IFile
        Function DeleteFile(ByVal id As Guid) As Boolean

        Function GetFile(ByVal id As Guid) As IFile

        ''' <summary>
        ''' Lookups by lab return a single file for the topology, the document and each network
        ''' configuration, and lists for the two router sets.
        ''' </summary>
        Function GetTopologyByLab(ByVal labID As Guid) As IFile
        Function GetDocumentByLab(ByVal labID As Guid) As IFile
        Function GetLoadingNwcByLab(ByVal labID As Guid) As IFile
        Function GetLoadingRtrsByLab(ByVal labID As Guid) As List(Of IFile)
        Function GetCompletedNwcByLab(ByVal labID As Guid) As IFile
        Function GetCompletedRtrsByLab(ByVal labID As Guid) As List(Of IFile)

    End Interface

    Public Interface ICurriculumManager

        Function NewCurriculum(ByVal name As String) As Curriculum
        Function DeleteCurriculum(ByVal id As Guid) As Boolean

        Function GetCurriculum(ByVal id As Guid) As Curriculum
        Function GetCurricula() As List(Of Curriculum)
        Function GetCurriculaByLab(ByVal labID As Guid) As List(Of Curriculum)

    End Interface

    Public Interface IDataManager

        Function GetProductManager() As IProductManager
        Function GetLabPackManager() As ILabPackManager
        Function GetSectionManager() As ISectionManager
        Function GetLabManager() As ILabManager
        Function GetFileManager() As IFileManager
        Function GetCurriculumManager() As ICurriculumManager

        ''' <summary>
        ''' The only member that is not a manager accessor; no manager interface declares a save of
        ''' its own.
        ''' </summary>
        Sub Save()

    End Interface

End Namespace
