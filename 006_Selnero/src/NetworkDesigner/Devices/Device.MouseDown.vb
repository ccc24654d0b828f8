Imports System.Windows
Imports System.Windows.Input
Imports Selnero.NetworkDesigner.Miscellaneous

Namespace NetworkDesigner.Devices
    Partial Public Class Device

        ''' <summary>
        ''' Selects the device and stores where a drag starts (Device_MouseUp records the move from
        ''' there). The shared connection dialogs are bound to the device clicked last, since its
        ''' context menu only shows them. On an editable topology a left press captures the mouse,
        ''' and the topology moves the device until the button is released.
        ''' </summary>
        Private Sub Device_MouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
            m_MouseDownCoordinates = New Point(XPos, YPos)
            IsSelected = True
            If ParentTopology.IsReadOnly Or DeviceType = DeviceTypes.Cloud.ToString Then
                Exit Sub
            End If
            GlobalVariables.NewConnectionsDialog.GenerateSelections(Me)
            GlobalVariables.ExistingConnectionsDialog.LoadExistingConnections(Me)
            If e.ChangedButton = MouseButton.Left Then
                Me.CaptureMouse()
            End If
        End Sub

    End Class
End Namespace
