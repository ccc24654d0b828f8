Imports System.ComponentModel
Imports NetSim.Activation.UI.ViewModel
Imports nsEngine.Activation

Namespace Model

    ''' <summary>
    ''' Holds what the wizard screens share (usage mode, credentials, activation mode, keys, request
    ''' file), moves between the screens and runs each step through the SystemManager: the demo,
    ''' the online activation of the keys, the offline request and the loading of its answer.
    ''' ActivationFinished tells how a step ended. The keys of the account are fetched in the
    ''' background once the credentials are checked, or at once with pPrefetchKeys (the activation
    ''' window, with the saved account).
    ''' </summary>
    Public Class ActivationWizardProcessor
        Implements IWizardProcessor

        ''' <summary>
        ''' The offline request is written to the user's documents folder under this name.
        ''' </summary>
        Public Const RequestFileName As String = "NetSim Activation Request.dat"

        Public Event ActivationFinished As EventHandler(Of ActivationFinishedEventArgs)
        Public Event PrefetchKeysFinished As EventHandler(Of PrefetchKeysFinishedEventArgs)
        Public Event ActivationModeChanged As EventHandler(Of ActivationModeChangedEventArgs)

#Region "Constructors"

        Public Sub New(ByVal pSystemManager As nsEngine.SystemManager, ByVal pProxyHandler As IConfigureProxyHandler, ByVal pPrefetchKeys As Boolean)
            ThrowIf.Argument.IsNull(pSystemManager, "pSystemManager")
            mSystemManager = pSystemManager

            ' The saved products: those the licence check matched are activated, the others failed.
            Dim manager = mSystemManager.ActivationManager
            mActivationKeys = New List(Of ActivationKey)
            For Each p In manager.AvailableProducts
                mActivationKeys.Add(New ActivationKey With {.Key = p.Key, .Sku = p.Sku, .Status = ActivationKey.ActivationKeyState.Activated})
            Next
            For Each p In manager.UnmatchedProducts
                mActivationKeys.Add(New ActivationKey With {.Key = p.Key, .Sku = p.Sku, .Status = ActivationKey.ActivationKeyState.Failed})
            Next

            mActivateKeysScreen = New ActivateKeysViewModel(Me)
            mRequestScreen = New ActivationRequestViewModel(Me)
            mScreens = New List(Of IWizardScreen) From {New UsageModeViewModel(Me), New InitialCredentialsViewModel(Me, pProxyHandler),
                                                        New ActivationModeViewModel(Me), mRequestScreen, mActivateKeysScreen}
            mCurrentScreen = mScreens(0)

            If pPrefetchKeys Then PrefetchKeys(manager.Username, manager.Password)
        End Sub

#End Region

#Region "Properties"

        Public Property UsageMode As UsageMode
        Public Property EmailAddress As String
        Public Property ManualActivationStage As ManualActivationStage
        Public Property RequestFilePath As String

        Public Property ActivationMode As ActivationMode
            Get
                Return mActivationMode
            End Get
            Set(value As ActivationMode)
                If value <> mActivationMode Then
                    Dim oldValue = mActivationMode
                    mActivationMode = value
                    RaiseEvent ActivationModeChanged(Me, New ActivationModeChangedEventArgs(oldValue, value))
                End If
            End Set
        End Property

        ''' <summary>
        ''' The password box the credentials view shows; created on first read.
        ''' </summary>
        Public ReadOnly Property PasswordBox As System.Windows.Controls.PasswordBox
            Get
                If mPasswordBox Is Nothing Then mPasswordBox = New System.Windows.Controls.PasswordBox
                Return CType(mPasswordBox, System.Windows.Controls.PasswordBox)
            End Get
        End Property

        ''' <summary>
        ''' The keys of the saved products, as the keys screen starts with them.
        ''' </summary>
        Public ReadOnly Property ActivationKeys As IEnumerable(Of ActivationKey)
            Get
                Return mActivationKeys
            End Get
        End Property

        Public ReadOnly Property PrefetchKeysComplete As Boolean
            Get
                Return mPrefetchKeysComplete
            End Get
        End Property

        Public ReadOnly Property CurrentScreen As IWizardScreen Implements IWizardProcessor.CurrentScreen
            Get
                Return mCurrentScreen
            End Get
        End Property

        Private ReadOnly Property Password As String
            Get
                If mPasswordBox Is Nothing Then Return String.Empty
                Return mPasswordBox.Password
            End Get
        End Property

#End Region

#Region "Navigation"

        ''' <summary>
        ''' A screen that runs a step instead of naming the next screen leaves the wizard where the
        ''' step put it.
        ''' </summary>
        Public Sub ExecuteNext() Implements IWizardProcessor.ExecuteNext
            Dim nextScreen As IWizardScreen = Nothing
            mCurrentScreen.SetNextScreen(mScreens, nextScreen)
            If nextScreen IsNot Nothing Then mCurrentScreen = nextScreen
        End Sub

        Public Function CanExecuteNext() As Boolean Implements IWizardProcessor.CanExecuteNext
            Return mCurrentScreen.CanContinue()
        End Function

        Public Sub ExecutePrevious() Implements IWizardProcessor.ExecutePrevious
            Dim previousScreen As IWizardScreen = Nothing
            mCurrentScreen.SetPreviousScreen(mScreens, previousScreen)
            If previousScreen IsNot Nothing Then mCurrentScreen = previousScreen
        End Sub

        Public Function CanExecutePrevious() As Boolean Implements IWizardProcessor.CanExecutePrevious
            Return mCurrentScreen.CanGoBack()
        End Function

#End Region

#Region "Steps"

        ''' <summary>
        ''' Checks the credentials with the service and saves them, valid or not: the demo, the
        ''' activation and an offline request all go by the saved account. Then fetches its keys.
        ''' </summary>
        Public Function IsValidCredentials() As Boolean
            Dim isValid As Boolean = mSystemManager.ValidateCredentials(EmailAddress, Password)
            mSystemManager.SaveCredentials(EmailAddress, Password)
            PrefetchKeys(EmailAddress, Password)
            Return isValid
        End Function

        Public Sub ActivateDemo()
            RaiseEvent ActivationFinished(Me, New ActivationFinishedEventArgs(ActivationMode, mSystemManager.ActivationManager.ActivateDemo()))
        End Sub

        ''' <summary>
        ''' Activates the keys entered on the keys screen in the background. Each key the service
        ''' did not activate is marked failed.
        ''' </summary>
        Public Sub ActivateKeys()
            Dim keys = PendingKeys()
            mActivateKeysScreen.ActivationStatus = ActivationStatus.Activating

            Dim worker As New BackgroundWorker
            AddHandler worker.DoWork, Sub(sender As Object, e As DoWorkEventArgs) e.Result = mSystemManager.ActivateProductKeys(keys.Select(Function(k) New Product(k.Key)).ToList())
            AddHandler worker.RunWorkerCompleted, Sub(sender As Object, e As RunWorkerCompletedEventArgs) ActivationCompleted(keys, If(e.Error Is Nothing, CType(e.Result, ActivationResultArgs), Nothing))
            worker.RunWorkerAsync()
        End Sub

        ''' <summary>
        ''' Writes the offline request for the entered keys, then goes on to loading its answer.
        ''' </summary>
        Public Sub CreateRequest()
            Dim path As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), RequestFileName)
            If mSystemManager.ActivationManager.SaveOfflineActivation(path, PendingKeys().Select(Function(k) New Product(k.Key)).ToList()) Then
                ManualActivationStage = ManualActivationStage.LoadRequest
                mCurrentScreen = mRequestScreen
            End If
        End Sub

        ''' <summary>
        ''' Loads the answer to an offline request.
        ''' </summary>
        Public Sub LoadRequest(ByVal pPath As String)
            Dim isActivated As Boolean = mSystemManager.LoadOfflineActivation(pPath) = "success"
            RaiseEvent ActivationFinished(Me, New ActivationFinishedEventArgs(ActivationMode.Offline, isActivated))
        End Sub

        ''' <summary>
        ''' Drops the key; a saved product of that key is removed from the products file.
        ''' </summary>
        Public Sub RemoveFailedKey(ByVal pKey As ActivationKey)
            mActivationKeys.Remove(pKey)
            Dim manager = mSystemManager.ActivationManager
            Dim product = manager.UnmatchedProducts.FirstOrDefault(Function(p) p.Key = pKey.Key)
            If product IsNot Nothing AndAlso manager.RemoveProduct(product) Then
                manager.SaveProductFile()
            End If
        End Sub

#End Region

#Region "Private Methods"

        Private Function PendingKeys() As List(Of ActivationKey)
            Return mActivateKeysScreen.CurrentSessionKeys.Where(Function(k) k.Status <> ActivationKey.ActivationKeyState.Activated AndAlso Not String.IsNullOrEmpty(k.Key)).ToList()
        End Function

        Private Sub ActivationCompleted(ByVal pKeys As List(Of ActivationKey), ByVal pResults As ActivationResultArgs)
            For Each key In pKeys
                Dim product = If(pResults Is Nothing, Nothing, pResults.SuccessfulActivations.FirstOrDefault(Function(p) p.Key = key.Key))
                If product Is Nothing Then
                    key.Status = ActivationKey.ActivationKeyState.Failed
                Else
                    key.Sku = product.Sku
                    key.Status = ActivationKey.ActivationKeyState.Activated
                End If
            Next

            mActivateKeysScreen.ActivationStatus = ActivationStatus.Finished
            mActivateKeysScreen.RefreshKeys()
            RaiseEvent ActivationFinished(Me, New ActivationFinishedEventArgs(ActivationMode.Online, pResults IsNot Nothing AndAlso pResults.IsSuccess))
        End Sub

        ''' <summary>
        ''' Only an account the service knows is asked for its keys, with the code of that answer.
        ''' </summary>
        Private Sub PrefetchKeys(ByVal pEmail As String, ByVal pPassword As String)
            mPrefetchKeysComplete = False
            Dim worker As New BackgroundWorker
            AddHandler worker.DoWork, Sub(sender As Object, e As DoWorkEventArgs)
                                          Dim products As New List(Of Product)
                                          If mSystemManager.ValidateCredentials(pEmail, pPassword) Then
                                              mSystemManager.ActivationManager.FetchActivationKeys(pEmail, pPassword, CInt(CytaFen.Activation.NetsimActivationResponseCodes.ValidAccount).ToString(), products)
                                          End If
                                          e.Result = products
                                      End Sub
            AddHandler worker.RunWorkerCompleted, Sub(sender As Object, e As RunWorkerCompletedEventArgs)
                                                      mPrefetchKeysComplete = True
                                                      RaiseEvent PrefetchKeysFinished(Me, New PrefetchKeysFinishedEventArgs(If(e.Error Is Nothing, CType(e.Result, List(Of Product)), New List(Of Product))))
                                                  End Sub
            worker.RunWorkerAsync()
        End Sub

#End Region

#Region "Fields"

        Private mSystemManager As nsEngine.SystemManager
        Private mScreens As List(Of IWizardScreen)
        Private mCurrentScreen As IWizardScreen
        Private mActivateKeysScreen As ActivateKeysViewModel
        Private mRequestScreen As ActivationRequestViewModel
        Private mActivationKeys As List(Of ActivationKey)
        Private mActivationMode As ActivationMode
        Private mPrefetchKeysComplete As Boolean
        ''' <summary>
        ''' Held as Object (read late-bound), so the processor also loads where WPF is absent.
        ''' </summary>
        Private mPasswordBox As Object

#End Region

    End Class

End Namespace
