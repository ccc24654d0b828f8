' Undoable command that hides a link, the inverse of adding one. execute hides it and adds its ID
' to the topology's HiddenLinks, and revert shows it and removes the ID. The link is the
' SerialLink given or, failing that, the topology path named "path" plus the ID. One sample device
' is enough to reach that topology and to refresh drawing.
Imports System.Windows
Imports System.Windows.Shapes
Imports Selnero.NetworkDesigner.TopologyManagement
Imports Selnero.NetworkDesigner.Devices
Imports Selnero.NetworkDesigner.Connectors

Namespace NetworkDesigner.CommandPattern
''' <summary>
''' Concrete Command
''' </summary>
''' <remarks>
''' Deletes a link (Serial, BRI, DSL etc.)
''' </remarks>
Public Class Command_DeleteLink
    Implements Command

    Private m_ParentTopology As New Topology
    Private m_SampleDevice As New Device
    Private m_ID As Integer
    Private m_SerialLink As New SerialLink

    Public Sub New(_SampleDevice As Device, _
                   Optional ByVal _ID As Integer = -1,
                   Optional ByVal _SerialLink As SerialLink = Nothing)
        m_SerialLink = _SerialLink
        m_ParentTopology = _SampleDevice.ParentTopology
        m_SampleDevice = _SampleDevice
        ' With _ID left at -1 the ID comes from _SerialLink, so a caller must pass one of them.
        If _ID = -1 Then
            m_ID = _SerialLink.ID
        Else
            m_ID = _ID
        End If
    End Sub
    Private Function GetLink() As UIElement
        If m_SerialLink Is Nothing Then
            Return m_ParentTopology.GetThisPath("path" & m_ID)
        Else
            Return m_SerialLink
        End If


    End Function

    Public Sub execute(Optional ByVal _Revert As Boolean = False) Implements Command.execute
        Dim l_Link As UIElement = GetLink()
        If _Revert = True Then
            l_Link.Visibility = Visibility.Visible
            m_ParentTopology.HiddenLinks.Remove(m_ID)
        Else
            l_Link.Visibility = Visibility.Hidden
            m_ParentTopology.HiddenLinks.Add(m_ID)
        End If
        If m_SampleDevice.ActualHeight > 0 Then
            m_SampleDevice.Device_Moved()
        End If
    End Sub
End Class
End Namespace
