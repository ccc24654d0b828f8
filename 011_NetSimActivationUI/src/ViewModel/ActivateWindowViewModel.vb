' Runs the activate-keys window. The Activate command gathers every session key that is neither
' activated nor blank and passes that list to a BackgroundWorker, which calls ActivateProductKeys
' off the UI thread. When the worker completes, each session key is marked Activated or Failed
' from the returned results and a summary message is shown. The key-list view model is created
' lazily on the wizard processor built in the constructor. ActivationStatus moves from Activating
' to Finished, and ActivationStatusChanged is raised at each step so the host can toggle its
' buttons. mResults is written by the worker and read only in the completion handler.
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Devices
Imports System.Windows.Input
Imports Microsoft.Win32
Imports System.Windows
Imports NetSim.Activation.UI.Common
Imports NetSim.Activation.UI.Model
Imports nsEngine.Activation

Namespace ViewModel
    Public Class ActivateWindowViewModel
        Inherits WorkspaceViewModel

#Region "Constructors"

        Public Sub New(ByVal pActivationManager As nsEngine.SystemManager, pProxyHandler As NetSim.Activation.UI.Model.IConfigureProxyHandler)
            mActivationManager = pActivationManager
            ' Passes True as the third processor argument, where CredentialsWindowViewModel and
            ' MainWindowViewModel pass False.
            mWizardProcessor = New ActivationWizardProcessor(pActivationManager, pProxyHandler, True)
        End Sub

#End Region

#Region "Properites"

        ''' <summary>
        ''' Raised with Activating before the background run starts and with Finished once it
        ''' completes, so listeners can disable and re-enable the activate and add-key buttons.
        ''' </summary>
        Public Event ActivationStatusChanged As EventHandler(Of ActivationStatusChangedEventArgs)

        ''' <summary>
        ''' Declared WithEvents so the DoWork and RunWorkerCompleted handlers below attach
        ''' automatically to each new worker assigned in Activate.
        ''' </summary>
        Private WithEvents mWorker As BackgroundWorker
        ''' <summary>
        ''' Filled by DoWork on the worker thread and read by RunWorkerCompleted. If it is Nothing
        ''' at completion, the generic failure message is shown instead of per-key results.
        ''' </summary>
        Private mResults As ActivationResultArgs

        Public ReadOnly Property ActivateKeysDataContext As ActivateKeysViewModel
            Get
                ' Created on first read and then reused, so the view binding and the Activate
                ' command work on the same key list and the same wizard processor.
                If mActivateKeysDataContext Is Nothing Then
                    mActivateKeysDataContext = New ActivateKeysViewModel(mWizardProcessor)
                End If

                Return mActivateKeysDataContext
            End Get
        End Property

        Public ReadOnly Property ActivationManager As nsEngine.SystemManager
            Get
                Return mActivationManager
            End Get
        End Property

#End Region

#Region "Commands"

        Private mActivateCommand As ICommand
        Public ReadOnly Property ActivateCommand() As ICommand
            Get
                If mActivateCommand Is Nothing Then
                    ' CanActivate gates the command: it stays disabled until the key list exists,
                    ' no activation is running, and the list reports it can continue.
                    mActivateCommand = New CommandBase(AddressOf Me.Activate, AddressOf Me.CanActivate)
                End If

                Return mActivateCommand
            End Get
        End Property

#End Region

#Region "Methods"

        Private Sub Activate(ByVal parameters As Object)

            Dim vProductList As New List(Of Product)

            ' Setting Activating before the worker starts makes CanActivate return False, which
            ' blocks a second run while one is in flight.
            mActivateKeysDataContext.ActivationStatus = ActivationStatus.Activating

            'disable activate and add keys buttons
            RaiseEvent ActivationStatusChanged(Me, New ActivationStatusChangedEventArgs(ActivationStatus.Activating))

            'add all keys that haven't been activated
            For Each activationKey As ActivationKey In mActivateKeysDataContext.CurrentSessionKeys
                ' Already-activated keys are skipped, and blank ones are dropped by the next test,
                ' so a rerun resends only new or previously failed keys. For example, session keys
                ' {Activated "A", Failed "B", blank ""} yield a product list holding only "B".
                If activationKey.Status <> ActivationKey.ActivationKeyState.Activated Then
                    If (Not String.IsNullOrEmpty(activationKey.Key)) Then
                        Dim p As New Product
                        p.Key = activationKey.Key
                        vProductList.Add(p)
                    End If
                End If
            Next

            'if there are no keys that haven't been activated
            If vProductList.Count = 0 AndAlso mActivateKeysDataContext.ActivatedKeys.Count = 0 Then
                ' Shown only when nothing new was entered and no key was activated earlier. If
                ' earlier keys are already activated, an empty list still goes to the worker.
                NetSimMessageBox.Show(Application.Current.MainWindow, "Please enter at least one activation key.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If

            'activate keys in background
            mWorker = New BackgroundWorker
            ' The list is handed over as the worker argument, so DoWork uses this snapshot rather
            ' than reading the view model from the background thread.
            mWorker.RunWorkerAsync(vProductList)

        End Sub

        Private Function CanActivate(ByVal parameters As Object) As Boolean
            ' AndAlso short-circuits, so the status and CanContinue checks are never evaluated
            ' while the key-list view model has not been created yet.
            Return mActivateKeysDataContext IsNot Nothing AndAlso _
                mActivateKeysDataContext.ActivationStatus <> ActivationStatus.Activating AndAlso _
                mActivateKeysDataContext.CanContinue
        End Function

        Private Sub mWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles mWorker.DoWork
            'activate all new keys on background thread

            Dim products = TryCast(e.Argument, List(Of Product))
            ' TryCast yields Nothing for any argument that is not a List(Of Product); in that case
            ' mResults keeps whatever value it already had.
            If products IsNot Nothing Then
                ' Runs on a thread-pool thread. The result goes into a field because the
                ' completion handler is raised back on the thread that called RunWorkerAsync.
                mResults = mActivationManager.ActivateProductKeys(products)
            End If
        End Sub

        Private Sub mWorker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mWorker.RunWorkerCompleted
            'update UI with results of activation

            mActivateKeysDataContext.ActivationStatus = ActivationStatus.Finished

            ' Raised before the results are applied, so listeners re-enable their buttons even
            ' when the failure branch is taken.
            RaiseEvent ActivationStatusChanged(Me, New ActivationStatusChangedEventArgs(ActivationStatus.Finished))

            If mResults IsNot Nothing Then
                ' Each successful result is matched to session keys by exact key string; a match
                ' copies the Sku and marks the key Activated. Duplicate session entries of one key
                ' are all updated. The work grows with results times session keys.
                For i = 0 To mResults.SuccessfulActivations.Count - 1
                    For k = 0 To mActivateKeysDataContext.CurrentSessionKeys.Count - 1
                        Dim activationKey = mActivateKeysDataContext.CurrentSessionKeys(k)

                        If mResults.SuccessfulActivations(i).Key = activationKey.Key Then
                            activationKey.Sku = mResults.SuccessfulActivations(i).Sku
                            activationKey.Status = ActivationKey.ActivationKeyState.Activated
                        End If
                    Next
                Next

                ' Failed activations come back as plain key strings. They are matched the same way
                ' and only change the status to Failed.
                For i = 0 To mResults.FailedActivations.Count - 1
                    For k = 0 To mActivateKeysDataContext.CurrentSessionKeys.Count - 1
                        Dim activationKey = mActivateKeysDataContext.CurrentSessionKeys(k)

                        If mResults.FailedActivations(i) = activationKey.Key Then
                            activationKey.Status = ActivationKey.ActivationKeyState.Failed
                        End If
                    Next
                Next

                ' A single failure is enough to show the failure message, even if other keys in
                ' the same run succeeded.
                If mResults.FailedActivations.Count > 0 Then
                    NetSimMessageBox.Show(Application.Current.MainWindow, "Activation failed for one or more keys. Please verify key is valid and try again.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Else
                    NetSimMessageBox.Show(Application.Current.MainWindow, "Activation successful!", "Selnero NetSim", MessageBoxButton.OK)
                End If

                'check if current sku is valid
                If Not mActivationManager.ValidateProductKeys() Then
                    ' Reached after any run that returned results, whether or not keys failed, so
                    ' this warning can follow either message above.
                    NetSimMessageBox.Show(Application.Current.MainWindow, "One or more products activated require a minimum version of NetSim. Please verify you have entered all NetSim activation keys.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End If
            Else
                'display error message
                NetSimMessageBox.Show(Application.Current.MainWindow, "Activation failed. Please contact customer support if you continue to encounter this error.", "Selnero NetSim", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If

            ' Called on every path after the message boxes close, so the list shows the statuses
            ' just written.
            mActivateKeysDataContext.RefreshKeys()

        End Sub

#End Region

        Private mActivateKeysDataContext As ActivateKeysViewModel
        Private mWizardProcessor As ActivationWizardProcessor
        Private mActivationManager As nsEngine.SystemManager

    End Class
End Namespace
