Imports System.IO
Imports System.Data.SqlServerCe

''' <summary>
''' A fresh lab database made from the schema shipped with NetSimData, in a temporary folder.
''' </summary>
Public Class LabDatabase
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "nsdata-" & Guid.NewGuid.ToString("N"))
    Public ReadOnly FilePath As String = Path.Combine(Folder, "NetSimData.sdf")

    ''' <summary>
    ''' Mono's System.Data.Entity is built without its resources (the XSDs that the model files are
    ''' read against, SQL Server's provider manifest). Entity Framework 6 ships them under the same
    ''' names; its manifest's HierarchyId entries, which this older reader does not know, are left
    ''' out of the copy lent to it.
    ''' </summary>
    Shared Sub New()
        Dim lLent As New List(Of Reflection.Assembly)
        For Each lName As String In {"EntityFramework.dll", "EntityFramework.SqlServer.dll"}
            lLent.Add(Reflection.Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, lName)))
        Next
        Const MANIFEST As String = "System.Data.Resources.SqlClient.SqlProviderServices.ProviderManifest.xml"
        Dim lText As String = New StreamReader(lLent(1).GetManifestResourceStream(MANIFEST)).ReadToEnd()
        lText = Text.RegularExpressions.Regex.Replace(lText, "<Type Name=""hierarchyid""[^>]*></Type>|<!-- HierarchyId Functions -->[\s\S]*?(?=<!--)", "")
        Dim lFolder As String = Path.Combine(Path.GetTempPath(), "nsdata-edm-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(lFolder)
        Dim lBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(New Reflection.AssemblyName("EdmManifest"), Reflection.Emit.AssemblyBuilderAccess.Save, lFolder)
        lBuilder.DefineDynamicModule("EdmManifest", "EdmManifest.dll").DefineManifestResource(MANIFEST, New MemoryStream(Text.Encoding.UTF8.GetBytes(lText)), Reflection.ResourceAttributes.Public)
        lBuilder.Save("EdmManifest.dll")
        lLent.Insert(0, Reflection.Assembly.LoadFrom(Path.Combine(lFolder, "EdmManifest.dll")))
        AddHandler AppDomain.CurrentDomain.ResourceResolve,
            Function(sender As Object, e As ResolveEventArgs) lLent.FirstOrDefault(Function(a) a.GetManifestResourceNames().Contains(e.Name))
    End Sub

    Public Sub New()
        Directory.CreateDirectory(Folder)
        IO.File.WriteAllBytes(FilePath, New Byte() {})
        Execute(IO.File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database", "NetSimData.sql")))
    End Sub

    Public ReadOnly Property ConnectionString As String
        Get
            Return "Data Source=" & FilePath & ";Password=secret;Persist Security Info=True"
        End Get
    End Property

    Public Function Execute(pSql As String, ParamArray pValues() As Object) As Object
        Using lConnection As New SqlCeConnection(ConnectionString)
            lConnection.Open()
            Dim lCommand As New SqlCeCommand(pSql, lConnection)
            For i As Integer = 0 To pValues.Length - 1
                lCommand.Parameters.Add(New SqlCeParameter("@p" & i, pValues(i)))
            Next
            Return lCommand.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' One product with one pack, one section and the given labs (name, description, locked).
    ''' </summary>
    Public Function AddProduct(pSku As String, ParamArray pLabs() As Tuple(Of String, String, Boolean)) As List(Of Guid)
        Dim lProduct As Guid = Guid.NewGuid, lPack As Guid = Guid.NewGuid, lSection As Guid = Guid.NewGuid
        Execute("INSERT INTO Products VALUES (@p0, @p1, 1)", lProduct, pSku)
        Execute("INSERT INTO LabPacks VALUES (@p0, @p1, @p2, 0, 1)", lPack, lProduct, pSku & " pack")
        Execute("INSERT INTO Sections VALUES (@p0, @p1, @p2, 0, 1)", lSection, lPack, pSku & " section")
        Dim lIDs As New List(Of Guid)
        For i As Integer = 0 To pLabs.Length - 1
            Dim lLab As Guid = Guid.NewGuid
            Execute("INSERT INTO Labs VALUES (@p0, @p1, @p2, 1)", lLab, pLabs(i).Item1, pLabs(i).Item2)
            Execute("INSERT INTO SectionLabs VALUES (@p0, @p1, @p2, @p3, @p4, 1)", Guid.NewGuid, lSection, lLab, i, If(pLabs(i).Item3, 1, 0))
            lIDs.Add(lLab)
        Next
        Return lIDs
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(Folder, True)
        Catch ex As IOException
        End Try
    End Sub

End Class
