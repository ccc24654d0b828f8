' Undoable command that shows a link between two devices, or hides it again on revert. The link is
' the SerialLink passed in or, when none is given, a path found in the first device's topology
' under the name "path" plus the ID. Hiding adds the ID to the topology's HiddenLinks, and showing
' removes it.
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
''' Adds a link (Serial, BRI, DSL etc.)
''' </remarks>
Public Class Command_AddLink
    Implements Command

    Private m_Device1 As Device
    Private m_Device2 As Device
    Private m_ParentTopology As Topology
    Private m_ID As Integer
    ''' <summary>may be null</summary>
    Private m_SerialLink As SerialLink

    Public Sub New(_Device1 As Device, _Device2 As Device, _
                   Optional ByVal _ID As Integer = -1, _
                   Optional ByVal _SerialLink As SerialLink = Nothing)
        m_Device1 = _Device1
        m_Device2 = _Device2
        m_SerialLink = _SerialLink
        m_ParentTopology = _Device1.ParentTopology
        ' An ID of -1 means the ID is read from _SerialLink, so a caller must pass one of the two;
        ' for example, ID 7 with no link resolves "path7".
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
            l_Link.Visibility = Visibility.Hidden
            m_ParentTopology.HiddenLinks.Add(m_ID)
        Else
            l_Link.Visibility = Visibility.Visible
            m_ParentTopology.HiddenLinks.Remove(m_ID)
        End If
        ' Device_Moved runs only when the first device has a rendered height above zero.
        If m_Device1.ActualHeight > 0 Then
            m_Device1.Device_Moved()
        End If
    End Sub
End Class
End Namespace
