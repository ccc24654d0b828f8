' Base for view models that can be closed. The CloseCommand property builds its command on first
' access, and the command calls OnRequestClose, which raises RequestClose. Subclasses such as
' TipWindowViewModel override OnRequestClose and call the base first, so the event still fires
' before their own cleanup.
Imports System.ComponentModel
Imports System.Windows.Input


Namespace ViewModel
Public MustInherit Class WorkspaceViewModel
    Inherits ViewModelBase


#Region "Properties"
    Private mCloseCommand As CommandBase ' Me.CloseCommand
    Public ReadOnly Property CloseCommand() As System.Windows.Input.ICommand
        Get
            ' Built once and then reused, so every caller gets the same command instance.
            If Me.mCloseCommand Is Nothing Then
                Dim lCloseAction As New Action(Of Object)(AddressOf Me.OnRequestClose)
                Me.mCloseCommand = New CommandBase(lCloseAction)
            End If
            Return Me.mCloseCommand
        End Get
    End Property
#End Region

#Region "Events"

    Public Event RequestClose As EventHandler

    Protected Overridable Sub OnRequestClose(ByVal sender As Object)
        RaiseEvent RequestClose(Me, System.EventArgs.Empty)
    End Sub

#End Region

End Class
End Namespace
