' Hosts the activation wizard. The wizard processor owns the current screen and all navigation.
' The Next and Back commands delegate to it and then announce CurrentScreen so the view swaps its
' content. When the processor raises ActivationFinished with a successful result, the window
' records that activation finished, notes whether it was offline, and closes itself, so the caller
' can read IsFinished and IsOfflineActivation afterwards.
Imports NetSim.Activation.UI.Model
Imports NetSim.Activation.UI.Common
Imports System.Windows.Input

Namespace ViewModel
    Public Class MainWindowViewModel
        Inherits WorkspaceViewModel


#Region "Constructors"

        Public Sub New(ByVal pSystemManager As nsEngine.SystemManager, ByVal pProxyHandler As IConfigureProxyHandler)
            Me.DisplayName = "NetSim Activation Wizard"
            ' Passes False as the processor's third argument, unlike ActivateWindowViewModel,
            ' which passes True.
            mWizardProcessor = New ActivationWizardProcessor(pSystemManager, pProxyHandler, False)
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property CurrentScreen As IWizardScreen
            Get
                ' Read from the processor on every access, so CurrentScreen changes only when a
                ' navigation command announces it.
                Return mWizardProcessor.CurrentScreen
            End Get
        End Property

        ''' <summary>
        ''' WithEvents lets the ActivationFinished handler below attach to this processor.
        ''' </summary>
        Private WithEvents mWizardProcessor As ActivationWizardProcessor

        Public ReadOnly Property IsFinished() As Boolean
            Get
                Return mIsFinished
            End Get
        End Property

        Public ReadOnly Property IsOfflineActivation() As Boolean
            Get
                ' False unless a successful activation finished in offline mode.
                Return mIsOfflineActivation
            End Get
        End Property

#End Region

#Region "Commands"

        ''' <summary>
        ''' Returns a command that navigates to the next screen
        ''' </summary>
        Public ReadOnly Property NextCommand As ICommand
            Get
                If mNextCommand Is Nothing Then
                    mNextCommand = New CommandBase(AddressOf Me.ExecuteNextCommand, _
                                                    AddressOf Me.CanExecuteNextCommand)
                End If

                Return mNextCommand
            End Get
        End Property
        Private mNextCommand As ICommand

        ''' <summary>
        ''' Returns a command that navigates to the previous screen
        ''' </summary>
        Public ReadOnly Property BackCommand As ICommand
            Get
                If mBackCommand Is Nothing Then
                    mBackCommand = New CommandBase(AddressOf Me.ExecuteBackCommand, _
                                                    AddressOf Me.CanExecuteBackCommand)
                End If

                Return mBackCommand
            End Get
        End Property
        Private mBackCommand As ICommand

#End Region

#Region "Command Methods"

        Private Sub ExecuteNextCommand(ByVal parameters As Object)
            ' The notification is raised after every call, so the view re-reads CurrentScreen
            ' whether or not the processor moved.
            mWizardProcessor.ExecuteNext()
            NotifyPropertyChanged("CurrentScreen")
        End Sub

        Private Function CanExecuteNextCommand(ByVal parameters As Object) As Boolean
            ' Enablement comes entirely from the processor, which holds the current screen.
            Return mWizardProcessor.CanExecuteNext()
        End Function

        Private Sub ExecuteBackCommand(ByVal parameters As Object)
            mWizardProcessor.ExecutePrevious()
            NotifyPropertyChanged("CurrentScreen")
        End Sub

        Private Function CanExecuteBackCommand(ByVal parameters As Object) As Boolean
            Return mWizardProcessor.CanExecutePrevious()
        End Function

#End Region


#Region "Methods"

        Private Sub WizardProcessor_ActivationFinished(sender As Object, e As ActivationFinishedEventArgs) Handles mWizardProcessor.ActivationFinished
            ' Unsuccessful finishes are ignored, leaving the window open and IsFinished False.
            If e.IsActivated Then
                If e.ActivationMode = Model.ActivationMode.Offline Then
                    'we are ok to go
                    mIsOfflineActivation = True
                End If
                mIsFinished = True
                mIsActivating = False

                ' Both flags are set before closing, so code that runs after the close sees their
                ' final values.
                CloseCommand.Execute(Nothing)
            End If
        End Sub

#End Region

#Region "Fields"

        Private mCurrentScreen As IWizardScreen
        Private mIsFinished As Boolean
        Private mIsOfflineActivation As Boolean
        Private mIsActivating As Boolean

#End Region

    End Class
End Namespace
