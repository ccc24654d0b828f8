' Wraps one Entity Framework object context over a SQL Server Compact database and hands out
' managers for files, labs, sections, lab packs, products and curricula that all share it. Each
' Get...Manager call builds a new manager around that same context, so lookups, additions and
' deletions made through any of them collect in one change set, and nothing reaches the database
' until Save runs SaveChanges. The managers call one another for parent lookups and for cascading
' deletes: a product walks its lab packs, each lab pack its sections, each section its labs, and
' each lab removes its files and section links. New child records get generated GUIDs and default
' names built from the parent's current child count.
Imports System.Data.EntityClient
Imports System.Data.Objects
Imports System.Data.Objects.DataClasses
Imports NetSim.Data.Entities

Namespace Model
    Public Class EntityFrameworkManager
        Implements IDataManager

        Private mDBConnection As System.Data.SqlServerCe.SqlCeConnection
        ''' <summary>
        ''' The single context shared by every manager this class creates; its tracked changes are
        ''' what Save commits.
        ''' </summary>
        Private mContext As NetSimDataEntities

#Region "Construction"
        ''' <summary>
        ''' pConnectionString is the plain store connection string. It is used directly for the SQL
        ''' Server Compact connection and, wrapped with model metadata and provider name, for the
        ''' entity context.
        ''' </summary>
        Public Sub New(ByVal pConnectionString As String)
            'Create a connection to each edmx
            Dim EntitiesSB As New EntityConnectionStringBuilder
            EntitiesSB.Metadata = "res://*/Entities.NetSimDataModel.csdl|res://*/Entities.NetSimDataModel.ssdl|res://*/Entities.NetSimDataModel.msl"
            EntitiesSB.Provider = "System.Data.SqlServerCe.3.5"
            EntitiesSB.ProviderConnectionString = pConnectionString
            mDBConnection = New System.Data.SqlServerCe.SqlCeConnection(pConnectionString)
            ' ToString yields the combined entity connection string (metadata, provider and store
            ' string) that the context constructor expects.
            mContext = New NetSimDataEntities(EntitiesSB.ToString)
        End Sub
#End Region

#Region "IDataManager"
        ''' <summary>
        ''' Every Get...Manager call returns a fresh manager, but all of them hold mContext, so work
        ''' done through separate managers is saved together by one Save.
        ''' </summary>
        Public Function GetFileManager() As IFileManager Implements IDataManager.GetFileManager
            Return New FileManager(mContext)
        End Function

        Public Function GetLabManager() As ILabManager Implements IDataManager.GetLabManager
            Return New LabManager(mContext)
        End Function

        Public Function GetLabPackManager() As ILabPackManager Implements IDataManager.GetLabPackManager
            Return New LabPackManager(mContext)
        End Function

        Public Function GetProductManager() As IProductManager Implements IDataManager.GetProductManager
            Return New ProductManager(mContext)
        End Function

        Public Function GetSectionManager() As ISectionManager Implements IDataManager.GetSectionManager
            Return New SectionManager(mContext)
        End Function

        Public Function GetCurriculumManager() As ICurriculumManager Implements IDataManager.GetCurriculumManager
            Return New CurriculumManager(mContext)
        End Function

        ''' <summary>
        ''' Callers must call this for any manager's additions or deletions to persist; until then
        ''' they exist only in the context.
        ''' </summary>
        Public Sub Save() Implements IDataManager.Save
            'Clean out files that are not associated with a Lab
            For Each f As File In (From fl In mContext.Files Select fl).ToList
                ' The query is copied with ToList first so DeleteObject does not alter the set
                ' being enumerated. Any file with no Lab reference at this point is marked deleted
                ' and dropped by the SaveChanges below.
                If f.Lab Is Nothing Then
                    mContext.Files.DeleteObject(f)
                End If
            Next

            ' Commits all pending additions, edits and deletions from every manager at once; store
            ' errors are not caught here and reach the caller.
            mContext.SaveChanges()
        End Sub

#End Region

#Region "FileManager"
        ''' <summary>
        ''' Looks up and creates File entities by ID or by lab and FileType, wrapping each one in a
        ''' LabFile for callers.
        ''' </summary>
        Public Class FileManager
            Implements IFileManager

            Private mContext As NetSimDataEntities

            ''' <summary>
            ''' The stored value is the caller's context reference, so this manager reads and writes
            ''' the same tracked objects as every other manager.
            ''' </summary>
            Public Sub New(ByRef context As NetSimDataEntities)
                mContext = context
            End Sub

            Public Function GetFile(id As System.Guid) As IFile Implements IFileManager.GetFile
                ' Returns Nothing when no file has this ID; SingleOrDefault relies on file IDs
                ' being unique.
                Dim file As Entities.File = (From f In mContext.Files Where f.ID = id).SingleOrDefault
                If file Is Nothing Then Return Nothing
                Return New LabFile(file)
            End Function

            Public Function DeleteFile(id As System.Guid) As Boolean Implements IFileManager.DeleteFile
                ' An empty GUID is rejected with ArgumentNullException before any lookup, while an
                ' unknown non-empty ID only returns False.
                If id = System.Guid.Empty Then Throw New ArgumentNullException("id")

                Dim file As LabFile = CType(GetFile(id), LabFile)
                If file IsNot Nothing Then
                    ' Only marks the entity for deletion; True means the file was found, and the
                    ' row is removed when Save runs.
                    mContext.Files.DeleteObject(file.Entity)
                    Return True
                Else
                    Return False
                End If
            End Function

            Public Function GetCompletedNwcByLab(labID As System.Guid) As IFile Implements IFileManager.GetCompletedNwcByLab
                ' SingleOrDefault throws if the lab has more than one file of this type. At most
                ' one FileType.GradingNWC file per lab is assumed.
                Dim file As Entities.File = (From f In mContext.Files Where f.LabID = labID And f.FileType = FileType.GradingNWC).SingleOrDefault
                If file Is Nothing Then Return Nothing
                Return New LabFile(file)
            End Function

            Public Function GetCompletedRtrsByLab(labID As System.Guid) As List(Of IFile) Implements IFileManager.GetCompletedRtrsByLab
                Dim file As Entities.File
                Dim completedRtrs As New List(Of IFile)
                ' Several FileType.GradingRTR files may exist per lab. Ordinal fixes their order.
                For Each file In (From f In mContext.Files Where f.LabID = labID And f.FileType = FileType.GradingRTR Order By f.Ordinal)
                    completedRtrs.Add(New LabFile(file))
                Next
                ' A lab with no grading router files, or an unknown lab ID, yields an empty list,
                ' never Nothing.
                Return completedRtrs
            End Function

            Public Function GetDocumentByLab(labID As System.Guid) As IFile Implements IFileManager.GetDocumentByLab
                ' SingleOrDefault throws if the lab has more than one FileType.LabText file.
                Dim file As Entities.File = (From f In mContext.Files Where f.LabID = labID And f.FileType = FileType.LabText).SingleOrDefault
                If file Is Nothing Then Return Nothing
                Return New LabFile(file)
            End Function

            Public Function GetLoadingNwcByLab(labID As System.Guid) As IFile Implements IFileManager.GetLoadingNwcByLab
                ' At most one loading NWC per lab is expected here, and SingleOrDefault throws if
                ' there are more; none returns Nothing.
                Dim file As Entities.File = (From f In mContext.Files Where f.LabID = labID And f.FileType = FileType.LoadingNWC).SingleOrDefault
                If file Is Nothing Then Return Nothing
                Return New LabFile(file)
            End Function

            Public Function GetLoadingRtrsByLab(labID As System.Guid) As List(Of IFile) Implements IFileManager.GetLoadingRtrsByLab
                Dim file As Entities.File
                Dim LoadingRtrs As New List(Of IFile)
                ' Several FileType.LoadingRTR files may exist per lab, returned in Ordinal order.
                For Each file In (From f In mContext.Files Where f.LabID = labID And f.FileType = FileType.LoadingRTR Order By f.Ordinal)
                    LoadingRtrs.Add(New LabFile(file))
                Next
                ' Like GetCompletedRtrsByLab, this returns an empty list rather than Nothing when
                ' nothing matches.
                Return LoadingRtrs
            End Function

            Public Function GetTopologyByLab(labID As System.Guid) As IFile Implements IFileManager.GetTopologyByLab
                ' SingleOrDefault throws if the lab has more than one FileType.Topology file.
                Dim file As Entities.File = (From f In mContext.Files Where f.LabID = labID And f.FileType = FileType.Topology).SingleOrDefault
                If file Is Nothing Then Return Nothing
                Return New LabFile(file)
            End Function

            Public Function NewFile(labID As System.Guid) As IFile Implements IFileManager.NewFile
                ' An empty lab ID throws; a non-empty ID that matches no lab returns Nothing
                ' further down.
                If labID = System.Guid.Empty Then Throw New ArgumentNullException("LabID")

                ' The lab is found through a LabManager over the same context, so both managers
                ' see the same tracked lab entity.
                Dim labManager As New LabManager(mContext)
                Dim lab As Lab = labManager.GetLab(labID)
                If lab IsNot Nothing Then
                    Dim file As New Entities.File()
                    file.ID = System.Guid.NewGuid
                    file.Name = "File"
                    ' The file is never added to Files directly; it becomes tracked by the context
                    ' through this link to the already tracked lab entity. FileType and Ordinal
                    ' are not set here, so the caller must fill them before Save.
                    file.Lab = lab.Entity
                    Return New LabFile(file)
                Else
                    Return Nothing
                End If
            End Function

        End Class
#End Region

#Region "LabManager"
        ''' <summary>
        ''' Creates, looks up, lists and deletes labs; deleting a lab also removes its files and its
        ''' links to sections.
        ''' </summary>
        Public Class LabManager
            Implements ILabManager

            Private mContext As NetSimDataEntities

            Public Sub New(ByRef context As NetSimDataEntities)
                mContext = context
            End Sub

            Public Function DeleteLab(id As System.Guid) As Boolean Implements ILabManager.DeleteLab
                If id = System.Guid.Empty Then Throw New ArgumentNullException("id")

                Dim lab As Lab = GetLab(id)
                ' Files and SectionLab links are removed before the lab itself so none is left
                ' referring to a deleted lab. Each loop runs over a ToList copy because
                ' DeleteObject removes items from the lab's collections.
                If lab IsNot Nothing Then
                    'Delete all files
                    For Each f As File In lab.Entity.Files.ToList()
                        mContext.Files.DeleteObject(f)
                    Next

                    ' Every SectionLab of the lab is deleted, including links to sections other
                    ' than the one a caller may be deleting.
                    For Each sl As SectionLab In lab.Entity.SectionLabs.ToList
                        mContext.SectionLabs.DeleteObject(sl)
                    Next

                    ' The lab, its files and its links are only marked for deletion; Save does the
                    ' removal.
                    mContext.Labs.DeleteObject(lab.Entity)
                    Return True
                Else
                    Return False
                End If
            End Function

            Public Function GetLab(id As System.Guid) As Lab Implements ILabManager.GetLab
                Dim datalab As Entities.Lab = (From l In mContext.Labs Where l.ID = id).SingleOrDefault
                If datalab Is Nothing Then Return Nothing
                Return New Lab(datalab)
            End Function

            Public Function GetLabName(id As System.Guid) As String Implements ILabManager.GetLabName
                ' Projects only Name, so no Lab entity is materialised; an unknown ID returns
                ' Nothing.
                Return (From l In mContext.Labs Where l.ID = id Select l.Name).SingleOrDefault
            End Function

            ''' <summary>
            ''' Creates a standalone lab with a placeholder name and empty description, added
            ''' straight to the context with no section link.
            ''' </summary>
            Public Function NewLab() As Lab Implements ILabManager.NewLab
                Dim datalab As New Entities.Lab
                datalab.ID = System.Guid.NewGuid
                datalab.Name = "New Lab"
                datalab.Description = ""

                Dim lab As New Lab(datalab)

                mContext.Labs.AddObject(datalab)

                Return lab
            End Function

            Public Function NewLab(sectionID As System.Guid) As Lab Implements ILabManager.NewLab
                ' An empty section ID throws; an unknown section returns Nothing without creating
                ' anything.
                If sectionID = System.Guid.Empty Then Throw New ArgumentNullException("Section")

                Dim sectionmanager As New SectionManager(mContext)
                Dim section As Section = sectionmanager.GetSection(sectionID)
                If section IsNot Nothing Then
                    Dim datalab As New Entities.Lab
                    datalab.ID = System.Guid.NewGuid
                    ' In VB, + binds before &, so a section already holding 2 labs names the new
                    ' one Lab3.
                    datalab.Name = "Lab" & section.Labs.Count + 1
                    datalab.Description = ""

                    ' The lab reaches the section through a SectionLab join row, and the Lab
                    ' wrapper is built from that row. Neither entity is added to the context in
                    ' this method; the link to the section is left to section.Labs.Add.
                    Dim sectionlab As New Entities.SectionLab
                    sectionlab.ID = System.Guid.NewGuid
                    sectionlab.Lab = datalab

                    Dim lab As New Lab(sectionlab)
                    section.Labs.Add(lab)
                    Return lab
                Else
                    Return Nothing
                End If
            End Function

            Public Function Labs() As List(Of Lab) Implements ILabManager.Labs
                Dim lablist As New List(Of Lab)
                Dim datalab As Entities.Lab
                For Each datalab In (From l In mContext.Labs Select l).ToList
                    ' Loads every lab in one query. Each wrapper is built with False as its second
                    ' argument, unlike GetLab, which passes only the entity.
                    lablist.Add(New Lab(datalab, False))
                Next
                Return lablist
            End Function

        End Class
#End Region

#Region "SectionManager"
        ''' <summary>
        ''' Creates, looks up and deletes sections within a lab pack. Deleting a section hands each
        ''' of its labs to LabManager.DeleteLab.
        ''' </summary>
        Public Class SectionManager
            Implements ISectionManager

            Private mContext As NetSimDataEntities

            Public Sub New(ByRef context As NetSimDataEntities)
                mContext = context
            End Sub

            Public Function DeleteSection(id As System.Guid) As Boolean Implements ISectionManager.DeleteSection
                If id = System.Guid.Empty Then Throw New ArgumentNullException("id")

                Dim section As Section = GetSection(id)
                If section IsNot Nothing Then
                    Dim labmanager As New LabManager(mContext)
                    ' ToList copies the section's labs before the loop. Each one goes through
                    ' DeleteLab so its files and every section link are removed as well.
                    For Each l As Lab In section.Labs.ToList
                        labmanager.DeleteLab(l.ID)
                    Next

                    ' The section is marked for deletion only after its labs, matching the
                    ' child-first order used at every level.
                    mContext.Sections.DeleteObject(section.Entity)
                    Return True
                Else
                    Return False
                End If
            End Function

            Public Function GetSection(id As System.Guid) As Section Implements ISectionManager.GetSection
                Dim section As Entities.Section = (From s In mContext.Sections Where s.ID = id).SingleOrDefault
                If section Is Nothing Then Return Nothing
                Return New Section(section)
            End Function

            Public Function NewSection(labPackID As System.Guid) As Section Implements ISectionManager.NewSection
                ' An empty lab pack ID throws; an unknown lab pack returns Nothing.
                If labPackID = System.Guid.Empty Then Throw New ArgumentNullException("LabPackID")

                Dim labpackmanager As New LabPackManager(mContext)
                Dim labpack As LabPack = labpackmanager.GetLabPack(labPackID)
                If labpack IsNot Nothing Then
                    Dim datasection As New Entities.Section
                    datasection.ID = System.Guid.NewGuid
                    ' Named from the pack's current section count, so a pack with no sections gets
                    ' Section1.
                    datasection.Name = "Section" & labpack.Sections.Count + 1

                    Dim section As New Section(datasection)
                    ' The new section is attached only by adding it to the lab pack's Sections;
                    ' this method never calls AddObject.
                    labpack.Sections.Add(section)

                    Return section
                Else
                    Return Nothing
                End If
            End Function

        End Class
#End Region

#Region "LabPackManager"
        ''' <summary>
        ''' Creates, looks up and deletes lab packs under a product. Deletion cascades through
        ''' SectionManager to every section and lab below.
        ''' </summary>
        Public Class LabPackManager
            Implements ILabPackManager

            Private mContext As NetSimDataEntities

            Public Sub New(ByRef context As NetSimDataEntities)
                mContext = context
            End Sub

            Public Function DeleteLabPack(id As System.Guid) As Boolean Implements ILabPackManager.DeleteLabPack
                If id = System.Guid.Empty Then Throw New ArgumentNullException("id")

                Dim labpack As LabPack = GetLabPack(id)
                If labpack IsNot Nothing Then
                    Dim sectionManager As New SectionManager(mContext)
                    ' ToList copies the sections first so DeleteSection can remove them while the
                    ' loop runs.
                    For Each section As Section In labpack.Sections.ToList
                        sectionManager.DeleteSection(section.ID)
                    Next

                    mContext.LabPacks.DeleteObject(labpack.Entity)
                    Return True
                Else
                    Return False
                End If
            End Function

            Public Function GetLabPack(id As System.Guid) As LabPack Implements ILabPackManager.GetLabPack
                Dim datalabpack As Entities.LabPack = (From lp In mContext.LabPacks Where lp.ID = id).SingleOrDefault
                If datalabpack Is Nothing Then Return Nothing
                Return New LabPack(datalabpack)
            End Function

            Public Function NewLabPack(productID As System.Guid) As LabPack Implements ILabPackManager.NewLabPack
                ' An empty product ID throws; an unknown product returns Nothing.
                If productID = System.Guid.Empty Then Throw New ArgumentNullException("productID")

                Dim productManager As New ProductManager(mContext)
                Dim product As Product = productManager.GetProduct(productID)
                If product IsNot Nothing Then
                    Dim datalabpack As New Entities.LabPack
                    datalabpack.ID = System.Guid.NewGuid
                    ' Named from the product's current lab pack count, so a product holding 1 pack
                    ' names the new one LabPack2.
                    datalabpack.Name = "LabPack" & product.LabPacks.Count + 1
                    Dim labpack As New LabPack(datalabpack)
                    product.LabPacks.Add(labpack)

                    Return labpack
                Else
                    Return Nothing
                End If
            End Function

        End Class
#End Region

#Region "ProductManager"
        ''' <summary>
        ''' Creates and looks up products by ID or SKU, and deletes a product after all its lab
        ''' packs.
        ''' </summary>
        Public Class ProductManager
            Implements IProductManager

            Private mContext As NetSimDataEntities

            Public Sub New(ByRef context As NetSimDataEntities)
                mContext = context
            End Sub

            Public Function DeleteProduct(id As System.Guid) As Boolean Implements IProductManager.DeleteProduct
                If id = System.Guid.Empty Then Throw New ArgumentNullException("id")

                Dim product As Product = GetProduct(id)
                If product IsNot Nothing Then
                    Dim labpackmanager As New LabPackManager(mContext)
                    ' Each lab pack goes through DeleteLabPack, so sections, labs, files and
                    ' section links under the product are all marked for deletion before the
                    ' product.
                    For Each labpack As LabPack In product.LabPacks
                        labpackmanager.DeleteLabPack(labpack.ID)
                    Next
                    mContext.Products.DeleteObject(product.Entity)
                    Return True
                Else
                    Return False
                End If
            End Function

            Public Function GetProductBySku(sku As String) As Product Implements IProductManager.GetProductBySku
                ' SingleOrDefault throws if two products share this SKU; no match returns Nothing.
                Dim product As Entities.Product = (From p In mContext.Products Where p.Sku = sku).SingleOrDefault
                If product Is Nothing Then Return Nothing
                Return New Product(product)
            End Function

            Public Function NewProduct(sku As String) As Product Implements IProductManager.NewProduct
                ' A null or empty SKU throws ArgumentNullException.
                If String.IsNullOrEmpty(sku) Then Throw New ArgumentNullException("sku")
                ' A SKU already in use returns Nothing instead of throwing, so callers must check
                ' the result.
                If GetProductBySku(sku) IsNot Nothing Then Return Nothing

                Dim product As New Entities.Product
                product.ID = System.Guid.NewGuid
                product.Sku = sku
                ' Unlike sections, lab packs and labs created under a parent, a product is added
                ' to the context here directly.
                mContext.Products.AddObject(product)

                Return New Product(product)
            End Function

            Public Function GetProduct(id As System.Guid) As Product Implements IProductManager.GetProduct
                Dim product As Entities.Product = (From p In mContext.Products Where p.ID = id).SingleOrDefault
                If product Is Nothing Then Return Nothing
                Return New Product(product)
            End Function

        End Class
#End Region

#Region "CurriculumManager"

        ''' <summary>
        ''' Creates, lists, looks up and deletes curricula, and finds the curricula tied to a lab
        ''' through LabCurriculum rows.
        ''' </summary>
        Public Class CurriculumManager
            Implements ICurriculumManager

            Private mContext As NetSimDataEntities

            Public Sub New(ByRef context As NetSimDataEntities)
                mContext = context
            End Sub

            Public Function DeleteCurriculum(id As System.Guid) As Boolean Implements ICurriculumManager.DeleteCurriculum
                If id = System.Guid.Empty Then Throw New ArgumentNullException("id")

                Dim curriculum As Curriculum = GetCurriculum(id)
                If curriculum IsNot Nothing Then
                    ' Only the curriculum entity is marked for deletion; no LabCurriculum rows are
                    ' touched in this method.
                    mContext.Curriculums.DeleteObject(curriculum.Entity)
                    Return True
                Else
                    Return False
                End If
            End Function


            Public Function GetCurriculum(id As System.Guid) As Curriculum Implements ICurriculumManager.GetCurriculum
                Dim curriculum As Entities.Curriculum = (From c In mContext.Curriculums Where c.ID = id).SingleOrDefault
                If curriculum Is Nothing Then Return Nothing
                Return New Curriculum(curriculum)
            End Function

            Public Function NewCurriculum(name As String) As Curriculum Implements ICurriculumManager.NewCurriculum
                ' A null or empty name throws ArgumentNullException.
                If String.IsNullOrEmpty(name) Then Throw New ArgumentNullException("id")

                Dim salCurriculum As New Entities.Curriculum
                salCurriculum.ID = Guid.NewGuid
                salCurriculum.Name = name
                ' Added to the context right away; like every change here it persists only when
                ' Save runs.
                mContext.Curriculums.AddObject(salCurriculum)
                Return New Curriculum(salCurriculum)
            End Function

            Public Function GetCurricula() As List(Of Curriculum) Implements ICurriculumManager.GetCurricula
                Dim curriculaList As New List(Of Curriculum)
                Dim salCurriculum As Entities.Curriculum
                ' The query runs as the loop enumerates it, with no ToList copy, so every
                ' curriculum row is wrapped.
                For Each salCurriculum In (From c In mContext.Curriculums Select c)
                    curriculaList.Add(New Curriculum(salCurriculum))
                Next
                Return curriculaList
            End Function

            Public Function GetCurriculaByLab(labID As System.Guid) As List(Of Curriculum) Implements ICurriculumManager.GetCurriculaByLab
                Dim curricula As New List(Of Curriculum)
                ' Navigates from the lab to its LabCurriculum join rows in one query; an unknown
                ' lab ID gives an empty list.
                Dim LabCurriculums As List(Of Entities.LabCurriculum) = (From l In mContext.Labs Where l.ID = labID From lc In l.LabCurriculums Select lc).ToList

                For Each LabCurriculum As Entities.LabCurriculum In LabCurriculums
                    ' Each join row's Curriculum is wrapped in turn, so a curriculum reached
                    ' through two rows would appear twice.
                    curricula.Add(New Curriculum(LabCurriculum.Curriculum))
                Next

                Return curricula
            End Function

        End Class
#End Region

    End Class

End Namespace
