' Undoable command that changes four ISDN settings of a BRI interface together: dialer string,
' both SPIDs and switch type. It saves the current values as the undo state and then applies the
' new ones in the constructor, so building the command already changes the interface. execute then
' writes either the full new set or the full old set, and unless the command was built with
' _FirstRun True it tells the user by message box.
Imports System.Windows
Imports Selnero.NetworkDesigner.Interfaces

Namespace NetworkDesigner.CommandPattern
''' <summary>
''' Concrete Command
''' </summary>
''' <remarks>Change ISDN settings (SPID 1-2, Dialer String and switch type) of an interface
''' </remarks>
Public Class Command_SetInterfaceISDNSettings
    Implements Command

    Private m_Interface As New BriInterface
    Private m_FirstRun As Boolean = True
    Private m_OldDialerString As String
    Private m_OldSPID1 As String
    Private m_OldSPID2 As String
    Private m_OldIsdnSwitchType As String

    Private m_NewDialerString As String
    Private m_NewSPID1 As String
    Private m_NewSPID2 As String
    Private m_NewIsdnSwitchType As String

    Public Sub New(_Interface As BriInterface, _
                   _NewDialerString As String,
                   _NewSPID1 As String, _
                   _NewSPID2 As String, _
                   _NewISDNSwitchType As String,
                   Optional ByVal _FirstRun As Boolean = False)
        m_Interface = _Interface
        m_FirstRun = _FirstRun

        ' These values are saved before the With block below overwrites the same properties; in
        ' the other order, undo would restore the new values.
        m_OldDialerString = m_Interface.DialerString
        m_OldSPID1 = m_Interface.SpidOne
        m_OldSPID2 = m_Interface.SpidTwo
        m_OldIsdnSwitchType = m_Interface.IsdnSwitchType

        m_NewDialerString = _NewDialerString
        m_NewSPID1 = _NewSPID1
        m_NewSPID2 = _NewSPID2
        m_NewIsdnSwitchType = _NewISDNSwitchType

        With m_Interface
            .DialerString = _NewDialerString
            .SpidOne = _NewSPID1
            .SpidTwo = _NewSPID2
            .IsdnSwitchType = _NewISDNSwitchType
        End With
    End Sub

    Public Sub execute(Optional ByVal _Revert As Boolean = False) Implements Command.execute
        If _Revert = True Then
            m_Interface.DialerString = m_OldDialerString
            m_Interface.SpidOne = m_OldSPID1
            m_Interface.SpidTwo = m_OldSPID2
            m_Interface.IsdnSwitchType = m_OldIsdnSwitchType
        Else
            m_Interface.DialerString = m_NewDialerString
            m_Interface.SpidOne = m_NewSPID1
            m_Interface.SpidTwo = m_NewSPID2
            m_Interface.IsdnSwitchType = m_NewIsdnSwitchType
        End If

        ' _FirstRun defaults to False, so only callers that pass True suppress this message.
        If Not m_FirstRun Then
            MessageBox.Show("ISDN settings have changed for interface " & m_Interface.Caption & " on " & m_Interface.ParentDevice.Caption)
        End If
    End Sub
End Class
End Namespace
