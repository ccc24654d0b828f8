Imports Selnero.NetworkDesigner.TopologyManagement
Imports Selnero.NetworkDesigner.Interfaces


Namespace NetworkDesigner.CommandPattern
''' <summary>
''' Concrete Command
''' </summary>
''' <remarks>Deletes a "Link Port" connector on an interface
''' </remarks>
Public Class Command_DeleteConnectorForInterfaces
        Implements Command
    Private m_Interface1 As New DeviceInterface
    Private m_Interface2 As New DeviceInterface
    Private m_OldActiveConnectorData As New ConnectorData
    Private m_NewActiveConnectorData As New ConnectorData

    Public Sub New(_Interface1 As DeviceInterface, _
                   _Interface2 As DeviceInterface, 
                   _OldActiveConnectorData As ConnectorData, _
                   _NewActiveConnectorData As ConnectorData)
        m_Interface1 = _Interface1
        m_Interface2 = _Interface2
        m_OldActiveConnectorData = _OldActiveConnectorData
        m_NewActiveConnectorData = _NewActiveConnectorData
    End Sub

    ''' <summary>
    ''' Both directions mark the new connector data HiddenByRevisor; undo shows the old connector data again.
    ''' The data set on the two interfaces and the old data's visibility change between undo and redo.
    ''' </summary>
    Public Sub execute(Optional ByVal _Revert As Boolean = False) Implements Command.execute
        If _Revert = True Then
            m_Interface1(False) = m_OldActiveConnectorData
            m_Interface2(False) = m_OldActiveConnectorData

            m_NewActiveConnectorData.HiddenByRevisor = True
            m_OldActiveConnectorData.HiddenByRevisor = False
        Else
            m_Interface1(False) = m_NewActiveConnectorData
            m_Interface2(False) = m_NewActiveConnectorData

            m_NewActiveConnectorData.HiddenByRevisor = True
            m_OldActiveConnectorData.HiddenByRevisor = True
        End If
    End Sub
End Class
End Namespace
