' Base for view models that can ask their window to close. CloseCommand runs OnRequestClose, which
' sets HasRequestedClose and raises RequestClose.
Imports System.Windows.Input

Namespace ViewModel

    Public MustInherit Class WorkspaceViewModel
        Inherits ViewModelBase

        Private mCloseCommand As Common.CommandBase

        Public ReadOnly Property CloseCommand As ICommand

            Get

                ' Created on first read and then reused, so every binding gets the same command.
                If mCloseCommand Is Nothing Then
                    mCloseCommand = New Common.CommandBase(Sub(sender As Object) OnRequestClose(sender))

                End If

                Return mCloseCommand

            End Get

        End Property
        Public Event RequestClose As EventHandler

        Private _HasRequestedClose As Boolean
        Public Property HasRequestedClose() As Boolean
            Get
                Return _HasRequestedClose
            End Get
            Set(ByVal value As Boolean)
                _HasRequestedClose = value
            End Set
        End Property

        Private Sub OnRequestClose(ByVal sender As Object)
            If RequestCloseEvent IsNot Nothing Then
                ' Set before raising, so a window Closing handler that checks this flag will not
                ' run the close command a second time.
                HasRequestedClose = True
                RaiseEvent RequestClose(Me, EventArgs.Empty)
            End If
        End Sub

    End Class

End Namespace
