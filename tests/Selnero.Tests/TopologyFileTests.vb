Imports System.IO
Imports System.Text
Imports Selnero.NetworkDesigner.TopologyManagement

Public Class TopologyFileTests

    Private Shared ReadOnly Sample As String() = {
        "[General]", "NumberOfRouters=1", "NumberOfConnectors=1", "",
        "[Router1]", "Hostname=Router1", "Devicename = Core Router", "xpos = 120", "Serial=0/2,1/2",
        " comment line", "",
        "[Connector1]", "connectortype=ISDN", "dev1Dial1=dial=5551"}

    <Fact>
    Public Sub ReadTopologyFromDisk_FindsValuesBySectionAndAttribute()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "selnero-test.top")
        File.WriteAllLines(path, Sample)
        Dim mgr As New TopologyFileMgr
        mgr.ReadTopologyFromDisk(path)
        File.Delete(path)
        Assert.Equal("selnero-test.top", mgr.FileName)
        Assert.Equal("1", mgr.GetAValueFromTheTopology("General", "NumberOfRouters"))
        Assert.Equal("0/2,1/2", mgr.GetAValueFromTheTopology("Router1", "Serial"))
        ' Names match in any case; spaces are removed from names and values.
        Assert.Equal("120", mgr.GetAValueFromTheTopology("ROUTER1", "XPOS"))
        Assert.Equal("CoreRouter", mgr.GetAValueFromTheTopology("router1", "devicename"))
        ' Only the first "=" divides name and value.
        Assert.Equal("dial=5551", mgr.GetAValueFromTheTopology("Connector1", "dev1Dial1"))
    End Sub

    <Fact>
    Public Sub GetAValueFromTheTopology_MissingSectionOrAttributeGivesMinusOne()
        Dim mgr As New TopologyFileMgr
        mgr.ReadTopologyFromList(New List(Of String)(Sample))
        Assert.Equal("-1", mgr.GetAValueFromTheTopology("Switch1", "Hostname"))
        Assert.Equal("-1", mgr.GetAValueFromTheTopology("Router1", "DCE"))
        ' A line starting with a space is skipped, not read as an attribute.
        Assert.Equal("-1", mgr.GetAValueFromTheTopology("Router1", "comment line"))
    End Sub

    <Fact>
    Public Sub ReadTopologyFromByte_ReplacesThePreviousTopology()
        Dim mgr As New TopologyFileMgr
        mgr.ReadTopologyFromList(New List(Of String)(Sample))
        ' A lab's topology in memory, with CR-only line ends.
        mgr.ReadTopologyFromByte(Encoding.ASCII.GetBytes("[General]" & vbCr & "NumberOfRouters=3"))
        Assert.Equal("3", mgr.GetAValueFromTheTopology("General", "NumberOfRouters"))
        Assert.Equal("-1", mgr.GetAValueFromTheTopology("Router1", "Hostname"))
    End Sub

    <Fact>
    Public Sub ReadTopology_ValueWithClosingBracketStaysInItsSection()
        Dim mgr As New TopologyFileMgr
        mgr.ReadTopologyFromList(New List(Of String) From {"[Router1]", "Devicename=Core]1", "xpos=120"})
        Assert.Equal("Core]1", mgr.GetAValueFromTheTopology("Router1", "Devicename"))
        Assert.Equal("120", mgr.GetAValueFromTheTopology("Router1", "xpos"))
    End Sub

    <Fact>
    Public Sub ReadTopologyFromByte_ReadsUtf8Text()
        Dim caption As String = "Z" & ChrW(&HFC) & "rich"
        Dim mgr As New TopologyFileMgr
        mgr.ReadTopologyFromByte(Encoding.UTF8.GetBytes("[Router1]" & vbCrLf & "Devicename=" & caption))
        Assert.Equal(caption, mgr.GetAValueFromTheTopology("Router1", "Devicename"))
    End Sub

End Class
