' Undoable command that places a device's top-left drawing point. execute applies the new point
' and revert applies the old one, both through the shared Device.SetCoordinates.
Imports System.Windows
Imports Selnero.NetworkDesigner.Devices

Namespace NetworkDesigner.CommandPattern
''' <summary>
''' Concrete Command
''' </summary>
''' <remarks>Sets the Top-Left point where the Device is drawn
''' </remarks>
Public Class Command_SetCoordinates
    Implements Command

    Private m_Device As New Device
    Private m_OldCoordinates As New Point
    Private m_NewCoordinates As New Point

    Public Sub New(_Device As Device, _
                   _OldCoordinates As Point, _
                   _NewCoordinates As Point)
        m_Device = _Device
        m_OldCoordinates = _OldCoordinates
        m_NewCoordinates = _NewCoordinates
    End Sub

    Public Sub execute(Optional ByVal _Revert As Boolean = False) Implements Command.execute
        If _Revert = True Then
            Device.SetCoordinates(m_Device, m_OldCoordinates)
        Else
            Device.SetCoordinates(m_Device, m_NewCoordinates)
        End If
        ' Move runs in both directions, so the device is redrawn at whichever point was just
        ' applied.
        m_Device.Move()
    End Sub
End Class
End Namespace
