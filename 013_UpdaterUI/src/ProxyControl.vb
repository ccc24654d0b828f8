''' <summary>
''' Manages a proxy settings group: selecting the manual-proxy option enables the address, username,
''' password and domain boxes and the edit checkbox, and ticking that checkbox toggles whether those
''' boxes can be typed into.
''' </summary>
Public Class ProxyControl

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub grpbxProxy_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpbxProxy.Enter

    End Sub

    Private Sub chkEditProxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEditProxy.CheckedChanged
        Call ChangeControlEditValue()
    End Sub

    ''' <summary>
    ''' Flips each box's ReadOnly rather than setting it from the checkbox, so the boxes match the
    ''' checkbox only while all four flags start in the same state.
    ''' </summary>
    Private Sub ChangeControlEditValue()
        txtHttpProxyAddress.ReadOnly = Not txtHttpProxyAddress.ReadOnly
        txtHttpProxyUsername.ReadOnly = Not txtHttpProxyUsername.ReadOnly
        txtHttpProxyPassword.ReadOnly = Not txtHttpProxyPassword.ReadOnly
        txtHttpProxyDomain.ReadOnly = Not txtHttpProxyDomain.ReadOnly
    End Sub

    Private Sub radManualProxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radManualProxy.CheckedChanged
        txtHttpProxyAddress.Enabled = radManualProxy.Checked
        txtHttpProxyUsername.Enabled = radManualProxy.Checked
        txtHttpProxyPassword.Enabled = radManualProxy.Checked
        txtHttpProxyDomain.Enabled = radManualProxy.Checked
        chkEditProxy.Enabled = radManualProxy.Checked
    End Sub

End Class
