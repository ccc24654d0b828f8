Imports System.Windows.Controls
Imports Microsoft.Win32

''' <summary>
''' Legacy file conversion dialog: asks for a NetSim 8 topology, its network configuration (the
''' device files lie beside it) and where to save the converted network file. ShowDialog is True
''' when the user confirmed with a topology and a save location chosen.
''' </summary>
Public Class NetSim8Importer
    Inherits Window

    Private ReadOnly mTopology As New TextBox
    Private ReadOnly mNetworkConfig As New TextBox
    Private ReadOnly mSaveTopology As New TextBox

    Public Sub New()
        Title = "Legacy File Conversion Wizard"
        SizeToContent = SizeToContent.Height
        Width = 520
        ResizeMode = ResizeMode.NoResize
        WindowStartupLocation = WindowStartupLocation.CenterOwner

        Dim lPanel As New StackPanel With {.Margin = New Thickness(10)}
        AddRow(lPanel, "NetSim 8 topology:", mTopology, "Topology (*.top)|*.top", False)
        AddRow(lPanel, "Network configuration (optional):", mNetworkConfig, "Network configuration (*.netsim;*.nwc)|*.netsim;*.nwc", False)
        AddRow(lPanel, "Save the converted network as:", mSaveTopology, "Network file (*.bsn)|*.bsn", True)

        Dim lButtons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right, .Margin = New Thickness(0, 10, 0, 0)}
        Dim lOk As New Button With {.Content = "Convert", .Width = 80, .IsDefault = True, .Margin = New Thickness(0, 0, 6, 0)}
        Dim lCancel As New Button With {.Content = "Cancel", .Width = 80, .IsCancel = True}
        AddHandler lOk.Click, Sub()
                                  If TopologyLocation <> "" AndAlso SaveTopologyLocation <> "" Then DialogResult = True
                              End Sub
        lButtons.Children.Add(lOk)
        lButtons.Children.Add(lCancel)
        lPanel.Children.Add(lButtons)
        Content = lPanel
    End Sub

    Public ReadOnly Property TopologyLocation As String
        Get
            Return mTopology.Text.Trim()
        End Get
    End Property

    Public ReadOnly Property NetworkConfigLocation As String
        Get
            Return mNetworkConfig.Text.Trim()
        End Get
    End Property

    Public ReadOnly Property SaveTopologyLocation As String
        Get
            Return mSaveTopology.Text.Trim()
        End Get
    End Property

    Private Sub AddRow(ByVal pPanel As StackPanel, ByVal pLabel As String, ByVal pBox As TextBox, ByVal pFilter As String, ByVal pIsSave As Boolean)
        pPanel.Children.Add(New Label With {.Content = pLabel, .Padding = New Thickness(0, 6, 0, 2)})
        Dim lRow As New DockPanel
        Dim lBrowse As New Button With {.Content = "Browse...", .Width = 80, .Margin = New Thickness(6, 0, 0, 0)}
        DockPanel.SetDock(lBrowse, Dock.Right)
        AddHandler lBrowse.Click, Sub()
                                      Dim lDialog As FileDialog = If(pIsSave, CType(New SaveFileDialog, FileDialog), New OpenFileDialog)
                                      lDialog.Filter = pFilter
                                      lDialog.InitialDirectory = Common.MyUserSettings().LabFilePath
                                      If lDialog.ShowDialog(Me) = True Then pBox.Text = lDialog.FileName
                                  End Sub
        lRow.Children.Add(lBrowse)
        lRow.Children.Add(pBox)
        pPanel.Children.Add(lRow)
    End Sub

End Class
