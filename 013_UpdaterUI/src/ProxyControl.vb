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
    ''' Flips ReadOnly instead of setting it. The boxes match the Edit check only because they start
    ''' read-only with Edit unchecked.
    ''' </summary>
    Private Sub ChangeControlEditValue()
        TextBox1.ReadOnly = Not TextBox1.ReadOnly
        TextBox2.ReadOnly = Not TextBox2.ReadOnly
        TextBox3.ReadOnly = Not TextBox3.ReadOnly
        TextBox4.ReadOnly = Not TextBox4.ReadOnly
    End Sub

    ''' <summary>
    ''' Enabled follows the manual choice, and ReadOnly follows Edit.
    ''' </summary>
    Private Sub radManualProxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radManualProxy.CheckedChanged
        TextBox1.Enabled = radManualProxy.Checked
        TextBox2.Enabled = radManualProxy.Checked
        TextBox3.Enabled = radManualProxy.Checked
        TextBox4.Enabled = radManualProxy.Checked
        chkEditProxy.Enabled = radManualProxy.Checked
    End Sub

End Class
