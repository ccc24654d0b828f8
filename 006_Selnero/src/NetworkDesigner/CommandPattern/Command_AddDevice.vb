Imports System.Windows
Imports Selnero.NetworkDesigner.Devices

Namespace NetworkDesigner.CommandPattern
''' <summary>
''' Concrete Command
''' </summary>
''' <remarks>Adds a device either explicitly through the UI or after a selection on the "OptionMenu"
''' </remarks>
Public Class Command_AddDevice
    Implements Command

    Private m_Device As New Device

    Public Sub New(_Device As Device)
        m_Device = _Device
    End Sub

    ''' <summary>
    ''' Adding only changes visibility, so reverting hides the device rather than removing it, and
    ''' redo shows the same object again.
    ''' </summary>
    Public Sub execute(Optional ByVal _Revert As Boolean = False) Implements Command.execute
        If _Revert = True Then
            m_Device.Visibility = Visibility.Hidden
        Else
            m_Device.Visibility = Visibility.Visible
        End If
    End Sub
End Class
End Namespace
