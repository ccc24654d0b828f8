Imports System.IO
Imports NetSim.Data

''' <summary>
''' The lab database jobs of DataManagement, each on a fresh database made from the shipped schema.
''' </summary>
Public Class LabDataTests

    Private Const DEMO As String = "CIS-NS-DEMO"
    Private Const CCNA As String = "CIS-NS-100101-02"

    Private Shared Function Lab(pName As String, pDescription As String, pLocked As Boolean) As Tuple(Of String, String, Boolean)
        Return Tuple.Create(pName, pDescription, pLocked)
    End Function

    <Fact>
    Public Sub LabTree_ActivatedLabsOpen_OtherMinimumLabsLocked()
        Using db As New LabDatabase
            db.AddProduct(DEMO, Lab("Demo lab", "Basic routing", False))
            db.AddProduct(CCNA, Lab("Ccna lab 1", "Static routes", False), Lab("Ccna lab 2", "VLANs", False))
            Dim dm As New DataManagement(db.ConnectionString)

            Dim tree As DataSet = dm.ReadLabHierarchyByProduct(New List(Of String) From {DEMO}, New List(Of String) From {DEMO, CCNA})

            Assert.Equal(2, tree.Tables("LabPacks").Rows.Count)
            Dim labs = tree.Tables("Labs").Rows.Cast(Of DataRow).ToDictionary(Function(r) CStr(r("Name")), Function(r) CBool(r("IsLocked")))
            Assert.Equal(New Dictionary(Of String, Boolean) From {{"Demo lab", False}, {"Ccna lab 1", True}, {"Ccna lab 2", True}}, labs)
            Dim section As DataRow = tree.Tables("LabSections").Rows.Cast(Of DataRow).Single(Function(r) CStr(r("Name")) = CCNA & " section")
            Assert.Equal(2, section.GetChildRows("SectionsToLabs").Length)
        End Using
    End Sub

    <Fact>
    Public Sub LabTree_OnlyOnTheClientDatabase()
        Using db As New LabDatabase
            Dim dm As New DataManagement(db.ConnectionString, DataManagement.RDBMS_Enum.SQL_SERVER)
            Assert.Throws(Of NotImplementedException)(Function() dm.ReadLabHierarchyByProduct(New List(Of String), New List(Of String) From {DEMO}))
        End Using
    End Sub

    <Fact>
    Public Sub Search_IgnoresCase_AndDropsSectionsWithoutHits()
        Using db As New LabDatabase
            db.AddProduct(DEMO, Lab("Demo lab", "Basic routing", False))
            db.AddProduct(CCNA, Lab("Ccna lab 1", "Static ROUTES", False), Lab("Ccna lab 2", "VLANs", False))
            Dim dm As New DataManagement(db.ConnectionString)

            Dim tree As DataSet = dm.ReadLabHierarchyByProduct(New List(Of String) From {DEMO, CCNA}, New List(Of String) From {DEMO, CCNA}, "static route")

            Assert.Equal({"Ccna lab 1"}, tree.Tables("Labs").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Name"))).ToArray)
            Assert.Equal({CCNA & " section"}, tree.Tables("LabSections").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Name"))).ToArray)
            Assert.Equal({CCNA & " pack"}, tree.Tables("LabPacks").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Name"))).ToArray)
        End Using
    End Sub

    <Fact>
    Public Sub LockedLab_SetThroughTheModel_IsReadAsLocked()
        Using db As New LabDatabase
            Dim ids = db.AddProduct(CCNA, Lab("Ccna lab 1", "Static routes", False))
            Dim dm As New DataManagement(db.ConnectionString)
            Dim skus As New List(Of String) From {CCNA}
            Assert.False(dm.IsLabLocked(skus, ids(0)))

            Dim sectionID As Guid = dm.GetProductBySku(CCNA).LabPacks(0).Sections(0).ID
            dm.SetLabLockForSectionByID(ids(0), sectionID, True)
            dm.Save()

            Assert.True(dm.IsLabLocked(skus, ids(0)))
            Assert.True(New DataManagement(db.ConnectionString).GetLabFromSectionByID(ids(0), sectionID).IsLocked)
            Assert.False(dm.IsLabLocked(New List(Of String) From {DEMO}, ids(0)))
        End Using
    End Sub

    <Fact>
    Public Sub LockedLab_AFailedQueryReadsAsLocked()
        Using db As New LabDatabase
            Dim ids = db.AddProduct(CCNA, Lab("Ccna lab 1", "Static routes", False))
            Dim dm As New DataManagement(db.ConnectionString)
            IO.File.Delete(db.FilePath)
            Assert.True(dm.IsLabLocked(New List(Of String) From {CCNA}, ids(0)))
        End Using
    End Sub

    <Fact>
    Public Sub LabXml_ExportedThenImported_GivesTheSameLab()
        Using db As New LabDatabase
            Dim ids = db.AddProduct(CCNA, Lab("Ccna lab 1", "Static routes", False))
            Dim dm As New DataManagement(db.ConnectionString)
            Dim source As NetSim.Data.Lab = dm.GetLabByID(ids(0))
            source.Topology = dm.GetNewFileForLab(ids(0), New SimFile("lab.top", "[General]", FileType.Topology, 1))
            source.LabText = dm.GetNewFileForLab(ids(0), New SimFile("lab.txt", "Configure R1", FileType.LabText, 1))
            source.SetCompletedNetworkConfigurations(dm.GetNewFileForLab(ids(0), New SimFile("done.nwc", "nwc", FileType.GradingNWC, 1)),
                New List(Of LabFile) From {dm.GetNewFileForLab(ids(0), New SimFile("R1.rtr", "hostname R1", FileType.GradingRTR, 1, 0)), dm.GetNewFileForLab(ids(0), New SimFile("R2.rtr", "hostname R2", FileType.GradingRTR, 1, 1))})
            dm.Save()
            Dim xmlPath As String = Path.Combine(db.Folder, "lab.xml")
            Assert.True(dm.ExportLab(source, xmlPath))

            Dim sectionID As Guid = dm.GetProductBySku(CCNA).LabPacks(0).Sections(0).ID
            Dim copy As NetSim.Data.Lab = dm.GetNewLabForSection(sectionID)
            Assert.True(dm.ImportLab(copy, xmlPath))
            dm.Save()

            Dim read As NetSim.Data.Lab = New DataManagement(db.ConnectionString).GetLabByID(copy.ID)
            Assert.Equal("Ccna lab 1", read.Name)
            Assert.Equal("[General]", Text.Encoding.ASCII.GetString(read.Topology.Data))
            Assert.Equal("Configure R1", Text.Encoding.ASCII.GetString(read.LabText.Data))
            Assert.Equal("nwc", Text.Encoding.ASCII.GetString(read.CompletedNwc.Data))
            Assert.Equal({"hostname R1", "hostname R2"}, read.CompletedRtrs.Select(Function(f) Text.Encoding.ASCII.GetString(f.Data)).ToArray)
            Assert.Null(read.LoadingNwc)
        End Using
    End Sub

    <Fact>
    Public Sub LabXml_ImportOfABrokenFile_ReturnsFalse()
        Using db As New LabDatabase
            Dim ids = db.AddProduct(CCNA, Lab("Ccna lab 1", "Static routes", False))
            Dim dm As New DataManagement(db.ConnectionString)
            Dim xmlPath As String = Path.Combine(db.Folder, "broken.xml")
            IO.File.WriteAllText(xmlPath, "<Lab><Name>")
            Assert.False(dm.ImportLab(dm.GetLabByID(ids(0)), xmlPath))
        End Using
    End Sub

    <Fact>
    Public Sub LabXml_ImportOfALabWithoutTopology_ReturnsFalse()
        Using db As New LabDatabase
            Dim ids = db.AddProduct(CCNA, Lab("Ccna lab 1", "Static routes", False))
            Dim dm As New DataManagement(db.ConnectionString)
            Dim labPath As String = Path.Combine(db.Folder, "lab.xml"), packPath As String = Path.Combine(db.Folder, "pack.xml")
            ' The stored lab has no files, so neither export holds a topology for it.
            Assert.True(dm.ExportLab(dm.GetLabByID(ids(0)), labPath))
            Assert.True(dm.ExportLabPack(dm.GetProductBySku(CCNA).LabPacks(0), packPath))
            Assert.DoesNotContain("<Topology", File.ReadAllText(labPath) & File.ReadAllText(packPath))
            Assert.False(dm.ImportLab(dm.GetNewLabForSection(dm.GetProductBySku(CCNA).LabPacks(0).Sections(0).ID), labPath))
            Assert.False(dm.ImportLabPack(dm.GetNewLabPackForProduct(DataManagement.GetCustomRootSku), packPath))
        End Using
    End Sub

    <Fact>
    Public Sub UnknownLabID_GivesNothing()
        Using db As New LabDatabase
            Assert.Null(New DataManagement(db.ConnectionString).GetSimByLabID(Guid.NewGuid))
        End Using
    End Sub

    <Fact>
    Public Sub NewCustomDatabase_FirstLabPackMakesTheCustomProduct()
        Using db As New LabDatabase
            Dim dm As New DataManagement(db.ConnectionString)
            Dim sku As String = DataManagement.GetCustomRootSku
            Assert.Null(dm.GetProductBySku(sku))
            Dim pack As LabPack = dm.GetNewLabPackForProduct(sku)
            dm.Save()
            Assert.Equal(pack.ID, New DataManagement(db.ConnectionString).GetProductBySku(sku).LabPacks.Single.ID)
        End Using
    End Sub

    <Fact>
    Public Sub DeletedLab_LeavesItsSectionInOrder()
        Using db As New LabDatabase
            Dim ids = db.AddProduct(CCNA, Lab("Default routes", "", False), Lab("Second", "", False), Lab("Third", "", False))
            Dim dm As New DataManagement(db.ConnectionString)
            Dim sectionID As Guid = dm.GetProductBySku(CCNA).LabPacks(0).Sections(0).ID
            ' As the lab compiler's Delete does it: the lab as its section holds it.
            Dim victim As NetSim.Data.Lab = dm.GetLabFromSectionByID(ids(1), sectionID)
            dm.GetSectionByID(sectionID).Labs.Remove(victim)
            dm.DeleteLab(victim)
            dm.Save()

            Dim labs = New DataManagement(db.ConnectionString).GetSectionByID(sectionID).Labs
            Assert.Equal({"Default routes@0", "Third@1"}, labs.Select(Function(l) l.Name & "@" & CType(l, IOrderable).Ordinal))
        End Using
    End Sub

    <Fact>
    Public Sub DeletedLab_AfterMoves_LeavesItsSectionInOrder()
        Using db As New LabDatabase
            db.AddProduct(CCNA, Lab("First", "", False), Lab("Second", "", False), Lab("Third", "", False), Lab("Fourth", "", False))
            Dim dm As New DataManagement(db.ConnectionString)
            Dim labs As OrderableRepository(Of NetSim.Data.Lab) = dm.GetSectionByID(dm.GetProductBySku(CCNA).LabPacks(0).Sections(0).ID).Labs
            labs.MoveItemDown(labs(0))
            labs.MoveItemDown(labs(0))
            labs.Remove(labs(2))
            Assert.Equal({"First@1", "Second@0", "Fourth@2"}, labs.Select(Function(l) l.Name & "@" & CType(l, IOrderable).Ordinal))
        End Using
    End Sub

    <Fact>
    Public Sub LazilyLoadedLab_NewFilesReplaceTheStoredOnes()
        Using db As New LabDatabase
            Dim ids = db.AddProduct(CCNA, Lab("Ccna lab 1", "Static routes", False))
            For Each type As FileType In {FileType.Topology, FileType.LoadingNWC, FileType.LoadingRTR}
                db.Execute("INSERT INTO Files VALUES (@p0, @p1, 'old', 3, @p2, @p3, 0, 1)", Guid.NewGuid, ids(0), Text.Encoding.ASCII.GetBytes("old"), CInt(type))
            Next
            Dim ef As New Model.EntityFrameworkManager(db.ConnectionString)
            Dim lazy As NetSim.Data.Lab = ef.GetLabManager().Labs().Single()
            Assert.Empty(lazy.CompletedRtrs)
            Dim newFile = Function(pType As FileType) As LabFile
                              Dim f As LabFile = CType(ef.GetFileManager().NewFile(lazy.ID), LabFile)
                              f.Type = pType
                              Return f
                          End Function
            lazy.Topology = newFile(FileType.Topology)
            lazy.SetLoadingNetworkConfigurations(newFile(FileType.LoadingNWC), New List(Of LabFile) From {newFile(FileType.LoadingRTR)})

            Assert.Equal({"Topology=File", "LoadingNWC=File", "LoadingRTR=File"}, lazy.LabFiles.OrderBy(Function(f) f.Type).Select(Function(f) f.Type.ToString & "=" & f.Name))
        End Using
    End Sub

    <Fact>
    Public Sub NewProduct_WithAnUnusedSku_IsCreated()
        Using db As New LabDatabase
            Dim ef As New Model.EntityFrameworkManager(db.ConnectionString)
            Assert.NotNull(ef.GetProductManager().NewProduct("CIS-NS-NEW"))
            ef.Save()
            Assert.Equal("CIS-NS-NEW", db.Execute("SELECT Sku FROM Products"))
        End Using
    End Sub

End Class
