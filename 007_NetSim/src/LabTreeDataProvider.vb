' Supplies the lab tree as a DataSet of packs, sections and labs linked by ID columns. Outside the
' designer, GetDataSet passes the activated and minimum SKU lists and the search text to the data
' manager and returns its result. In the designer it builds fixed sample objects with
' GetSampleData and flattens them through GetDataSetForData instead. The SKU lists are held by
' reference from construction, and SetActivatedSkus swaps only the activated list, so later
' GetDataSet calls see the new list while the minimum list stays as given.
Imports NetSim.LabTreeData
Imports System.ComponentModel

Public NotInheritable Class LabTreeData

    ''' <summary>
    ''' IsLocked stays False when the two-argument constructor is used.
    ''' </summary>
    Public Class Lab
        Public ID As Integer
        Public Name As String
        Public IsLocked As Boolean
        Public Sub New(pID As Integer, pName As String)
            ID = pID
            Name = pName
        End Sub
        Public Sub New(pID As Integer, pName As String, pIsLocked As Boolean)
            Me.New(pID, pName)
            Me.IsLocked = pIsLocked
        End Sub
    End Class

    ''' <summary>
    ''' The Labs list is created empty in the constructor, so callers can Add to it at once; the
    ''' same holds for Sections in LabPack.
    ''' </summary>
    Public Class LabSection
        Public ID As Integer
        Public Name As String
        Public Labs As List(Of Lab)

        Public Sub New(pID As Integer, pName As String)
            ID = pID
            Name = pName
            Labs = New List(Of Lab)
        End Sub
    End Class

    Public Class LabPack
        Public ID As Integer
        Public Name As String
        Public Sections As List(Of LabSection)

        Public Sub New(pID As Integer, pName As String)
            ID = pID
            Name = pName
            Sections = New List(Of LabSection)
        End Sub
    End Class

End Class

Public Class LabTreeDataProvider
    Implements ILabTreeDataProvider

    Private mDataManager As Data.DataManagement
    Private mActivatedSkus As List(Of String)
    Private mMinimumSkus As List(Of String)

    ''' <summary>
    ''' Passes one list instance as both the activated and the minimum SKUs, so changes to that list
    ''' affect both; SetActivatedSkus later replaces only the activated reference and leaves the
    ''' minimum pointing at the original list.
    ''' </summary>
    Public Sub New(dataManager As Data.DataManagement, activatedSkus As List(Of String))
        Me.New(dataManager, activatedSkus, activatedSkus)
    End Sub
    Public Sub New(dataManager As Data.DataManagement, activatedSkus As List(Of String), minimumSkus As List(Of String))

        If dataManager Is Nothing Then Throw New ArgumentNullException("dataManager")
        If activatedSkus Is Nothing Then Throw New ArgumentNullException("productSkus")
        If minimumSkus Is Nothing Then Throw New ArgumentNullException("minimumSkus")

        ' The lists are stored by reference without copying, so changes the caller makes to them
        ' afterwards reach the next GetDataSet call.
        mDataManager = dataManager
        mActivatedSkus = activatedSkus
        mMinimumSkus = minimumSkus
    End Sub

    Public Function GetDataSet(Optional searhText As String = "") As System.Data.DataSet Implements ILabTreeDataProvider.GetDataSet
        ' The design-time check lets a designer render the tree without querying the data manager;
        ' the search text is ignored on this path.
        If System.ComponentModel.LicenseManager.UsageMode = LicenseUsageMode.Designtime Then
            Return GetDataSetForData(GetSampleData)
        End If

        Return mDataManager.ReadLabHierarchyByProduct(mActivatedSkus, mMinimumSkus, searhText)

    End Function

    ''' <summary>
    ''' Nothing is reloaded here; the new SKUs take effect only on the next GetDataSet call, which
    ''' LabTreeViewModel.Refresh makes straight after calling this.
    ''' </summary>
    Public Sub SetActivatedSkus(activatedProducts As List(Of String)) Implements ILabTreeDataProvider.SetActivatedSkus
        mActivatedSkus = activatedProducts
    End Sub

    ''' <summary>
    ''' Section IDs run 0 to 3 across all packs rather than restarting per pack, because
    ''' GetDataSetForData keys the section-to-lab relation on section ID alone.
    ''' </summary>
    Private Shared Function GetSampleData() As List(Of LabPack)
        Dim labs As New List(Of LabPack)

        labs.Add(New LabPack(0, "Demo Labs"))
        labs.Add(New LabPack(1, "Stand-Alone Labs"))
        labs.Add(New LabPack(2, "ROUTE Labs"))

        labs(0).Sections.Add(New LabSection(0, "Demo Labs"))
        labs(1).Sections.Add(New LabSection(1, "ICND 1"))
        labs(1).Sections.Add(New LabSection(2, "ICND 2"))
        labs(2).Sections.Add(New LabSection(3, "ROUTE Labs"))

        labs(0).Sections(0).Labs.Add(New Lab(0, "Demo Lab"))

        ' Indexes here are list positions, not IDs: labs(1).Sections(0) is the section with ID 1,
        ' "ICND 1".
        labs(1).Sections(0).Labs.Add(New Lab(0, "Lab 1 - Using NetSim", True))
        labs(1).Sections(0).Labs.Add(New Lab(1, "Lab 2 - Router Basics I", True))
        labs(1).Sections(0).Labs.Add(New Lab(2, "Lab 3 - Router Basics II", True))
        labs(1).Sections(0).Labs.Add(New Lab(3, "Lab 4 - Basic Show Commands", True))
        labs(1).Sections(0).Labs.Add(New Lab(4, "Lab 5 - Saving Router Configurations", True))
        labs(1).Sections(0).Labs.Add(New Lab(5, "Lab 6 - Cisco Discovery Protocol", True))
        labs(1).Sections(0).Labs.Add(New Lab(6, "Lab 7 - Configuring Router Interfaces", True))
        labs(1).Sections(0).Labs.Add(New Lab(7, "Lab 8 - Creating a Host Table", True))
        labs(1).Sections(0).Labs.Add(New Lab(8, "Lab 9 - Router Remote Access via Telnet", True))
        labs(1).Sections(0).Labs.Add(New Lab(9, "Lab 10 - Switch Basics Part I", True))
        labs(1).Sections(0).Labs.Add(New Lab(10, "Lab 11 - Switch Basics Part II", True))

        labs(1).Sections(1).Labs.Add(New Lab(11, "Lab 12 - Using the Initial System Configuration Dialog", True))
        labs(1).Sections(1).Labs.Add(New Lab(12, "Lab 13 - Switch and Workstation Configuration", True))
        labs(1).Sections(1).Labs.Add(New Lab(13, "Lab 14 - Virtual Local Area Networks (VLANs)", True))
        labs(1).Sections(1).Labs.Add(New Lab(14, "Lab 15 - Loopback Interfaces", True))

        labs(2).Sections(0).Labs.Add(New Lab(15, "Lab 1 - Initial Configuration", True))
        labs(2).Sections(0).Labs.Add(New Lab(16, "Lab 2 - Address Optimization", True))
        labs(2).Sections(0).Labs.Add(New Lab(17, "Lab 3 - Network Address Translation", True))
        labs(2).Sections(0).Labs.Add(New Lab(18, "Lab 4 - Configurign EIGRP I", True))
        labs(2).Sections(0).Labs.Add(New Lab(19, "Lab 5 - Single-Area OSPF", True))
        labs(2).Sections(0).Labs.Add(New Lab(20, "Lab 6 - Multi-Area OSPF", True))
        labs(2).Sections(0).Labs.Add(New Lab(21, "Lab 7 - IS-IS", True))
        labs(2).Sections(0).Labs.Add(New Lab(22, "Lab 8 - Policy Routing", True))

        Return labs
    End Function

    ''' <summary>
    ''' Flattens the nested objects into three tables, writing each parent's ID into the child's
    ''' link column while walking down, then adds two relations. With these default arguments,
    ''' Relations.Add also creates a unique constraint on the parent ID column and a foreign-key
    ''' constraint on the child column, and checks rows already present, so duplicate pack or
    ''' section IDs make it throw. For example, the "ICND 2" section becomes row (2, 1, "ICND 2"),
    ''' and its four labs carry LabSectionID 2.
    ''' </summary>
    Private Shared Function GetDataSetForData(ByRef pLabs As List(Of LabPack)) As System.Data.DataSet
        Dim tablePacks As New System.Data.DataTable("LabPacks")
        Dim tableSections As New System.Data.DataTable("LabSections")
        Dim tableLabs As New System.Data.DataTable("Labs")

        Dim row As DataRow

        tablePacks.Columns.Add("ID", GetType(Integer))
        ' Name columns added without a type default to String.
        tablePacks.Columns.Add("Name")

        tableSections.Columns.Add("ID", GetType(Integer))
        tableSections.Columns.Add("LabPackID", GetType(Integer))
        tableSections.Columns.Add("Name")

        tableLabs.Columns.Add("ID", GetType(Integer))
        tableLabs.Columns.Add("LabSectionID", GetType(Integer))
        tableLabs.Columns.Add("Name")
        tableLabs.Columns.Add("IsLocked", GetType(Boolean))

        ' Rows go in before any relation exists, so no constraint is checked until the relations
        ' are added below.
        For Each pack As LabPack In pLabs
            row = tablePacks.NewRow
            row("ID") = pack.ID
            row("Name") = pack.Name
            tablePacks.Rows.Add(row)

            For Each section As LabSection In pack.Sections
                row = tableSections.NewRow
                row("ID") = section.ID
                row("LabPackID") = pack.ID
                row("Name") = section.Name
                tableSections.Rows.Add(row)

                For Each labEntry As Lab In section.Labs
                    row = tableLabs.NewRow
                    row("ID") = labEntry.ID
                    row("LabSectionID") = section.ID
                    row("Name") = labEntry.Name
                    row("IsLocked") = labEntry.IsLocked
                    tableLabs.Rows.Add(row)
                Next
            Next
        Next

        ' Tables must be in the DataSet before the relations, because the relations look the
        ' tables up by name.
        Dim dsLabs As New System.Data.DataSet
        dsLabs.Tables.Add(tablePacks)
        dsLabs.Tables.Add(tableSections)
        dsLabs.Tables.Add(tableLabs)
        dsLabs.Relations.Add("PacksToSections", dsLabs.Tables("LabPacks").Columns("ID"), dsLabs.Tables("LabSections").Columns("LabPackID"))
        dsLabs.Relations.Add("SectionsToLabs", dsLabs.Tables("LabSections").Columns("ID"), dsLabs.Tables("Labs").Columns("LabSectionID"))
        Return dsLabs
    End Function

End Class
