Imports Selnero.NetworkDesigner.Devices

Namespace NetworkDesigner.CommandPattern
''' <summary>
''' Concrete Command
''' </summary>
''' <remarks>Sets the Caption of an object
''' </remarks>
Public Class Command_SetCaption
    Implements Command

    ''' <summary>Holds the Device that the caption is associated with</summary>
    Private m_Device As Device
    Private m_OldCaption As String
    Private m_NewCaption As String

    Public Sub New(_Device As Device, _NewCaption As String, _OldCaption As String)
        m_Device = _Device
        m_OldCaption = _OldCaption
        m_NewCaption = _NewCaption
    End Sub

    ''' <summary>
    ''' With _Revert True, puts back the caption held before the change, otherwise the new one. The
    ''' command holds the device itself, so it changes that object.
    ''' </summary>
    Public Sub execute(Optional ByVal _Revert As Boolean = False) Implements Command.execute
        If _Revert = True Then
            m_Device.Caption = m_OldCaption
        Else
            m_Device.Caption = m_NewCaption
        End If
    End Sub
End Class
End Namespace
