Imports System.IO
Imports System.Data.SqlServerCe
Imports NetsimUpdater
Imports NetsimUpdaterShared

''' <summary>
''' The updater's jobs against the update and lab content stand-in (127.0.0.1:8732) and the
''' licence stand-in (127.0.0.1:8731).
''' </summary>
Public Class UpdaterTests
    Implements IDisposable

    Private Const Port As Integer = 8732
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "nsupd-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Server As Net.HttpListener

    Public Sub New()
        UseTestConfiguration()
        Directory.CreateDirectory(Path.Combine(Root, "server", "bin"))
        Directory.CreateDirectory(Path.Combine(Root, "server", "appdata"))
        Directory.CreateDirectory(Path.Combine(Root, "app", "bin"))
        Directory.CreateDirectory(Path.Combine(Root, "app", "appdata"))
        Server = UpdateServer.Program.Start(Path.Combine(Root, "server"), Port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Close()
    End Sub

    Private Function NewUpdater() As nsApplicationUpdater
        Return New nsApplicationUpdater With {
            .ApplicationPath = Path.Combine(Root, "app", "bin"),
            .CommonAppDataPath = Path.Combine(Root, "app", "appdata"),
            .BinEnvironmentVariable = "@BIN", .CommonAppDataEnvironmentVariable = "@WINDCOM",
            .ManifestURL = "http://127.0.0.1:" & Port & "/UpdateManifest.xml"}
    End Function

    <Fact>
    Public Sub UpdateList_HoldsTheNewAndChangedFilesOfTheServerManifest()
        File.WriteAllText(Path.Combine(Root, "server", "bin", "same.txt"), "same")
        File.WriteAllText(Path.Combine(Root, "server", "bin", "changed.txt"), "new")
        File.WriteAllText(Path.Combine(Root, "server", "appdata", "added.txt"), "added")
        File.WriteAllText(Path.Combine(Root, "app", "bin", "same.txt"), "same")
        File.WriteAllText(Path.Combine(Root, "app", "bin", "changed.txt"), "old")
        File.SetLastWriteTimeUtc(Path.Combine(Root, "app", "bin", "changed.txt"), New Date(2020, 1, 1))

        Dim updater = NewUpdater()
        Dim names = updater.CreateUpdateList().Select(Function(f) f.FileName).OrderBy(Function(n) n).ToList()

        Assert.Equal(New String() {"added.txt", "changed.txt"}, names)
        Assert.Same(updater.FilesToUpdate, updater.FilesToUpdate)
        Assert.Equal(2, updater.FilesToUpdate.Count)
    End Sub

    <Fact>
    Public Sub RetrieveUpdates_SwapsInGoodFilesAndRefusesOnesWhoseHashDiffers()
        File.WriteAllText(Path.Combine(Root, "server", "bin", "good.txt"), "good")
        File.WriteAllText(Path.Combine(Root, "server", "bin", "bad.txt"), "tampered")
        File.WriteAllText(Path.Combine(Root, "app", "bin", "bad.txt"), "installed")
        File.SetLastWriteTimeUtc(Path.Combine(Root, "app", "bin", "bad.txt"), New Date(2020, 1, 1))
        Dim updater = NewUpdater()
        Dim files = updater.CreateUpdateList()
        files.Single(Function(f) f.FileName = "bad.txt").Hash = nsFileInfo.getFileHash(Path.Combine(Root, "app", "bin", "bad.txt"))
        Dim refused As New List(Of String)
        AddHandler updater.FileIntegrityCheckFailed, Sub(message) refused.Add(message)

        updater.RetrieveUpdates(files)

        Assert.Equal("good", File.ReadAllText(Path.Combine(Root, "app", "bin", "good.txt")))
        Assert.Equal("installed", File.ReadAllText(Path.Combine(Root, "app", "bin", "bad.txt")))
        Assert.Single(refused)
    End Sub

    <Fact>
    Public Sub RequireNewInstaller_FollowsTheServersInstallerVersion()
        File.WriteAllText(Path.Combine(Root, "server", "installer-version.txt"), "5")
        Assert.True(NewUpdater().RequireNewInstaller(4))
        Assert.False(NewUpdater().RequireNewInstaller(5))
    End Sub

    <Fact>
    Public Sub LabUpdate_FillsAnEmptyLabDatabase()
        Dim schema = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Database", "NetSimData.sql"))
        Dim serverDb = MakeDatabase(Path.Combine(Root, "server", "labs.sdf"), schema)
        Dim productId = Guid.NewGuid()
        Execute(serverDb, "insert into Products (ID, Sku, ModifiedUtc) values (@p0, 'CIS-NS-DEMO', 7)", productId.ToString())
        Execute(serverDb, "insert into LabPacks (ID, ProductID, Name, Ordinal, ModifiedUtc) values (@p0, @p1, 'Pack', 1, 7)", Guid.NewGuid().ToString(), productId.ToString())
        Dim clientDb = MakeDatabase(Path.Combine(Root, "app", "NetsimData.sdf"), schema)

        Dim labs As New nsLabUpdater(clientDb)
        Dim updates = labs.CreateUpdateList()
        labs.DownloadUpdates(updates)

        Assert.Equal(2L, labs.UpdateListCount)
        Assert.Equal("CIS-NS-DEMO", Execute(clientDb, "select Sku from Products"))
        Assert.Equal("Pack", Execute(clientDb, "select Name from LabPacks"))
        Assert.Equal(0L, New nsLabUpdater(clientDb).CreateUpdateList().Sum(Function(t) CLng(t.Count)))
    End Sub

    <Fact>
    Public Sub CommandSetUpdate_IsRefusedByTheLicenceCheck()
        GC.KeepAlive(New LicenseServerFixture())
        Dim commandSets As New nsCommandSetUpdater With {
            .ActivationCredentials = New nsActivationCredentials With {.Username = "student@example.org", .Password = "pw"},
            .PathToCommandSet = Path.Combine(Root, "app", "mscon43.dll")}

        Assert.True(commandSets.IsNewCommandSetAvailable(commandSets.PathToCommandSet, "CIS-NS-DEMO"))
        Assert.NotEqual(nsCommandSetUpdater.IsAuthorizedReturnCodesEnum.SUCCESS, commandSets.IsAuthorizedForContent)
        Assert.False(commandSets.DownloadCommandSet("student@example.org", "pw", "CIS-NS-DEMO", commandSets.PathToCommandSet))
        Assert.False(File.Exists(commandSets.PathToCommandSet))
    End Sub

    Private Shared Function MakeDatabase(file As String, schema As String) As String
        IO.File.WriteAllBytes(file, New Byte() {})
        Dim connection = "Data Source=" & file
        Execute(connection, schema)
        Return connection
    End Function

    Private Shared Function Execute(connection As String, sql As String, ParamArray values() As Object) As Object
        Using conn As New SqlCeConnection(connection)
            conn.Open()
            Dim cmd As New SqlCeCommand(sql, conn)
            For i = 0 To values.Length - 1
                cmd.Parameters.Add(New SqlCeParameter("@p" & i, values(i)))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

End Class
