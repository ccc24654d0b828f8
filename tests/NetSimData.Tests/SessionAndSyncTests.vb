Imports System.IO
Imports NetSim.Data
Imports NetsimUpdaterShared

''' <summary>
''' Saved sessions (.lab files), update manifests and the client half of the lab sync.
''' </summary>
Public Class SessionAndSyncTests

    <Fact>
    Public Sub Session_WrittenAndReadBack()
        Using db As New LabDatabase
            Dim sim As New Sim(New SimFile("net.top", "[General]", FileType.Topology, 7))
            sim.SetNetworkConfigurations(New SimFile("Configuration", "nwc", FileType.LoadingNWC, 7),
                New List(Of SimFile) From {New SimFile("R1", "hostname R1", FileType.LoadingRTR, 7, 0), New SimFile("R2", "hostname R2", FileType.LoadingRTR, 7, 1)})
            sim.IsDBLab = True
            sim.DBLabID = Guid.NewGuid
            sim.LabPage = 3
            Dim labPath As String = Path.Combine(db.Folder, "session.lab")

            Assert.True(Sim.ToFile(sim, labPath))
            Dim read As Sim = Nothing
            Assert.True(Sim.FromFile(read, labPath))

            Assert.Equal("[General]", Text.Encoding.ASCII.GetString(read.Topology.Data))
            Assert.Equal(FileType.Topology, read.Topology.Type)
            Assert.Equal(FileType.LoadingNWC, read.Nwc.Type)
            Assert.Equal({"R1", "R2"}, read.Rtrs.Select(Function(r) r.Name).ToArray)
            Assert.Equal({"hostname R1", "hostname R2"}, read.Rtrs.Select(Function(r) Text.Encoding.ASCII.GetString(r.Data)).ToArray)
            Assert.Equal(sim.DBLabID, read.DBLabID)
            Assert.True(read.IsDBLab)
            Assert.Equal(3, read.LabPage)
        End Using
    End Sub

    <Fact>
    Public Sub Session_WithoutNetworkConfiguration_ReadsBackWithoutOne_AndAForeignFileFails()
        Using db As New LabDatabase
            Dim labPath As String = Path.Combine(db.Folder, "session.lab")
            Assert.True(Sim.ToFile(New Sim(New SimFile("net.top", "[General]", FileType.Topology, 7)), labPath))
            Dim read As Sim = Nothing
            Assert.True(Sim.FromFile(read, labPath))
            Assert.Null(read.Nwc)
            Assert.Empty(read.Rtrs)

            File.WriteAllText(labPath, "<Sim><Topology>")
            Assert.False(Sim.FromFile(read, labPath))
        End Using
    End Sub

    <Fact>
    Public Sub Manifest_BuiltFromFolders_ComparesWithTheFiles()
        Using db As New LabDatabase
            Dim binFolder As String = Path.Combine(db.Folder, "bin"), dataFolder As String = Path.Combine(db.Folder, "data")
            Directory.CreateDirectory(Path.Combine(binFolder, "sub"))
            Directory.CreateDirectory(dataFolder)
            File.WriteAllText(Path.Combine(binFolder, "app.dll"), "application")
            File.WriteAllText(Path.Combine(binFolder, "sub", "help.txt"), "help")
            File.WriteAllText(Path.Combine(dataFolder, "labs.sdf"), "labs")
            Dim manifest As New nsFileManifest With {.URLBase = "http://updates/", .PathToBinFolder = binFolder, .PathToCommonAppDataFolder = dataFolder,
                                                     .BinEnvironmentVariable = "%BIN%", .CommonAppDataEnvironmentVariable = "%DATA%"}
            Dim critical As New List(Of nsFileInfo) From {New nsFileInfo With {.Hash = nsFileInfo.getFileHash(Path.Combine(binFolder, "app.dll")), .UpdatePriority = nsFileInfo.updatePriorityEnum.CRITICAL}}

            Dim xml As String = manifest.CreateSerializedManifest({binFolder, dataFolder}, New List(Of nsFileInfo), critical)
            Dim files As List(Of nsFileInfo) = manifest.deserializeXmlToList(xml)

            Dim byPath = files.ToDictionary(Function(f) f.PathToFile)
            Assert.Equal({"%BIN%/app.dll", "%BIN%/sub/help.txt", "%DATA%/labs.sdf"}, byPath.Keys.OrderBy(Function(k) k).ToArray)
            Assert.Equal(nsFileInfo.getFileHash(Path.Combine(binFolder, "sub", "help.txt")), byPath("%BIN%/sub/help.txt").Hash)
            Assert.Equal("http://updates/bin/sub/help.txt", byPath("%BIN%/sub/help.txt").URL)
            Assert.Equal("http://updates/data/labs.sdf", byPath("%DATA%/labs.sdf").URL)
            files.Sort(New nsFileInfoComparer)
            Assert.Equal("app.dll", files.Last.FileName)
            Assert.Equal(nsFileInfo.updatePriorityEnum.CRITICAL, files.Last.UpdatePriority)
            Assert.Empty(manifest.deserializeXmlToList("<ArrayOfNsFileInfo><nsFileInfo>"))
        End Using
    End Sub

    Private Shared ReadOnly Tables As String() = {"LabCurriculums", "SectionLabs", "Files", "Curriculums", "Labs", "Sections", "LabPacks", "Products"}

    <Fact>
    Public Sub ClientSync_AppliesTheServerDescriptionAndRecords()
        Using db As New LabDatabase
            Dim kept As Guid = Guid.NewGuid, changed As Guid = Guid.NewGuid, removed As Guid = Guid.NewGuid, added As Guid = Guid.NewGuid
            db.Execute("INSERT INTO Products VALUES (@p0, 'KEPT', 1)", kept)
            db.Execute("INSERT INTO Products VALUES (@p0, 'OLD', 1)", changed)
            db.Execute("INSERT INTO Products VALUES (@p0, 'REMOVED', 1)", removed)
            Dim description As New List(Of List(Of nsDBDescriptor))
            Dim records As New List(Of List(Of Object))
            For Each table As String In Tables
                description.Add(New List(Of nsDBDescriptor))
                records.Add(New List(Of Object))
            Next
            description(7).AddRange({New nsDBDescriptor(kept, 1), New nsDBDescriptor(changed, 2), New nsDBDescriptor(added, 1)})
            Dim sync As New nsDBClientSync(db.ConnectionString)
            Dim errors As New List(Of String)
            AddHandler sync.ClientSyncError, Sub(m) errors.Add(m)

            Dim wanted As List(Of List(Of String)) = sync.ProcessDBDescription(description)
            Assert.Equal({added.ToString, changed.ToString}.OrderBy(Function(s) s), wanted(7).OrderBy(Function(s) s))
            records(7).Add(New Object() {changed, "NEW", 2})
            records(7).Add(New Object() {added, "ADDED", 1})
            sync.UpdateDatabase(records)

            Dim skus As New List(Of String)
            For Each id As Guid In {kept, changed, removed, added}
                skus.Add(If(db.Execute("SELECT Sku || ':' || ModifiedUtc FROM Products WHERE ID = @p0", id), "-").ToString)
            Next
            Assert.Equal({"KEPT:1", "NEW:2", "-", "ADDED:1"}, skus)
            ' A second round with nothing changed deletes nothing.
            Assert.Empty(sync.ProcessDBDescription(description)(7))
            records(7).Clear()
            sync.UpdateDatabase(records)
            Assert.Equal("NEW", db.Execute("SELECT Sku FROM Products WHERE ID = @p0", changed))
            Assert.Empty(errors)
        End Using
    End Sub

    <Fact>
    Public Sub ClientSync_AFailedInsert_KeepsTheOldRecord()
        Using db As New LabDatabase
            Dim changed As Guid = Guid.NewGuid
            db.Execute("INSERT INTO Products VALUES (@p0, 'OLD', 1)", changed)
            Dim description As New List(Of List(Of nsDBDescriptor))
            Dim records As New List(Of List(Of Object))
            For Each table As String In Tables
                description.Add(New List(Of nsDBDescriptor))
                records.Add(New List(Of Object))
            Next
            description(7).Add(New nsDBDescriptor(changed, 2))
            Dim sync As New nsDBClientSync(db.ConnectionString)
            Dim errors As New List(Of String)
            AddHandler sync.ClientSyncError, Sub(m) errors.Add(m)

            sync.ProcessDBDescription(description)
            records(7).Add(New Object() {changed, DBNull.Value, 2})
            sync.UpdateDatabase(records)

            Assert.Equal("OLD", db.Execute("SELECT Sku FROM Products WHERE ID = @p0", changed))
            Assert.NotEmpty(errors)
        End Using
    End Sub

    <Fact>
    Public Sub ClientSync_WithoutItsDatabase_ReportsTheError()
        Using db As New LabDatabase
            Dim sync As New nsDBClientSync("Data Source=" & Path.Combine(db.Folder, "missing.sdf"), {"Products"})
            Dim errors As New List(Of String)
            AddHandler sync.ClientSyncError, Sub(m) errors.Add(m)
            sync.ProcessDBDescription(New List(Of List(Of nsDBDescriptor)) From {New List(Of nsDBDescriptor) From {New nsDBDescriptor(Guid.NewGuid, 1)}})
            Assert.Single(errors)
        End Using
    End Sub

    <Fact>
    Public Sub SyncMessages_ReadBack_AndOtherTypesAreRefused()
        Dim client As New nsDBClientSync("", Tables), server As New nsDBServerSync("", Tables)
        Dim id As Guid = Guid.NewGuid
        Dim description As New List(Of List(Of nsDBDescriptor)) From {New List(Of nsDBDescriptor) From {New nsDBDescriptor(id, 5)}}
        Assert.Equal(id, client.DeserializeDbDescriptors(server.SerializeObject(description))(0)(0).ID)
        Dim records As New List(Of List(Of Object)) From {New List(Of Object) From {New Object() {id, "Lab", 3, New Byte() {1}}}}
        Assert.Equal(id, CType(client.DeserializeObjectFromBytes(server.SerializeObjectToBytes(records)), List(Of List(Of Object)))(0)(0)(0))
        Dim wanted As New List(Of List(Of String)) From {New List(Of String) From {id.ToString}}
        Assert.Equal(id.ToString, CType(server.DeserializeObject(client.SerializeObject(wanted)), List(Of List(Of String)))(0)(0))

        Assert.Null(client.DeserializeObject(client.SerializeObject(New Version(1, 2))))
        Assert.Null(server.DeserializeObject(server.SerializeObject(New Version(1, 2))))
    End Sub

End Class
