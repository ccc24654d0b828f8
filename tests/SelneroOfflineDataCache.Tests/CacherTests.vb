Imports System.IO
Imports Lrs
Imports Newtonsoft.Json.Linq
Imports Selnero.OfflineDataCache
Imports Selnero.OfflineDataCache.TinCan

''' <summary>A usage record as the program's statement classes build it.</summary>
Public Class Visit
    Implements ITinCanable

    Public Property Email As String
    Public Property Page As String

    Public Function ToTinCanStatement() As Global.TinCan.Statement Implements ITinCanable.ToTinCanStatement
        Return New Global.TinCan.Statement With {
            .actor = New Global.TinCan.Agent With {.name = Email, .mbox = "mailto:" & Email},
            .verb = New Global.TinCan.Verb With {.id = New Uri("http://adlnet.gov/expapi/verbs/experienced"), .display = New Global.TinCan.LanguageMap From {{"en-US", "experienced"}}},
            .target = New Global.TinCan.Activity With {.id = New Uri("http://selnero.example/page/" & Page)},
            .timestamp = DateTime.UtcNow}
    End Function
End Class

Public Class CacherTests
    Implements IDisposable

    Private ReadOnly _Dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
    Private ReadOnly _CacheFile As String
    Private ReadOnly _StoreFile As String
    Private ReadOnly _Port As Integer
    Private ReadOnly _Store As StatementStore

    Public Sub New()
        Directory.CreateDirectory(_Dir)
        _CacheFile = Path.Combine(_Dir, "data")
        _StoreFile = Path.Combine(_Dir, "lrs.json")
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        _Port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        _Store = New StatementStore($"http://127.0.0.1:{_Port}/xapi/", _StoreFile, "learner", "secret")
        _Store.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Store.Stop()
        Directory.Delete(_Dir, True)
    End Sub

    Private Function NewCacher(Optional password As String = "secret") As DataCacher(Of Visit)
        Return New DataCacher(Of Visit)(_CacheFile) With {.EndPoint = $"http://127.0.0.1:{_Port}/xapi/", .Username = "learner", .Password = password}
    End Function

    Private Function StoredStatements() As JArray
        Return If(File.Exists(_StoreFile), JArray.Parse(File.ReadAllText(_StoreFile)), New JArray)
    End Function

    <Fact>
    Public Sub StatementsAreWrittenOfflineReadBackUploadedAndErased()
        Dim first = NewCacher()
        first.Store(New Visit With {.Email = "a@b.example", .Page = "lab1"})
        first.Store(New Visit With {.Email = "a@b.example", .Page = "lab2"})
        Assert.True(File.Exists(_CacheFile))

        Dim second = NewCacher()
        Assert.Equal({"lab1", "lab2"}, second.GetCachedData().Select(Function(v) v.Page))
        Dim completed As UploadOfflineDataEventArgs = Nothing
        AddHandler second.DataUploadCompleted, Sub(s, e) completed = e
        second.Upload()

        Assert.True(completed.Result)
        Assert.Empty(second.GetCachedData())
        Assert.False(File.Exists(_CacheFile))
        Dim stored = StoredStatements()
        Assert.Equal({"http://selnero.example/page/lab1", "http://selnero.example/page/lab2"}, stored.Select(Function(s) CStr(s("object")("id"))))
        Assert.Equal("mailto:a@b.example", CStr(stored(0)("actor")("mbox")))
    End Sub

    <Theory>
    <InlineData("refused")>
    <InlineData("disabled")>
    Public Sub FailedOrDisabledUploadKeepsStatements(reason As String)
        Dim cacher = If(reason = "refused", NewCacher("wrong"), NewCacher())
        If reason = "disabled" Then cacher.AutoUpload = EnabledState.Disabled
        cacher.Store(New Visit With {.Email = "a@b.example", .Page = "lab1"})

        cacher.Upload()

        Assert.Single(cacher.GetCachedData())
        Assert.Single(NewCacher().GetCachedData())
        Assert.Empty(StoredStatements())
    End Sub

    <Fact>
    Public Sub AutoWriteOffLeavesNoFile()
        Dim cacher = NewCacher()
        cacher.AutoWriteData = EnabledState.Disabled
        cacher.Store(New Visit With {.Email = "a@b.example", .Page = "lab1"})

        Assert.Single(cacher.GetCachedData())
        Assert.False(File.Exists(_CacheFile))
    End Sub

    <Theory>
    <InlineData(1, 0)>
    <InlineData(0, 1)>
    Public Sub DataCacherV2KeepsStatementsUnlessTheUploaderCountsThem(reported As Integer, left As Integer)
        Dim sent As New List(Of String)
        Dim cacher As New DataCacherV2(Of Visit)(_CacheFile) With {.UploadStatementsFunc = Function(statements)
                                                                                                 sent.AddRange(statements)
                                                                                                 Return reported
                                                                                             End Function}
        cacher.Store(New Visit With {.Email = "a@b.example", .Page = "lab1"})

        cacher.Upload()

        Assert.Equal("http://adlnet.gov/expapi/verbs/experienced", CStr(JObject.Parse(sent.Single())("verb")("id")))
        Assert.Equal(left, cacher.GetCachedData().Count())
        Assert.Equal(left = 1, File.Exists(_CacheFile))
    End Sub

End Class
