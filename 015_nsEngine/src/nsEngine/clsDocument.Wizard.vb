Option Strict Off
Option Explicit On

Namespace nsEngine
Partial Public Class clsDocument

    ''' <summary>
    ''' The question-and-answer dialog (extended ping or traceroute, copy tftp, setup, confirm
    ''' prompts) that the console's input goes to while Router.Function names it; Nothing
    ''' otherwise.
    ''' </summary>
    Private ConfigurationWizard As ConfigurationWizardBase

    ''' <summary>
    ''' Set when a loaded network configuration asks for the setup dialog on this device.
    ''' </summary>
    Public Property DisplaySetupWizard As Boolean

    ''' <summary>
    ''' Shows what a dialog echoes or answers on the console.
    ''' </summary>
    Private Sub ConfigurationWizardOutputReceived(ByVal sender As Object, ByVal e As OutputReceivedEventArgs)
        output_text(vbCrLf & e.Output)
    End Sub

End Class
End Namespace
