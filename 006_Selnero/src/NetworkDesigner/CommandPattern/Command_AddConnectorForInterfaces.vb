' Undoable command that switches the connector data shared by two interfaces from an old
' ConnectorData to a new one. The constructor only stores references. execute applies the new
' data, and execute with _Revert True restores the old data. Each direction also flips
' HiddenByRevisor, so exactly one of the two data objects is left unhidden.
Imports Selnero.NetworkDesigner.TopologyManagement
Imports Selnero.NetworkDesigner.Interfaces

Namespace NetworkDesigner.CommandPattern
''' <summary>
''' Concrete Command
''' </summary>
''' <remarks>Adds a "Link Port" connector on an interface
''' </remarks>
Public Class Command_AddConnectorForInterfaces
    Implements Command

    Private m_Interface1 As New DeviceInterface
    Private m_Interface2 As New DeviceInterface
    Private m_OldActiveConnectorData As New ConnectorData
    Private m_NewActiveConnectorData As New ConnectorData

    Public Sub New(_Interface1 As DeviceInterface,
                   _Interface2 As DeviceInterface,
                   _OldActiveConnectorData As ConnectorData,
                   _NewActiveConnectorData As ConnectorData)
        m_Interface1 = _Interface1
        m_Interface2 = _Interface2
        m_OldActiveConnectorData = _OldActiveConnectorData
        m_NewActiveConnectorData = _NewActiveConnectorData
    End Sub

    ''' <summary>
    ''' Each direction writes the same data object to both interfaces through their default property
    ''' with argument False, so both ends hold one shared instance.
    ''' </summary>
    Public Sub execute(Optional ByVal _Revert As Boolean = False) Implements Command.execute
        If _Revert = True Then
            m_Interface1(False) = m_OldActiveConnectorData
            m_Interface2(False) = m_OldActiveConnectorData

            m_OldActiveConnectorData.HiddenByRevisor = False
            m_NewActiveConnectorData.HiddenByRevisor = True
        Else
            m_Interface1(False) = m_NewActiveConnectorData
            m_Interface2(False) = m_NewActiveConnectorData

            m_NewActiveConnectorData.HiddenByRevisor = False
            m_OldActiveConnectorData.HiddenByRevisor = True
        End If
    End Sub
End Class
End Namespace
