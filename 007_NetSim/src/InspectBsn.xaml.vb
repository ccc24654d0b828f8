' Shows the raw contents of a simulation's files in a tabbed window, one read-only text tab per
' file. The .top topology tab is always added. The .nwc tab and one tab per Rtrs entry appear only
' when Nwc is present. Refresh rebuilds the tabs from a new simulation.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup
Imports NetSim.Data
Imports System.Windows.Controls

Public Class InspectBsn

    Public Overloads Sub Show(ByVal pTopology As Sim)
        PopulateTabControl(pTopology)
        MyBase.Show()
    End Sub

    Private Sub PopulateTabControl(ByVal pTopology As Sim)
        AddTab(".top", pTopology.Topology)
        If pTopology.Nwc IsNot Nothing Then
            AddTab(".nwc", pTopology.Nwc)
            For Each vRtr As SimFile In pTopology.Rtrs
                AddTab(vRtr.Name, vRtr)
            Next
        End If
    End Sub

    Private Sub AddTab(ByVal pName As String, ByVal pTopologyFile As SimFile)
        Dim vTabItem As New TabItem
        Dim vTextBox As New TextBox
        vTextBox.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
        vTextBox.TextWrapping = TextWrapping.Wrap
        ' The bytes are decoded as ASCII, so any byte above 127 shows up as '?'.
        vTextBox.Text = System.Text.Encoding.ASCII.GetString(pTopologyFile.Data)
        vTabItem.Content = vTextBox
        vTabItem.Header = pName
        Me.Files.Items.Add(vTabItem)
    End Sub

    Public Sub Refresh(ByVal pTopology As Sim)
        ' PopulateTabControl only appends, so the existing tabs must be cleared first to avoid
        ' duplicates.
        Me.Files.Items.Clear()
        PopulateTabControl(pTopology)
    End Sub


End Class
