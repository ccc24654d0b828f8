' Undoable command that sets an interface's DCE flag, keeping the value found at construction as
' the undo state.
Imports System.Windows
Imports Selnero.NetworkDesigner.Interfaces


Namespace NetworkDesigner.CommandPattern
''' <summary>
''' Concrete Command
''' </summary>
''' <remarks>Sets the DCE property of an interface
''' </remarks>
Public Class Command_SetInterfaceDCEState
    Implements Command

    Private m_Interface As New SerialInterface
    Private m_OldSetting As Boolean
    Private m_NewSetting As Boolean
    Private m_FirstRun As Boolean = True

    Public Sub New(_Interface As SerialInterface, 
                   _NewSetting As Boolean, 
                   Optional ByVal _FirstRun As Boolean = False)
        m_Interface = _Interface
        ' This value is read before the constructor writes the new one, so it holds the prior
        ' state. The constructor applies the change itself, so building the command already
        ' changes the interface.
        m_OldSetting = m_Interface.DCE

        m_NewSetting = _NewSetting
        m_FirstRun = _FirstRun
        m_Interface.DCE = _NewSetting
    End Sub

    Public Sub execute(Optional ByVal _Revert As Boolean = False) Implements Command.execute
        If _Revert = True Then
            m_Interface.DCE = m_OldSetting
        Else
            m_Interface.DCE = m_NewSetting
        End If

        ' A message box reports the change unless the command was built with _FirstRun True.
        If Not m_FirstRun Then
            MessageBox.Show("DCE value changed for interface " & m_Interface.Caption & " on " & m_Interface.ParentDevice.Caption)
        End If

    End Sub
End Class
End Namespace
