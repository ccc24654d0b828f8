''' <summary>
''' Each click of btnProxy toggles ProxyControl1, hiding it when visible and showing it otherwise.
''' </summary>
Public Class frmTestControls


    Private Sub btnProxy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProxy.Click
        If (ProxyControl1.Visible) Then
            Me.ProxyControl1.Hide()
        Else
            Me.ProxyControl1.Show()
        End If

    End Sub
End Class
