Imports System.Windows.Input

Namespace NetSim.AutomatedRegressionTester.Common
''' <summary>
''' Class that allows delegates to be routed to WPF commands handlers.
''' </summary>
Public Class CommandBase
    Implements ICommand

#Region "Member Variables"

    ''' <summary>
    ''' Delegate to execute
    ''' </summary>
    Private mExecuted As Action(Of Object)

    ''' <summary>
    ''' Predicate to check whether to execute.
    ''' </summary>
    Private mCanExecute As Predicate(Of Object)

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="pExecuteDelegate">The handling to execute.</param>
    Public Sub New(ByVal pExecuteDelegate As Action(Of Object))
        ' With no predicate, CanExecute always returns True.
        Me.New(pExecuteDelegate, Nothing)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="pExecuteDelegate">The handling to execute.</param>
    ''' <param name="pCanExecute">Handling that checks whether to enable the command</param>
    Public Sub New(ByVal pExecuteDelegate As Action(Of Object), ByVal pCanExecute As Predicate(Of Object))
        mExecuted = pExecuteDelegate
        mCanExecute = pCanExecute
    End Sub

#End Region

#Region "ICommand"

    ''' <summary>
    ''' Enable commands as a result of commands getting requeried.
    ''' </summary>
    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(ByVal value As EventHandler)
            ' Handlers are attached to CommandManager.RequerySuggested, so WPF re-queries
            ' CanExecute when it detects input or focus changes. CommandManager keeps only weak
            ' references to these handlers, so a subscriber must hold its own reference to a
            ' handler it wants to keep.
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(ByVal value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
            If mCanExecute IsNot Nothing Then
                mCanExecute(sender)
            End If
        End RaiseEvent
    End Event

    ''' <summary>
    ''' Check whether we can execute the command
    ''' </summary>
    ''' <param name="parameter">The command parameter.</param>
    ''' <returns>True if the command can execute.</returns>
    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements ICommand.CanExecute
        ' No predicate means the command is always enabled.
        If mCanExecute Is Nothing Then
            Return True
        Else
            Return mCanExecute(parameter)
        End If
    End Function

    ''' <summary>
    ''' Execute the Pascal case of the ICommand.Execute
    ''' </summary>
    ''' <param name="parameter">The command parameter.</param>
    Public Sub Execute(ByVal parameter As Object) Implements ICommand.Execute
        ' The delegate is called without a check, so a Nothing delegate passed to the constructor
        ' only fails here.
        mExecuted(parameter)
    End Sub

#End Region

End Class
End Namespace
