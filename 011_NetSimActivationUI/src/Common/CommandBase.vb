Imports System.Windows.Input

Namespace Common
    ''' <summary>
    ''' A Base class for implementing the <see cref="ICommand"/> interface. 
    ''' </summary>
    ''' <remarks>
    ''' For the <see cref="ICommand.CanExecuteChanged"/> Event to work, WPF requires the CommandManager.RequerySuggested event, which fires whenever it thinks that the CanExecute value needs to be re-evaluated.  Unfortunately, this event only holds a weak reference to its handlers, which means if you aren’t careful your views can remain in memory after they are removed from the UI.  To get around this problem, we use the CommandManager.RequerySuggested event directly as our own event. 
    ''' </remarks>
    Public Class CommandBase
        Implements ICommand

        ''' <summary>
        ''' Called by Execute each time the command runs. Neither this class nor its constructors
        ''' check it for Nothing.
        ''' </summary>
        Private mExecuted As Action(Of Object)
        ''' <summary>
        ''' Optional. When it is Nothing, CanExecute always returns True.
        ''' </summary>
        Private mCanExecute As Predicate(Of Object)

        ''' <summary>
        ''' Builds a command that is always enabled.
        ''' </summary>
        Public Sub New(ByVal pExecuteDelegate As Action(Of Object))
            Me.New(pExecuteDelegate, Nothing)
        End Sub

        Public Sub New(ByVal pExecuteDelegate As Action(Of Object), ByVal pCanExecute As Predicate(Of Object))
            mExecuted = pExecuteDelegate
            mCanExecute = pCanExecute
        End Sub

#Region " Methods "

        ''' <summary>
        ''' With no predicate the command is always enabled. Otherwise the predicate decides, given
        ''' the same parameter that Execute receives.
        ''' </summary>
        Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
            Return mCanExecute Is Nothing OrElse mCanExecute(parameter)
        End Function

        ''' <summary>
        ''' Occurs when changes occur that affects whether or not the command should execute.
        ''' </summary>
        Public Custom Event CanExecuteChanged As EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged
            AddHandler(value As EventHandler)
                ' Handlers go straight to CommandManager.RequerySuggested, so WPF's requery drives
                ' re-evaluation. CommandManager.InvalidateRequerySuggested forces one.
                AddHandler CommandManager.RequerySuggested, value
            End AddHandler

            RemoveHandler(value As EventHandler)
                RemoveHandler CommandManager.RequerySuggested, value
            End RemoveHandler

            RaiseEvent(sender As Object, e As System.EventArgs)
                If mCanExecute IsNot Nothing Then
                    mCanExecute(sender)
                End If
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Defines the method to be called when command is invoked.
        ''' </summary>
        ''' <param name='parameter'>Data used by the command target. If the target doesn’t need to pass data, this object can be set to null.</param>
        Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
            mExecuted(parameter)
        End Sub

#End Region

    End Class


End Namespace
