''' <summary>
''' The user name, password and activation key boxes of the start screen. They start read-only;
''' the Edit check opens them.
''' </summary>
Public Class ActivationCredentials
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents grpbxCredentials As New System.Windows.Forms.GroupBox
    Friend WithEvents chkEditCredentials As New System.Windows.Forms.CheckBox
    Friend WithEvents txtCredentialUsername As New System.Windows.Forms.TextBox
    Friend WithEvents txtCredentialPassword As New System.Windows.Forms.TextBox
    Friend WithEvents txtCredentialActivationKey As New System.Windows.Forms.TextBox

    Public Sub New()
        grpbxCredentials.Text = "Activation Credentials"
        grpbxCredentials.SetBounds(3, 3, 390, 240)
        chkEditCredentials.Text = "Edit"
        chkEditCredentials.SetBounds(10, 20, 100, 20)
        Dim top As Integer = 50
        For Each pair In {Tuple.Create("Email:", txtCredentialUsername), Tuple.Create("Password:", txtCredentialPassword), Tuple.Create("Activation key:", txtCredentialActivationKey)}
            Dim caption As New System.Windows.Forms.Label With {.Text = pair.Item1}
            caption.SetBounds(10, top + 3, 100, 20)
            pair.Item2.SetBounds(115, top, 260, 20)
            pair.Item2.ReadOnly = True
            grpbxCredentials.Controls.Add(caption)
            grpbxCredentials.Controls.Add(pair.Item2)
            top += 30
        Next
        txtCredentialPassword.UseSystemPasswordChar = True
        grpbxCredentials.Controls.Add(chkEditCredentials)
        Controls.Add(grpbxCredentials)
        Size = New System.Drawing.Size(396, 249)
    End Sub

    Private Sub chkEditCredentials_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEditCredentials.CheckedChanged
        txtCredentialUsername.ReadOnly = Not chkEditCredentials.Checked
        txtCredentialPassword.ReadOnly = Not chkEditCredentials.Checked
        txtCredentialActivationKey.ReadOnly = Not chkEditCredentials.Checked
    End Sub

End Class
