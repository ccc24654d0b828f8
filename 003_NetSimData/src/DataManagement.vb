' Wraps an Entity Framework context (NetSimDataEntities) and a raw provider connection over one
' database, set up for SQL Server Compact or SQL Server at construction. Object-level create, read
' and delete work through the context and the wrapper types (Product, LabPack, Section, Lab,
' LabFile), and Save is the only place that calls SaveChanges. The lab-hierarchy reads instead run
' parameterized SqlCeCommand queries on the shared connection, opening and closing it on each
' call, and join the resulting DataTables into a related DataSet. Import and export turn Lab and
' LabPack trees into Dto objects and write them with XmlSerializer, with file bytes held as
' Base64. Deletes cascade by hand from Product down to Files, marking each child deleted before
' its parent.
Imports System.Data.Common
Imports System.Data.EntityClient
Imports System.Data.SqlClient
Imports System.Data.SqlServerCe
Imports System.Text
Imports NetSim.Data.Entities


''' <summary>
''' One instance owns one context, so every object created or deleted through it stays pending until
''' Save on that same instance.
''' </summary>
Public Class DataManagement

    ''' <summary>
    ''' Used only by the raw SQL queries, and always cast to a SQL Server Compact connection there.
    ''' Each query opens it and closes it again in Finally, so it is closed between calls.
    ''' </summary>
    Private mDBConnection As DbConnection
    ''' <summary>
    ''' Tracks every entity this class stages or deletes. Nothing reaches the database until Save
    ''' calls SaveChanges.
    ''' </summary>
    Private mContext As NetSimDataEntities

    ''' <summary>
    ''' Set once in the constructor. ReadLabHierarchyByProduct refuses to run unless it holds the
    ''' SQL Server Compact name, and the single-argument DataAdapter builds its factory from it.
    ''' </summary>
    Private mProviderName As String

    ''' <summary>
    ''' Invariant provider names, passed both to DbProviderFactories.GetFactory and to the entity
    ''' connection string's Provider.
    ''' </summary>
    Private Const SQLCE_PROVIDER_NAME As String = "System.Data.SqlServerCe.3.5"
    Private Const SQL_SERVER_PROVIDER_NAME As String = "System.Data.SqlClient"

    ''' <summary>
    ''' Picks the provider and store schema the constructor wires up. SQLCE is the default.
    ''' </summary>
    Public Enum RDBMS_Enum
        SQLCE
        SQL_SERVER
    End Enum

    ' Use context to test connection to database
    Public Sub TestEntities(ByVal connString As String)


        ' The provider is fixed to SQL Server Compact here whatever the constructor chose, and the
        ' context built below is not kept in mContext.
        Dim lProviderName As String = SQLCE_PROVIDER_NAME
        Dim builder As New EntityConnectionStringBuilder()
        builder.Provider = lProviderName
        builder.ProviderConnectionString = connString
        builder.Metadata = "res://*/Entities.NetSimDataModel.csdl|res://*/Entities.NetSimDataModel.ssdl|res://*/Entities.NetSimDataModel.msl"

        Dim entities = New NetSimDataEntities(builder.ToString())
    End Sub

    ''' <summary>
    ''' The entity context and the raw connection get the same store connection string. Only the
    ''' provider name and the store-schema resource change with pRDBMS.
    ''' </summary>
    Public Sub New(ByVal pConnectionString As String, Optional pRDBMS As RDBMS_Enum = RDBMS_Enum.SQLCE)

        Dim lConnBuilder As New EntityConnectionStringBuilder
        ' Metadata lists the conceptual (csdl), store (ssdl) and mapping (msl) resources embedded
        ' in the assembly. The SQL Server case swaps only the ssdl.
        lConnBuilder.Metadata = "res://*/Entities.NetSimDataModel.csdl|res://*/Entities.NetSimDataModel.ssdl|res://*/Entities.NetSimDataModel.msl"
        lConnBuilder.ProviderConnectionString = pConnectionString

        Select Case pRDBMS
            Case RDBMS_Enum.SQL_SERVER
                lConnBuilder.Metadata = "res://*/Entities.NetSimDataModel.csdl|res://*/NetSim.Data.NetSimDataModelSqlServer.ssdl|res://*/Entities.NetSimDataModel.msl"
                mProviderName = SQL_SERVER_PROVIDER_NAME
                mDBConnection = ConnectionProvider(mProviderName, pConnectionString)
            Case RDBMS_Enum.SQLCE
                mProviderName = SQLCE_PROVIDER_NAME
                mDBConnection = ConnectionProvider(mProviderName, pConnectionString)
        End Select

        ' Set after the Select because it comes from mProviderName. An enum value that matches
        ' neither case leaves both the provider and mDBConnection as Nothing.
        lConnBuilder.Provider = mProviderName
        mContext = New NetSimDataEntities(lConnBuilder.ToString)

    End Sub

    ''' <summary>
    ''' Opens and disposes a SqlClient connection to probe it. Only a SqlException maps to False;
    ''' any other exception propagates.
    ''' </summary>
    Private Function TestConnection(ByVal connectionString As String) As Boolean
        Dim lConnection As New SqlConnection(connectionString)
        Try
            lConnection.Open()
            Return True
        Catch ex As SqlException
            Return False
        Finally
            lConnection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns a connection that is not yet open. GetFactory throws if the provider name is not
    ''' registered with DbProviderFactories.
    ''' </summary>
    Private Function ConnectionProvider(ByVal pProviderName As String, ByVal pConnectionString As String) As DbConnection
        Dim lFactory As DbProviderFactory = DbProviderFactories.GetFactory(pProviderName)
        Dim lReturn As IDbConnection = lFactory.CreateConnection
        lReturn.ConnectionString = pConnectionString
        Return lReturn
    End Function

    ''' <summary>
    ''' Shortcut that uses this instance's provider and shared connection.
    ''' </summary>
    Private Function DataAdapter(pSqlCommands As String) As DbDataAdapter
        Return DataAdapter(mProviderName, mDBConnection, pSqlCommands)
    End Function

    ''' <summary>
    ''' Builds an adapter whose SelectCommand runs pSqlCommands on pConnection. Any exception is
    ''' swallowed, and the result is then Nothing if the failure came before CreateDataAdapter.
    ''' </summary>
    Private Function DataAdapter(pProviderName As String, pConnection As DbConnection, pSqlCommands As String) As DbDataAdapter

        Dim lReturn As DbDataAdapter = Nothing

        Try

            Dim lFactory As DbProviderFactory = DbProviderFactories.GetFactory(pProviderName)
            Dim lCommand As DbCommand = lFactory.CreateCommand()
            lCommand.CommandText = pSqlCommands
            lCommand.Connection = pConnection

            lReturn = lFactory.CreateDataAdapter()
            lReturn.SelectCommand = lCommand

            Return lReturn

        Catch ex As Exception

            Return lReturn

        End Try

    End Function

    Public Sub TruncateLabPacks()

        ' ToList fixes the pack list first, so the loop walks a settled list while DeleteLabPack
        ' marks each pack and its sections, labs and files deleted. The deletes only happen on
        ' Save.
        For Each lvLabPackEntity As Entities.LabPack In mContext.LabPacks.ToList
            Dim lLabPack As LabPack
            lLabPack = GetLabPackByID(lvLabPackEntity.ID)
            DeleteLabPack(lLabPack)
        Next

    End Sub

#Region "CRUD Specific to LabPacks and LabHierarchy"

    ''' <summary>
    ''' Filled on the first call to GetMinimumProductSkus and shared by all instances. Later calls
    ''' return this same list object, so a caller that changes it changes it for every later caller.
    ''' </summary>
    Private Shared mMinimumProductSkus As List(Of String)

    ''' <summary>
    ''' The four standard SKUs followed by the two courseware SKUs, six entries in that order.
    ''' </summary>
    Public Shared Function GetMinimumProductSkus() As List(Of String)

        If mMinimumProductSkus Is Nothing Then
            mMinimumProductSkus = New List(Of String)
            mMinimumProductSkus.AddRange(GetStandardTreeSkus())
            mMinimumProductSkus.AddRange(GetCoursewareTreeSkus())
        End If

        Return mMinimumProductSkus

    End Function

    Public Shared Function GetStandardTreeSkus() As List(Of String)

        Return New List(Of String)(New String() {"CIS-NS-DEMO", "CIS-NS-100101-02", "CIS-NS-200120-02", "CIS-NS-CCNP-06"})

    End Function

    ''' <summary>
    ''' The CCNA product of the standard tree (exam 200-120) that the current CCNA SKU,
    ''' CIS-NS-200125-01, replaces.
    ''' </summary>
    Public Shared Function GetStandardExpiringCCNATreeSkus() As List(Of String)

        Return New List(Of String)(New String() {"CIS-NS-200120-02"})

    End Function

    Public Shared Function GetCoursewareTreeSkus() As List(Of String)

        Return New List(Of String)(New String() {"CIS-NS-LP-CW-100101-01", "CIS-NS-LP-CW-200101-01"})

    End Function

    ''' <summary>The later CCNA courseware (100-105, 200-105): the second "CCNA Courseware" tree.</summary>
    Public Shared Function GetCoursewareV2TreeSkus() As List(Of String)

        Return New List(Of String)(New String() {"CIS-NS-LP-CW-100105-01", "CIS-NS-LP-CW-200105-01"})

    End Function

    ''' <summary>The CCNP courseware (300-101, 300-115, 300-135): the "CCNP Courseware" tree.</summary>
    Public Shared Function GetCoursewareV3TreeSkus() As List(Of String)

        Return New List(Of String)(New String() {"CIS-NS-LP-CW-300101-01", "CIS-NS-LP-CW-300115-01", "CIS-NS-LP-CW-300135-01"})

    End Function

    Public Shared Function GetExpansionTreeSkus() As List(Of String)

        Return New List(Of String)(New String() {"CIS-NS-MH-100101-01", "CIS-NS-MH-200101-01", "CIS-NS-MH-200120-01"})

    End Function

    Public Shared Function GetTorritixSkus() As List(Of String)

        Return New List(Of String)(New String() {"DEL-NS-000-01"})

    End Function

    Public Shared Function GetCustomRootSku() As String

        Return "CIS-NS-CUSTOM-05"

    End Function

    ''' <summary>
    ''' Wraps the single custom root SKU in a list so it can go wherever a SKU list is expected.
    ''' </summary>
    Public Shared Function GetCustomSkus() As List(Of String)

        Dim lReturn As New List(Of String)
        lReturn.Add(GetCustomRootSku)
        Return lReturn

    End Function

    Private Function AddSkuParameters(pCommand As SqlCeCommand, pSku As List(Of String)) As String

        Dim lNames As New List(Of String)

        For Each lSku As String In pSku
            Dim lName As String = "@sku" & lNames.Count
            pCommand.Parameters.Add(New SqlCeParameter(lName, If(lSku, "")))
            lNames.Add(lName)
        Next

        ' An empty list returns '' so the IN clause stays valid SQL and matches only an empty SKU.
        If lNames.Count = 0 Then
            Return "''"
        End If

        Return String.Join(", ", lNames)

    End Function

    ''' <summary>
    ''' Returns the SKU of each product whose pack contains the lab, once per SectionLab path. A lab
    ''' in two sections of one product therefore gives that SKU twice. Query failures are ignored
    ''' and give an empty list.
    ''' </summary>
    Public Function GetAssociatedSkusForLab(labID As Guid) As List(Of String)

        Dim lReturn As New List(Of String)

        Dim lSQL As New StringBuilder
        lSQL.AppendLine("SELECT      P.Sku as Sku")
        lSQL.AppendLine("FROM        SectionLabs AS SL INNER JOIN")
        lSQL.AppendLine("              Sections AS S ON S.ID = SL.SectionID INNER JOIN")
        lSQL.AppendLine("                LabPacks AS LP ON LP.ID = S.LabPackID INNER JOIN")
        lSQL.AppendLine("                  Products AS P ON P.ID = LP.ProductID")
        lSQL.AppendLine("WHERE       SL.LabID = '" & labID.ToString & "'")

        Dim lTable As New DataTable("Products")
        lTable.Columns.Add("Sku")

        Try

            ' Opening before Fill and closing in both Try and Finally leaves the shared connection
            ' closed afterwards. Closing a connection that is already closed does nothing.
            mDBConnection.Open()
            ' SqlCeDataAdapter needs a SQL Server Compact connection. With the SQL Server provider
            ' the conversion fails, the exception is swallowed and the list comes back empty.
            Dim lAdapter As New SqlCeDataAdapter(lSQL.ToString, mDBConnection)
            lAdapter.Fill(lTable)
            mDBConnection.Close()

        Catch ex As Exception
            ' Do nothing for now
        Finally
            mDBConnection.Close()
        End Try

        Try

            For Each dr As DataRow In lTable.Rows
                lReturn.Add(dr.Item(0).ToString)
            Next

        Catch ex As Exception
            ' Do nothing for now
        End Try

        Return lReturn

    End Function

    ''' <summary>
    ''' Pack rows carry RowType 1 and come ordered by pack ordinal. The columns are declared up
    ''' front, so an empty or failed query still returns a table with the ID column the DataSet
    ''' relation needs.
    ''' </summary>
    Private Function GetLabPacksForProductSku(pSku As List(Of String)) As DataTable

        Dim lCommand As New SqlCeCommand
        Dim lSQL As New StringBuilder
        lSQL.AppendLine("SELECT        LP.ID AS ID, P.ID AS ProductID, LP.Name AS Name, 1 AS RowType")
        lSQL.AppendLine("FROM          LabPacks AS LP INNER JOIN")
        lSQL.AppendLine("                Products AS P ON LP.ProductID = P.ID")
        lSQL.AppendLine("WHERE         P.Sku IN (" & AddSkuParameters(lCommand, pSku) & ") ")
        lSQL.AppendLine("ORDER BY LP.Ordinal")
        lCommand.CommandText = lSQL.ToString

        Dim lTable As New DataTable("LabPacks")
        lTable.Columns.Add("ID", GetType(Guid))
        lTable.Columns.Add("ProductID", GetType(Guid))
        lTable.Columns.Add("Name")
        lTable.Columns.Add("RowType")

        Try

            mDBConnection.Open()
            lCommand.Connection = mDBConnection
            Dim lAdapter As New SqlCeDataAdapter(lCommand)
            lAdapter.Fill(lTable)
            mDBConnection.Close()
            Return lTable

        Catch ex As Exception

        Finally
            mDBConnection.Close()
        End Try

        Return lTable

    End Function

    ''' <summary>
    ''' Section rows carry RowType 2, ordered by pack ordinal and then section ordinal. Their
    ''' LabPackID links each row to LabPacks.ID.
    ''' </summary>
    Private Function GetLabSectionsForProductSku(pSku As List(Of String)) As DataTable

        Dim lCommand As New SqlCeCommand
        Dim lSQL As New StringBuilder
        lSQL.AppendLine("SELECT        S.ID, LP.ID AS LabPackID, S.Name AS Name, 2 AS RowType")
        lSQL.AppendLine("FROM          Products AS P INNER JOIN")
        lSQL.AppendLine("                LabPacks AS LP ON P.ID = LP.ProductID INNER JOIN")
        lSQL.AppendLine("                Sections AS S ON LP.ID = S.LabPackID")
        lSQL.AppendLine("WHERE         P.Sku IN (" & AddSkuParameters(lCommand, pSku) & ") ")
        lSQL.AppendLine("ORDER BY LP.Ordinal, S.Ordinal")
        lCommand.CommandText = lSQL.ToString

        Dim lTable As New DataTable("LabSections")
        lTable.Columns.Add("ID", GetType(Guid))
        lTable.Columns.Add("LabPackID", GetType(Guid))
        lTable.Columns.Add("Name")
        lTable.Columns.Add("RowType")

        Try

            mDBConnection.Open()
            lCommand.Connection = mDBConnection
            Dim lAdapter As New SqlCeDataAdapter(lCommand)
            lAdapter.Fill(lTable)
            mDBConnection.Close()
            Return lTable

        Catch ex As Exception

        Finally
            mDBConnection.Close()
        End Try

        Return lTable

    End Function

    ''' <summary>
    ''' IsLocked is not read from the database. It is the constant 1 or 0 chosen by pIsLocked, so
    ''' every row from one call shares it. When pTable is given, rows are appended to it; that is
    ''' how ReadLabHierarchyByProduct merges unlocked and locked labs into one Labs table.
    ''' </summary>
    Private Function GetLabsForProductSku(pSku As List(Of String), Optional pSearchText As String = "", Optional pIsLocked As Boolean = True, Optional pTable As DataTable = Nothing) As DataTable

        Dim lCommand As New SqlCeCommand
        Dim lSQL As New StringBuilder

        Dim lLocked As String
        If pIsLocked Then
            lLocked = "1"
        Else
            lLocked = "0"
        End If

        lSQL.AppendLine("SELECT        L.ID AS ID, S.ID AS LabSectionID, L.Name AS Name, " & lLocked & " AS IsLocked, 3 AS RowType, L.Description AS Description, P.Sku AS ProductSku")
        lSQL.AppendLine("FROM          Products AS P INNER JOIN")
        lSQL.AppendLine("                LabPacks AS LP ON P.ID = LP.ProductID INNER JOIN")
        lSQL.AppendLine("                Sections AS S ON LP.ID = S.LabPackID INNER JOIN")
        lSQL.AppendLine("                SectionLabs AS SL ON S.ID = SL.SectionID INNER JOIN")
        lSQL.AppendLine("                Labs AS L ON SL.LabID = L.ID")
        lSQL.AppendLine("WHERE         P.Sku IN (" & AddSkuParameters(lCommand, pSku) & ") ")
        If Not String.IsNullOrEmpty(pSearchText) Then
            ' Both sides are lowercased, so "Abc" and "abc" match alike. Any % or _ in the search
            ' text keeps its LIKE meaning.
            lSQL.AppendLine("                AND (LOWER(L.Description) LIKE @search1")
            lSQL.AppendLine("                OR LOWER(L.Name) LIKE @search2)")
            ' The same pattern goes in as two parameters because the SQL names @search1 and
            ' @search2 separately.
            lCommand.Parameters.Add(New SqlCeParameter("@search1", "%" & LCase(pSearchText) & "%"))
            lCommand.Parameters.Add(New SqlCeParameter("@search2", "%" & LCase(pSearchText) & "%"))
        End If
        lSQL.AppendLine("ORDER BY LP.Ordinal, S.Ordinal, SL.Ordinal")
        lCommand.CommandText = lSQL.ToString

        Dim lTable As DataTable
        If pTable Is Nothing Then
            lTable = New DataTable("Labs")
            lTable.Columns.Add("ID", GetType(Guid))
            lTable.Columns.Add("LabSectionID", GetType(Guid))
            lTable.Columns.Add("Name")
            lTable.Columns.Add("IsLocked", GetType(Boolean))
            lTable.Columns.Add("RowType")
            lTable.Columns.Add("Description")
            lTable.Columns.Add("ProductSku")
        Else
            lTable = pTable
        End If

        Try

            mDBConnection.Open()
            lCommand.Connection = mDBConnection
            Dim lAdapter As New SqlCeDataAdapter(lCommand)
            lAdapter.Fill(lTable)
            mDBConnection.Close()
            Return lTable

        Catch ex As Exception

        Finally
            mDBConnection.Close()
        End Try

        Return lTable

    End Function

    ''' <summary>
    ''' Relies on table order (packs 0, sections 1, labs 2) and on column positions (lab column 1 is
    ''' the section ID; section columns 0 and 1 are ID and pack ID; pack column 0 is ID). It removes
    ''' sections with no lab row, then packs left with no section. For example, pack P with S1 (two
    ''' labs) and S2 (none) keeps P and S1, and a pack whose sections all lack labs is dropped.
    ''' </summary>
    Private Sub FilterOutEmptySections(pDataSet As DataSet)

        Dim lSectionIDsWithLabs As New List(Of Guid)
        Dim lKeepPackIDs As New List(Of Guid)

        For Each lDataRow As DataRow In pDataSet.Tables(2).Rows
            lSectionIDsWithLabs.Add(lDataRow.Item(1))
        Next

        Dim lLastIndex As Integer = pDataSet.Tables(1).Rows.Count - 1
        ' Runs backward so RemoveAt does not shift rows the loop has not yet visited.
        For i As Integer = lLastIndex To 0 Step -1
            If lSectionIDsWithLabs.Contains(pDataSet.Tables(1).Rows(i).Item(0)) Then
                lKeepPackIDs.Add(pDataSet.Tables(1).Rows(i).Item(1))
            Else
                pDataSet.Tables(1).Rows.RemoveAt(i)
            End If
        Next

        ' Only packs that kept at least one section were recorded above, so every other pack goes.
        lLastIndex = pDataSet.Tables(0).Rows.Count - 1
        For i As Integer = lLastIndex To 0 Step -1
            If Not lKeepPackIDs.Contains(pDataSet.Tables(0).Rows(i).Item(0)) Then
                pDataSet.Tables(0).Rows.RemoveAt(i)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Packs and sections come from the minimum SKUs. Labs come from the activated SKUs as
    ''' unlocked, and from the minimum SKUs that are not activated as locked. For example, minimum
    ''' {A,B} and activated {A,C} give packs and sections of A and B, unlocked labs of A and C, and
    ''' locked labs of B.
    ''' </summary>
    Public Function ReadLabHierarchyByProduct(pActivatedSkus As List(Of String), pMinimumSkus As List(Of String), Optional pSearchTerms As String = "") As DataSet

        If mProviderName <> SQLCE_PROVIDER_NAME Then
            Throw New NotImplementedException("Reading Lab Hierarchy only supported on Client.")
        End If

        Dim lDataSet As DataSet

        Try

            lDataSet = New DataSet
            lDataSet.Tables.Add(GetLabPacksForProductSku(pMinimumSkus))
            lDataSet.Tables.Add(GetLabSectionsForProductSku(pMinimumSkus))
            lDataSet.Tables.Add(GetLabsForProductSku(pActivatedSkus, pSearchTerms, False))

            ' Except yields the distinct minimum SKUs that are not activated, and only these get
            ' locked lab rows.
            Dim lLockedLabSkus As List(Of String) = pMinimumSkus.Except(pActivatedSkus).ToList

            If lLockedLabSkus.Count > 0 Then
                GetLabsForProductSku(lLockedLabSkus, pSearchTerms, True, lDataSet.Tables.Item("Labs"))
            End If

            ' Without search terms, packs and sections with no labs are kept in the result.
            If Not String.IsNullOrEmpty(pSearchTerms) Then
                FilterOutEmptySections(lDataSet)
            End If

            ' The relations join the ID columns and create foreign-key constraints, so a lab row
            ' whose section is not in LabSections makes Add throw. That exception is swallowed,
            ' and the DataSet is returned without the relations.
            lDataSet.Relations.Add("PacksToSections", lDataSet.Tables("LabPacks").Columns("ID"), lDataSet.Tables("LabSections").Columns("LabPackID"))
            lDataSet.Relations.Add("SectionsToLabs", lDataSet.Tables("LabSections").Columns("ID"), lDataSet.Tables("Labs").Columns("LabSectionID"))

            Return lDataSet

        Catch ex As Exception

            ' Do nothing for now
        Finally
            mDBConnection.Close()
        End Try

        Return lDataSet

    End Function

#End Region

#Region "Create"

    ''' <summary>
    ''' Comparing pSectionID to Nothing tests it against Guid.Empty. The new link goes at an ordinal
    ''' equal to the section's current link count, so a section with three labs gets ordinal 3. The
    ''' link is only staged in the context.
    ''' </summary>
    Public Function AddLabToSection(pSectionID As Guid, pLab As Lab) As Boolean

        If pSectionID <> Nothing Then
            Dim lSection As Entities.Section
            lSection = mContext.Sections.Where(Function(s) s.ID = pSectionID).SingleOrDefault

            Dim lSectionLab As New Entities.SectionLab
            lSectionLab.ID = Guid.NewGuid()
            lSectionLab.Ordinal = lSection.SectionLabs.Count
            lSectionLab.LabID = pLab.Entity.ID
            lSectionLab.SectionID = lSection.ID
            mContext.SectionLabs.AddObject(lSectionLab)
            Return True

        End If

        Return False

    End Function

    ''' <summary>
    ''' Stages a new product only when no product has the SKU. When one already exists, the function
    ''' ends without a Return and gives Nothing.
    ''' </summary>
    Public Function GetNewProductForSku(pProductSku As String) As Product

        If String.IsNullOrEmpty(pProductSku) Then
            Throw New ArgumentNullException("pForProductSku")
        End If

        If GetProductBySku(pProductSku) Is Nothing Then

            Dim lProductEntity As New Entities.Product
            lProductEntity.ID = Guid.NewGuid
            lProductEntity.Sku = pProductSku
            mContext.Products.AddObject(lProductEntity)
            Return New Product(lProductEntity)

        End If

    End Function

    ''' <summary>
    ''' Reuses the product for the SKU or stages a new one. The pack name counts from the product's
    ''' existing packs, so a product with two packs gets "LabPack3". The pack joins the product
    ''' through lProduct.LabPacks.Add, not through AddObject.
    ''' </summary>
    Public Function GetNewLabPackForProduct(pProductSku As String) As LabPack

        If String.IsNullOrEmpty(pProductSku) Then
            Throw New ArgumentNullException("pForProductSku")
        End If

        Dim lProduct As Product
        lProduct = GetProductBySku(pProductSku)
        If lProduct Is Nothing Then lProduct = GetNewProductForSku(pProductSku)

        If lProduct IsNot Nothing Then

            Dim lLabPackEntity As New Entities.LabPack
            lLabPackEntity.ID = Guid.NewGuid
            lLabPackEntity.Name = "LabPack" & (lProduct.LabPacks.Count + 1)

            Dim lReturn As New LabPack(lLabPackEntity)
            lProduct.LabPacks.Add(lReturn)

            Return lReturn

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' A pack with two sections gives "Section3" at ordinal 2. Setting the LabPack navigation
    ''' property ties the section into the pack's graph instead of calling AddObject.
    ''' </summary>
    Private Function GetNewSectionForLabPackEntity(pLabPackEntity As Entities.LabPack) As Section

        If pLabPackEntity IsNot Nothing Then

            Dim lSectionEntity As New Entities.Section
            lSectionEntity.ID = Guid.NewGuid
            lSectionEntity.Name = "Section" & (pLabPackEntity.Sections.Count + 1)
            lSectionEntity.Ordinal = pLabPackEntity.Sections.Count
            lSectionEntity.LabPack = pLabPackEntity

            Return New Section(lSectionEntity)

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Guid.Empty is rejected before any lookup.
    ''' </summary>
    Public Function GetNewSectionForLabPack(pLabPackID As Guid) As Section

        If pLabPackID = Guid.Empty Then
            Throw New ArgumentNullException("pLabPackID")
        End If

        Dim lLabPack As LabPack
        lLabPack = GetLabPackByID(pLabPackID)

        Return GetNewSectionForLabPackEntity(lLabPack.Entity)

    End Function

    ''' <summary>
    ''' A section with four links gives "Lab5" at ordinal 4. The lab is created together with its
    ''' SectionLab link, and the returned Lab wraps the link entity, not the lab entity.
    ''' </summary>
    Private Function GetNewLabForSectionEntity(pSectionEntity As Entities.Section) As Lab

        If pSectionEntity IsNot Nothing Then

            Dim lLabEntity As New Entities.Lab
            lLabEntity.ID = Guid.NewGuid
            lLabEntity.Name = "Lab" & (pSectionEntity.SectionLabs.Count + 1)
            lLabEntity.Description = ""

            Dim lSectionLabEntity As New Entities.SectionLab
            lSectionLabEntity.ID = Guid.NewGuid
            lSectionLabEntity.Ordinal = pSectionEntity.SectionLabs.Count
            lSectionLabEntity.Lab = lLabEntity
            lSectionLabEntity.Section = pSectionEntity

            Return New Lab(lSectionLabEntity)

        End If

        Return Nothing

    End Function

    Public Function GetNewLabForSection(pSectionID As Guid) As Lab

        If pSectionID = Guid.Empty Then
            Throw New ArgumentNullException("pSection")
        End If

        Dim lSection As Section
        lSection = GetSectionByID(pSectionID)

        Return GetNewLabForSectionEntity(lSection.Entity)

    End Function

    ''' <summary>
    ''' Creates a lab with no section link, added to the context directly.
    ''' </summary>
    Public Function GetNewLab() As Lab

        Dim lLabEntity As New Entities.Lab
        lLabEntity.ID = Guid.NewGuid
        lLabEntity.Name = "Lab"
        lLabEntity.Description = ""
        mContext.Labs.AddObject(lLabEntity)

        Return New Lab(lLabEntity)

    End Function

    ''' <summary>
    ''' lData(0) is a one-byte array, so every new file starts with one placeholder byte of Data and
    ''' the name "File", already linked to the lab.
    ''' </summary>
    Private Function GetNewFileForLabEntity(pEntity As Entities.Lab) As LabFile

        Dim lData(0) As Byte

        If pEntity IsNot Nothing Then

            Dim lFileEntity As New Entities.File
            lFileEntity.ID = Guid.NewGuid
            lFileEntity.Name = "File"
            lFileEntity.Lab = pEntity
            lFileEntity.Data = lData

            Return New LabFile(lFileEntity)

        End If

        Return Nothing

    End Function

    Public Function GetNewFileForLab(pLabID As Guid) As LabFile

        If pLabID = Guid.Empty Then
            Throw New ArgumentNullException("pLabID")
        End If

        Dim lLab As Lab
        lLab = GetLabByID(pLabID)

        Return GetNewFileForLabEntity(lLab.Entity)

    End Function

    ''' <summary>
    ''' Same as the single-argument form, but overwrites the placeholder name, data, modification
    ''' time, ordinal and type with the SimFile's values. An unknown lab ID gives Nothing, because
    ''' GetLabByID returns Nothing for it.
    ''' </summary>
    Public Function GetNewFileForLab(pLabID As Guid, pFile As SimFile) As LabFile

        Dim lData(0) As Byte

        If pLabID = Guid.Empty Then
            Throw New ArgumentNullException("pLabID")
        End If

        Dim lLab As Lab
        lLab = GetLabByID(pLabID)

        If lLab IsNot Nothing Then

            Dim lFileEntity As New Entities.File
            lFileEntity.ID = Guid.NewGuid
            lFileEntity.Name = "File"
            lFileEntity.Lab = lLab.Entity
            lFileEntity.Data = lData

            Dim lNewFile As New LabFile(lFileEntity)
            lNewFile.Name = pFile.Name
            lNewFile.Data = pFile.Data
            lNewFile.ModifiedUtc = pFile.ModifiedUtc
            lNewFile.Ordinal = pFile.Ordinal
            lNewFile.Type = pFile.Type

            Return lNewFile

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Gives one LabFile per input, in input order. For an unknown lab every entry is Nothing.
    ''' </summary>
    Public Function GetNewFileCollectionForLab(pLabID As Guid, pFiles As IEnumerable(Of SimFile)) As IEnumerable(Of LabFile)

        Dim lReturn As New List(Of LabFile)

        For Each lFile As SimFile In pFiles
            lReturn.Add(GetNewFileForLab(pLabID, lFile))
        Next

        Return lReturn

    End Function

    ''' <summary>
    ''' The builder receives this instance, so whatever it stages lands in this context.
    ''' </summary>
    Public Function GetNewLabBuilder() As LegacyLabBuilder

        Return New LegacyLabBuilder(Me)

    End Function

#End Region

#Region "Read"

    ''' <summary>
    ''' SingleOrDefault gives Nothing when no product has the SKU and throws when more than one
    ''' does.
    ''' </summary>
    Public Function GetProductBySku(pSku As String) As Product

        Dim lProduct As Entities.Product
        lProduct = mContext.Products.Where(Function(p) p.Sku = pSku).SingleOrDefault
        If lProduct Is Nothing Then Return Nothing
        Return New Product(lProduct)

    End Function

    Public Function GetLabTopologyByID(pLabID As Guid) As IFile

        Dim lFileEntity As Entities.File

        ' FileType.Topology marks the topology file. SingleOrDefault throws if a lab
        ' has more than one, and an absent file is still wrapped rather than returned as
        ' Nothing.
        lFileEntity = mContext.Files.Where(Function(f) f.LabID = pLabID And f.FileType = FileType.Topology).SingleOrDefault
        Return New LabFile(lFileEntity)

    End Function

    ''' <summary>
    ''' Unlike the topology lookup, a missing loading NWC file returns Nothing. Callers use that to
    ''' tell whether a lab has loading configurations.
    ''' </summary>
    Public Function GetLabLoadingNwcByID(pLabID As Guid) As IFile

        Dim lFileEntity As Entities.File
        lFileEntity = mContext.Files.Where(Function(f) f.LabID = pLabID And f.FileType = FileType.LoadingNWC).SingleOrDefault

        If lFileEntity Is Nothing Then
            Return Nothing
        Else
            Return New LabFile(lFileEntity)
        End If

    End Function

    ''' <summary>
    ''' All loading RTR files of the lab in Ordinal order, or an empty list when there are none.
    ''' </summary>
    Public Function GetLabLoadingRtrsByID(pLabID As Guid) As List(Of LabFile)

        Dim lFileEntity As Entities.File
        Dim lReturn As New List(Of LabFile)
        For Each lFileEntity In mContext.Files.Where(Function(f) f.LabID = pLabID And f.FileType = FileType.LoadingRTR).OrderBy(Function(f) f.Ordinal)
            lReturn.Add(New LabFile(lFileEntity))
        Next

        Return lReturn

    End Function

    ''' <summary>
    ''' "Completed" files are the ones stored with FileType.GradingRTR.
    ''' </summary>
    Public Function GetLabCompletedRtrsByID(pLabID As Guid) As List(Of LabFile)

        Dim lFileEntity As Entities.File
        Dim lReturn As New List(Of LabFile)
        For Each lFileEntity In mContext.Files.Where(Function(f) f.LabID = pLabID And f.FileType = FileType.GradingRTR).OrderBy(Function(f) f.Ordinal)
            lReturn.Add(New LabFile(lFileEntity))
        Next

        Return lReturn

    End Function

    ''' <summary>
    ''' Gives Nothing when no lab has the ID.
    ''' </summary>
    Public Function GetLabNameByID(pLabID As Guid) As String
        Return mContext.Labs.Where(Function(l) l.ID = pLabID).Select(Function(l) l.Name).SingleOrDefault
    End Function

    ''' <summary>
    ''' When the lab is not in the section, SingleOrDefault gives the default, so the result is
    ''' False.
    ''' </summary>
    Public Function GetLabLockForSectionByID(pLabID As Guid, pSectionID As Guid) As Boolean

        Return mContext.SectionLabs.Where(Function(sl) sl.LabID = pLabID And sl.SectionID = pSectionID).Select(Function(sl) sl.IsLocked).SingleOrDefault

    End Function

    ''' <summary>
    ''' As with the topology, an absent lab text file is still wrapped rather than returned as
    ''' Nothing.
    ''' </summary>
    Public Function GetLabGuideByID(pLabID As Guid) As LabFile

        Dim lFileEntity As Entities.File
        lFileEntity = mContext.Files.Where(Function(f) f.LabID = pLabID And f.FileType = FileType.LabText).SingleOrDefault
        Return New LabFile(lFileEntity)

    End Function

    ''' <summary>
    ''' Returns Nothing for an unknown lab. Loading configurations are applied only when the lab has
    ''' a loading NWC, with its RTR files copied into a SimFile list in Ordinal order.
    ''' </summary>
    Public Function GetSimByLabID(pLabID As Guid) As Sim

        Dim lLab As Lab
        Dim lReturn As Sim

        lLab = GetLabByID(pLabID)

        If lLab IsNot Nothing Then

            lReturn = New Sim(lLab.Topology)

            If lLab.LoadingNwc IsNot Nothing Then

                Dim lRtrs As New List(Of SimFile)

                For Each lFile As LabFile In lLab.LoadingRtrs
                    lRtrs.Add(lFile)
                Next

                lReturn.SetNetworkConfigurations(lLab.LoadingNwc, lRtrs)
            End If

        End If

        Return lReturn

    End Function

    ''' <summary>
    ''' The simulation of each lab in the database, as GetSimByLabID builds it, with DBLabID set
    ''' to the lab's ID. Each one is built when the enumeration reaches it.
    ''' </summary>
    Public ReadOnly Property Sim_DB As IEnumerable(Of Sim)
        Get
            ' The lab IDs are fetched with ToList when the property is read, so labs added later
            ' are not included. Enumerating the result twice builds every Sim twice.
            Return mContext.Labs.Select(Function(l) l.ID).ToList.Select(
                Function(id)
                    Dim lSim As Sim = GetSimByLabID(id)
                    lSim.DBLabID = id
                    Return lSim
                End Function)
        End Get
    End Property

    ''' <summary>
    ''' Always returns a wrapper, even when no pack has the ID.
    ''' </summary>
    Public Function GetLabPackByID(pLabPackID As Guid) As LabPack

        Dim lLabPackEntity As Entities.LabPack
        lLabPackEntity = mContext.LabPacks.Where(Function(lp) lp.ID = pLabPackID).SingleOrDefault
        Return New LabPack(lLabPackEntity)

    End Function

    Public Function GetLabByID(pLabID As Guid) As Lab

        Dim lLabEntity As Entities.Lab
        lLabEntity = mContext.Labs.Where(Function(l) l.ID = pLabID).SingleOrDefault
        If lLabEntity Is Nothing Then Return Nothing
        Return New Lab(lLabEntity)

    End Function

    ''' <summary>
    ''' Wraps the SectionLab link, not the lab, and wraps it even when the lab is not in that
    ''' section.
    ''' </summary>
    Public Function GetLabFromSectionByID(pLabID As Guid, pSectionID As Guid) As Lab

        Dim lSectionLab As Entities.SectionLab
        lSectionLab = mContext.SectionLabs.Where(Function(sl) sl.LabID = pLabID And sl.SectionID = pSectionID).SingleOrDefault

        Return New Lab(lSectionLab)

    End Function

    ''' <summary>
    ''' Always returns a wrapper, even when no section has the ID.
    ''' </summary>
    Public Function GetSectionByID(pSectionID As Guid) As Section

        Dim lSectionEntity As Entities.Section
        lSectionEntity = mContext.Sections.Where(Function(s) s.ID = pSectionID).SingleOrDefault
        Return New Section(lSectionEntity)

    End Function

    ''' <summary>
    ''' Reads the stored IsLocked of the lab's link under any of the given SKUs. Exactly one
    ''' matching row gives its value; zero rows, or several (say the lab sits in two listed
    ''' sections), give False.
    ''' </summary>
    Public Function IsLabLocked(pSku As List(Of String), pLabID As Guid) As Boolean

        Dim lCommand As New SqlCeCommand
        Dim lSQL As New StringBuilder
        lSQL.AppendLine("SELECT        SL.IsLocked AS IsLocked")
        lSQL.AppendLine("FROM          Products AS P INNER JOIN")
        lSQL.AppendLine("                LabPacks AS LP ON P.ID = LP.ProductID INNER JOIN")
        lSQL.AppendLine("                Sections AS S ON LP.ID = S.LabPackID INNER JOIN")
        lSQL.AppendLine("                SectionLabs AS SL ON S.ID = SL.SectionID INNER JOIN")
        lSQL.AppendLine("                Labs AS L ON SL.LabID = L.ID")
        lSQL.AppendLine("WHERE         P.Sku IN (" & AddSkuParameters(lCommand, pSku) & ") ")
        lSQL.AppendLine("                AND L.ID = '" & pLabID.ToString & "'")
        lCommand.CommandText = lSQL.ToString

        Dim lTable As New DataTable("TestIsLocked")
        lTable.Columns.Add("IsLocked", GetType(Boolean))

        Try

            mDBConnection.Open()
            lCommand.Connection = mDBConnection
            Dim lAdapter As New SqlCeDataAdapter(lCommand)
            lAdapter.Fill(lTable)
            mDBConnection.Close()
            If lTable.Rows.Count = 1 Then
                Return CBool(lTable.Rows(0).Item(0))
            End If
            Return False

        Catch ex As Exception
            ' A failed query counts as locked, so an error never opens a lab.
            Return True
        Finally
            mDBConnection.Close()
        End Try

    End Function

#End Region

#Region "Update"

    Public Sub Save()

        ' We have to delete all LabFiles that are not associate with Labs
        ' *before* the 'SaveChanges' called
        Dim lOrphanFiles As IEnumerable(Of Entities.File) = (From f In mContext.Files Select f).ToList
        For Each lFile As Entities.File In lOrphanFiles
            If lFile.Lab Is Nothing Then
                mContext.Files.DeleteObject(lFile)
            End If
        Next

        ' Save changes to children of LabPacks and delete orphan files
        mContext.SaveChanges()

    End Sub

    ''' <summary>
    ''' Throws if the lab is not linked to the section, since lSectionLab is then Nothing.
    ''' </summary>
    Public Sub SetLabLockForSectionByID(pLabID As Guid, pSectionID As Guid, pIsLocked As Boolean)

        Dim lSectionLab As Entities.SectionLab
        lSectionLab = mContext.SectionLabs.Where(Function(sl) sl.LabID = pLabID And sl.SectionID = pSectionID).SingleOrDefault
        lSectionLab.IsLocked = pIsLocked
        ' ModifiedUtc is bumped by one rather than set to a time, so here it works as a change
        ' counter.
        lSectionLab.ModifiedUtc = lSectionLab.ModifiedUtc + 1

    End Sub

    ''' <summary>
    ''' Removes only the SectionLab link. The lab and its files stay, and the link is deleted only
    ''' on Save.
    ''' </summary>
    Public Sub RemoveLabFromSection(pLab As Lab, pSection As Section)

        If pLab Is Nothing Then
            Throw New ArgumentNullException("pLab")
        End If

        If pSection Is Nothing Then
            Throw New ArgumentNullException("pSection")
        End If

        If pSection.Labs.Contains(pLab) Then

            Dim lSectionLabEntity As Entities.SectionLab
            lSectionLabEntity = mContext.SectionLabs.Where(Function(s) s.SectionID = pSection.Entity.ID And s.LabID = pLab.Entity.ID).SingleOrDefault
            mContext.SectionLabs.DeleteObject(lSectionLabEntity)

        End If

    End Sub

#End Region

#Region "Delete"

    Public Sub DeleteLab(pLab As Lab)

        If pLab Is Nothing Then
            Throw New ArgumentNullException("pLab")
        End If

        Dim lLab As Lab
        ' The lab is fetched again by ID so the deletes target the entity this context tracks.
        lLab = GetLabByID(pLab.Entity.ID)

        If lLab IsNot Nothing Then

            Dim lFilesForDelete As List(Of Entities.File)
            ' The collections are copied with ToList before the loops, because DeleteObject
            ' removes entities from the related navigation collections while they are being
            ' walked.
            lFilesForDelete = lLab.Entity.Files.ToList

            ' The associated Files must be deleted
            For Each lFile As Entities.File In lFilesForDelete
                mContext.Files.DeleteObject(lFile)
            Next

            Dim lSectionLabsForDelete As List(Of Entities.SectionLab)
            ' Every link of the lab goes, so deleting a lab through one section also removes it
            ' from every other section that lists it.
            lSectionLabsForDelete = lLab.Entity.SectionLabs.ToList

            ' The associated SectionLabs must be deleted
            For Each lSectionLab As Entities.SectionLab In lSectionLabsForDelete
                mContext.SectionLabs.DeleteObject(lSectionLab)
            Next

            mContext.Labs.DeleteObject(lLab.Entity)

        End If

    End Sub

    ''' <summary>
    ''' Deletes each lab of the section in full, including its files and its links to other
    ''' sections, then the section itself.
    ''' </summary>
    Public Sub DeleteSection(pSection As Section)

        If pSection Is Nothing Then
            Throw New ArgumentNullException("pSection")
        End If

        Dim lSection As Section
        lSection = GetSectionByID(pSection.Entity.ID)

        If lSection IsNot Nothing Then

            Dim lLabsForDelete As List(Of Lab)
            lLabsForDelete = lSection.Labs.ToList

            ' The associated Labs must be deleted
            For Each lLab As Lab In lLabsForDelete
                DeleteLab(lLab)
            Next

            mContext.Sections.DeleteObject(lSection.Entity)

        End If

    End Sub

    ''' <summary>
    ''' Cascades through DeleteSection for each section, which reaches labs and files, before
    ''' marking the pack deleted.
    ''' </summary>
    Public Sub DeleteLabPack(pLabPack As LabPack)

        If pLabPack Is Nothing Then
            Throw New ArgumentNullException("pLabpack")
        End If

        Dim lLabPack As LabPack
        lLabPack = GetLabPackByID(pLabPack.Entity.ID)

        If lLabPack IsNot Nothing Then

            Dim lSectionsForDelete As List(Of Section)
            lSectionsForDelete = lLabPack.Sections.ToList

            ' The associated Sections must be deleted
            For Each lSection As Section In lSectionsForDelete
                DeleteSection(lSection)
            Next

            mContext.LabPacks.DeleteObject(lLabPack.Entity)

        End If

    End Sub

    ''' <summary>
    ''' Finds the product by its SKU, deletes each pack with its whole subtree, then marks the
    ''' product deleted.
    ''' </summary>
    Public Sub DeleteProduct(pProduct As Product)

        If pProduct Is Nothing Then
            Throw New ArgumentNullException("pProduct")
        End If

        Dim lProduct As Product
        lProduct = GetProductBySku(pProduct.Sku)

        If lProduct IsNot Nothing Then

            ' The associated LabPacks must be deleted
            For Each lLabPack As LabPack In lProduct.LabPacks
                DeleteLabPack(lLabPack)
            Next

            mContext.Products.DeleteObject(lProduct.Entity)

        End If

    End Sub

#End Region

#Region "Import & Export"

    ''' <summary>
    ''' Readers built with these settings throw on any DTD and resolve no external resources while
    ''' reading imported files.
    ''' </summary>
    Private Shared Function SafeXmlReaderSettings() As Xml.XmlReaderSettings

        Dim lSettings As New Xml.XmlReaderSettings
        lSettings.DtdProcessing = Xml.DtdProcessing.Prohibit
        lSettings.XmlResolver = Nothing
        Return lSettings

    End Function

    ''' <summary>
    ''' Returns False when the file cannot be read, the XML does not deserialize, the result is
    ''' Nothing or the copy fails. No exception reaches the caller.
    ''' </summary>
    Public Function ImportLab(pLab As Lab, pPath As String) As Boolean

        Try
            ' Create an XmlSerializer for type Lab.
            Dim lLabDto As NetSim.Data.Dto.Lab
            Dim lSerializer As System.Xml.Serialization.XmlSerializer
            ' Creating the lab reader, make sure to use the same 
            ' encoding you chose in the lab writer.
            Using lReader As New IO.StreamReader(pPath)
                ' Creates an instance of the XmlSerializer class
                lSerializer = New Xml.Serialization.XmlSerializer(GetType(Dto.Lab))
                Using lXmlReader As Xml.XmlReader = Xml.XmlReader.Create(lReader, SafeXmlReaderSettings())
                    lLabDto = lSerializer.Deserialize(lXmlReader)
                End Using
                lReader.Close()
            End Using
            ' False from CopyLabFromDto means the copy stopped partway, and the partial copy
            ' already applied to pLab stays in the context.
            If lLabDto IsNot Nothing Then
                Return CopyLabFromDto(pLab, lLabDto)
            End If
        Catch ex As Exception
            Return False
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Unlike ImportLab, exceptions here reach the caller. StreamWriter(path) overwrites any
    ''' existing file and writes UTF-8, which the StreamReader in the import methods reads by
    ''' default.
    ''' </summary>
    Public Function ExportLab(pLab As Lab, pPath As String) As Boolean

        Using lWriter As New IO.StreamWriter(pPath)

            Dim lLabDto As NetSim.Data.Dto.Lab
            lLabDto = CopyLabToDto(pLab)

            ' Construct an instance of the XmlSerializer with the type of object that is being serialized.
            Dim lSerializer As System.Xml.Serialization.XmlSerializer
            lSerializer = New Xml.Serialization.XmlSerializer(GetType(Dto.Lab))
            lSerializer.Serialize(lWriter, lLabDto)
            lWriter.Close()
            Return True

        End Using

    End Function

    ''' <summary>
    ''' Same pattern as ImportLab, one level up: the pack's sections, their labs and their files are
    ''' all staged in the context.
    ''' </summary>
    Public Function ImportLabPack(pLabPack As LabPack, pPath As String) As Boolean

        Try
            ' Create an XmlSerializer for type LabPack.
            Dim lLabPackDto As NetSim.Data.Dto.LabPack
            Dim lSerializer As System.Xml.Serialization.XmlSerializer
            ' Creating the lab reader, make sure to use the same 
            ' encoding you chose in the lab writer.
            Using lReader As New IO.StreamReader(pPath)
                ' Creates an instance of the XmlSerializer class
                lSerializer = New Xml.Serialization.XmlSerializer(GetType(Dto.LabPack))
                Using lXmlReader As Xml.XmlReader = Xml.XmlReader.Create(lReader, SafeXmlReaderSettings())
                    lLabPackDto = lSerializer.Deserialize(lXmlReader)
                End Using
                lReader.Close()
            End Using
            If lLabPackDto IsNot Nothing Then
                Return CopyLabPackFromDto(pLabPack, lLabPackDto)
            End If
        Catch ex As Exception
            Return False
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Exceptions propagate, as in ExportLab. The whole pack, with its sections, labs and files,
    ''' goes into one XML document.
    ''' </summary>
    Public Function ExportLabPack(pLabPack As LabPack, pPath As String) As Boolean

        Using lWriter As New IO.StreamWriter(pPath)

            Dim lLabPackDto As NetSim.Data.Dto.LabPack
            lLabPackDto = CopyLabPackToDto(pLabPack)

            ' Construct an instance of the XmlSerializer with the type of object that is being serialized.
            Dim lSerializer As System.Xml.Serialization.XmlSerializer
            lSerializer = New Xml.Serialization.XmlSerializer(GetType(Dto.LabPack))
            lSerializer.Serialize(lWriter, lLabPackDto)
            lWriter.Close()
            Return True

        End Using

    End Function

#Region "Copy to Dto Helper methods"

    ''' <summary>
    ''' File bytes become Base64 text. Any failure, such as a Nothing file, gives Nothing, which
    ''' leaves that DTO slot empty.
    ''' </summary>
    Private Function CopyFileToDto(pFile As LabFile) As NetSim.Data.Dto.File

        Try
            Dim lFileDto As New NetSim.Data.Dto.File
            lFileDto.Name = pFile.Entity.Name
            lFileDto.Data = Convert.ToBase64String(pFile.Entity.Data)
            lFileDto.Ordinal = pFile.Entity.Ordinal
            lFileDto.FileType = pFile.Entity.FileType
            Return lFileDto
        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' A Nothing DTO throws before the Try, so that exception reaches the caller. Other failures,
    ''' such as invalid Base64, return False.
    ''' </summary>
    Private Function CopyFileFromDto(pFile As LabFile, pFileDto As NetSim.Data.Dto.File) As Boolean

        If pFileDto Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Try
            pFile.Name = pFileDto.Name
            pFile.Data = Convert.FromBase64String(pFileDto.Data)
            pFile.Type = pFileDto.FileType
            pFile.Ordinal = pFileDto.Ordinal
            Return True
        Catch ex As Exception

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Loading files are exported only when the lab has a loading NWC, which matches how
    ''' CopyLabFromDto and GetSimByLabID treat them. Any failure gives Nothing for the whole lab.
    ''' </summary>
    Private Function CopyLabToDto(pLab As Lab) As NetSim.Data.Dto.Lab

        Try

            Dim lLabDto As New NetSim.Data.Dto.Lab
            lLabDto.Name = pLab.Name
            lLabDto.Topology = CopyFileToDto(pLab.Topology)
            lLabDto.CompletedNwc = CopyFileToDto(pLab.CompletedNwc)
            For Each lFile As LabFile In pLab.CompletedRtrs
                lLabDto.CompletedRtrs.Add(CopyFileToDto(lFile))
            Next
            If pLab.LoadingNwc IsNot Nothing Then
                lLabDto.LoadingNwc = CopyFileToDto(pLab.LoadingNwc)
                For Each lFile As LabFile In pLab.LoadingRtrs
                    lLabDto.LoadingRtrs.Add(CopyFileToDto(lFile))
                Next
            End If
            lLabDto.LabText = CopyFileToDto(pLab.LabText)
            Return lLabDto

        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Every DTO file becomes a new File entity linked to Lab.Entity. A Nothing topology, lab text
    ''' or completed NWC in the DTO makes CopyFileFromDto throw, which the Catch turns into False
    ''' with the earlier copies left in place.
    ''' </summary>
    Private Function CopyLabFromDto(Lab As Lab, pLabDto As Dto.Lab) As Boolean

        If pLabDto Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Try

            Lab.Name = pLabDto.Name
            Lab.Topology = GetNewFileForLabEntity(Lab.Entity)
            CopyFileFromDto(Lab.Topology, pLabDto.Topology)
            Lab.LabText = GetNewFileForLabEntity(Lab.Entity)
            CopyFileFromDto(Lab.LabText, pLabDto.LabText)

            Dim lNewFile As LabFile
            lNewFile = GetNewFileForLabEntity(Lab.Entity)
            CopyFileFromDto(lNewFile, pLabDto.CompletedNwc)

            Dim lNewFiles As New List(Of LabFile)
            For Each lFileDto As NetSim.Data.Dto.File In pLabDto.CompletedRtrs
                Dim lFile As LabFile
                lFile = GetNewFileForLabEntity(Lab.Entity)
                CopyFileFromDto(lFile, lFileDto)
                lNewFiles.Add(lFile)
            Next

            Lab.SetCompletedNetworkConfigurations(lNewFile, lNewFiles)

            ' Loading configurations are set only when the DTO carries a loading NWC, and its RTR
            ' list is used only then.
            If pLabDto.LoadingNwc IsNot Nothing Then

                lNewFile = GetNewFileForLabEntity(Lab.Entity)
                CopyFileFromDto(lNewFile, pLabDto.LoadingNwc)

                lNewFiles = New List(Of LabFile)
                For Each lFileDto As NetSim.Data.Dto.File In pLabDto.LoadingRtrs
                    Dim lFile As LabFile
                    lFile = GetNewFileForLabEntity(Lab.Entity)
                    CopyFileFromDto(lFile, lFileDto)
                    lNewFiles.Add(lFile)
                Next

                Lab.SetLoadingNetworkConfigurations(lNewFile, lNewFiles)

            End If

            Return True

        Catch ex As Exception

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Labs are exported in the order of pSection.Labs, each through CopyLabToDto.
    ''' </summary>
    Private Function CopySectionToDto(pSection As Section) As NetSim.Data.Dto.Section

        Try

            Dim lSectionDto As New NetSim.Data.Dto.Section
            lSectionDto.Name = pSection.Name
            For Each lLab As Lab In pSection.Labs
                lSectionDto.Labs.Add(CopyLabToDto(lLab))
            Next
            Return lSectionDto

        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Each DTO lab becomes a new lab through GetNewLabForSectionEntity, so ordinals follow DTO
    ''' order: three labs into an empty section get 0, 1 and 2. The copy stops at the first lab that
    ''' fails, and labs already created stay in the context.
    ''' </summary>
    Private Function CopySectionFromDto(pSection As Section, pSectionDto As Dto.Section) As Boolean

        If pSectionDto Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Try

            pSection.Name = pSectionDto.Name
            For Each lLabDto As Dto.Lab In pSectionDto.Labs
                Dim lLab As Lab
                lLab = GetNewLabForSectionEntity(pSection.Entity)
                If Not CopyLabFromDto(lLab, lLabDto) Then Return False
                pSection.Labs.Add(lLab)
            Next

            Return True

        Catch ex As Exception

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Sections are exported in the order of pLabPack.Sections. Any failure gives Nothing for the
    ''' whole pack.
    ''' </summary>
    Private Function CopyLabPackToDto(pLabPack As LabPack) As NetSim.Data.Dto.LabPack

        Try
            Dim lLabPackDto As New NetSim.Data.Dto.LabPack
            lLabPackDto.Name = pLabPack.Name
            For Each lSection As Section In pLabPack.Sections
                lLabPackDto.Sections.Add(CopySectionToDto(lSection))
            Next
            Return lLabPackDto
        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Each DTO section becomes a new section via GetNewSectionForLabPackEntity, with ordinals in
    ''' DTO order. The copy stops at the first section that fails, and earlier sections stay in the
    ''' context.
    ''' </summary>
    Private Function CopyLabPackFromDto(pLabPack As LabPack, pLabPackDto As Dto.LabPack) As Boolean

        If pLabPackDto Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Try

            pLabPack.Name = pLabPackDto.Name
            For Each lSectionDto As Dto.Section In pLabPackDto.Sections
                Dim lSection As Section
                lSection = GetNewSectionForLabPackEntity(pLabPack.Entity)
                If Not CopySectionFromDto(lSection, lSectionDto) Then Return False
                pLabPack.Sections.Add(lSection)
            Next
            Return True
        Catch ex As Exception
        End Try

        Return False

    End Function

#End Region

#End Region

End Class
