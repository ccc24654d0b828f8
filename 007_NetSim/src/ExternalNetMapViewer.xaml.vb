' Hosts a network map in its own window and shows one topology, loaded from either a file path or
' a byte array, with the map's tab strip given the HiddenTabControl style. The map's device
' configuration requests are passed on to outside listeners by raising ConfigureDevice.
Imports System.Windows.Controls.Primitives
Imports Selnero
Imports NetSim.Data
Imports System.Windows.Markup
Imports log4net


Partial Public Class ExternalNetMapViewer

    Public Event ConfigureDevice(ByVal deviceID As Integer)

    Private Sub NetMap_ConfigureDevice(ByVal deviceID As Integer)
        RaiseEvent ConfigureDevice(deviceID)
    End Sub

    Public Shadows Sub Show(ByVal pFileName As String)
        Me.InitializeComponent()
        ' InitializeComponent has to run before this line, because NetMap only exists once the
        ' XAML has been loaded.
        Me.NetMap.TopologyTabControl.Style = CType(Windows.Application.Current.Resources("HiddenTabControl"), Style)
        MyBase.Show()
        NetMap.LoadTopology(pFileName, True)
        NetMap.CloseTab(0)
    End Sub

    Public Shadows Sub Show(ByVal pData As Byte())
        Me.InitializeComponent()
        Me.NetMap.TopologyTabControl.Style = CType(Windows.Application.Current.Resources("HiddenTabControl"), Style)
        MyBase.Show()
        NetMap.LoadTopology(pData, True, Nothing)
        NetMap.CloseTab(0)
    End Sub

End Class
