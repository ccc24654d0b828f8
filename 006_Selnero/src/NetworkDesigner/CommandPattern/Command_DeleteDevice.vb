Imports System.Windows
Imports Selnero.NetworkDesigner.Devices

Namespace NetworkDesigner.CommandPattern
''' <summary>
''' Concrete Command
''' </summary>
''' <remarks>Deletes a device either explicitly through the UI or after a selection on the "OptionMenu"
''' </remarks>
Public Class Command_DeleteDevice
    Implements Command

    Private m_Device As New Device

    Public Sub New(_Device As Device)
        m_Device = _Device
    End Sub

    ''' <summary>
    ''' Deleting only hides the device, so reverting shows the same object again without rebuilding
    ''' it.
    ''' </summary>
    Public Sub execute(Optional ByVal _Revert As Boolean = False) Implements Command.execute
        If _Revert = True Then
            m_Device.Visibility = Visibility.Visible
        Else
            m_Device.Visibility = Visibility.Hidden
        End If
    End Sub
End Class
End Namespace
