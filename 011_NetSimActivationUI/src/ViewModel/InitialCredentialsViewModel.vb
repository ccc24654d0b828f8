Imports System.Windows.Input
Imports System.Windows
Imports NetSim.Activation.UI.Common
Imports NetSim.Activation.UI.Model

Namespace ViewModel
    ''' <summary>
    ''' Credentials screen that follows usage mode selection. It also opens the proxy settings
    ''' window.
    ''' </summary>
    Public Class InitialCredentialsViewModel
        Inherits ViewModelBase
        Implements IWizardScreen

#Region "Constructors"

        Public Sub New(ByVal wizardProcessor As ActivationWizardProcessor, ByVal configureProxyHandler As IConfigureProxyHandler)
            ThrowIf.Argument.IsNull(wizardProcessor, "wizardProcessor")
            ' Both arguments are required here, although ConfigureProxySettings still checks the
            ' handler for Nothing.
            ThrowIf.Argument.IsNull(configureProxyHandler, "configureProxyHandler")
            mWizardProcessor = wizardProcessor
            mConfigureProxyHandler = configureProxyHandler
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Created on first read and bound to the shared wizard processor.
        ''' </summary>
        Public ReadOnly Property UserCredentialsDataContext As Object
            Get
                If mUserCredentialsViewModel Is Nothing Then
                    mUserCredentialsViewModel = New UserCredentialsViewModel(mWizardProcessor)
                End If
                Return mUserCredentialsViewModel
            End Get
        End Property

        ''' <summary>
        ''' Stored on the processor, shared with ActivationModeViewModel.
        ''' </summary>
        Public Property ActivationMode() As ActivationMode
            Get
                Return mWizardProcessor.ActivationMode
            End Get
            Set(value As ActivationMode)
                If value <> mWizardProcessor.ActivationMode Then
                    mWizardProcessor.ActivationMode = value
                    NotifyPropertyChanged("ActivationMode")
                End If
            End Set
        End Property

#End Region

#Region "Commands"

        Public ReadOnly Property ConfigureProxySettingsCommand As ICommand
            Get
                If mConfigureProxySettingsCommand Is Nothing Then
                    ' No CanExecute delegate is passed, so the command is always enabled.
                    mConfigureProxySettingsCommand = New CommandBase(AddressOf ConfigureProxySettings)
                End If

                Return mConfigureProxySettingsCommand
            End Get
        End Property

        Private Sub ConfigureProxySettings(ByVal parameters As Object)
            If mConfigureProxyHandler IsNot Nothing Then
                mConfigureProxyHandler.ShowProxyWindow()
            End If
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Determines if the wizard screen can continue
        ''' </summary>
        Public Function CanContinue() As Boolean Implements IWizardScreen.CanContinue
            ' The Nothing checks come first, so the Length reads below never see a missing email
            ' or password box.
            Return Not mWizardProcessor.EmailAddress Is Nothing AndAlso _
                Not mWizardProcessor.PasswordBox Is Nothing AndAlso _
                (mWizardProcessor.EmailAddress.Length > 0 And mWizardProcessor.PasswordBox.Password.Length > 0)
        End Function

        ''' <summary>
        ''' Sets the next screen based on user selected credentials
        ''' </summary>
        ''' <param name="screens">The list of screens</param>
        ''' <param name="nextScreen">The next screen to navigate to</param>
        Public Sub SetNextScreen(ByVal screens As System.Collections.Generic.IEnumerable(Of Model.IWizardScreen), ByRef nextScreen As Model.IWizardScreen) Implements Model.IWizardScreen.SetNextScreen

            ' Starts as True, so valid credentials move on without a prompt.
            Dim isNavigatingToNextScreen As Boolean = True
            'validate credentials, user may plan to activate, offline, however
            If Not mWizardProcessor.IsValidCredentials() Then
                ' Failed validation does not block offline users. OK continues, while Cancel or
                ' closing the box leaves nextScreen unassigned so the user stays on this screen.
                If NetSimMessageBox.Show("Your credentials could not be validated.  If you are trying to activate offline, press OK to continue.  Otherwise, press Cancel to verify your " & _
                                "e-mail address and password and try again.", _
                                "Error", _
                                MessageBoxButton.OKCancel, _
                                MessageBoxImage.Error) <> MessageBoxResult.OK Then

                    isNavigatingToNextScreen = False
                End If
            End If

            ' Demo mode skips online or offline selection. ActivateDemo is called and no next
            ' screen is assigned.
            If isNavigatingToNextScreen Then
                'if the usage mode is demo, we do not need the user to select an activation mode (go online or offline)
                If mWizardProcessor.UsageMode = UsageMode.Demo Then
                    'if using demo copy, initialize demo key
                    mWizardProcessor.ActivateDemo()
                Else
                    ' Non-demo modes always go to activation mode selection next.
                    nextScreen = screens.GetInstance(Of ActivationModeViewModel)()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Sets the next screen based on user selected credentials
        ''' </summary>
        ''' <param name="screens">The list of screens</param>
        ''' <param name="previousScreen">The screen to navigate to when going back</param>
        Public Sub SetPreviousScreen(ByVal screens As System.Collections.Generic.IEnumerable(Of Model.IWizardScreen), ByRef previousScreen As Model.IWizardScreen) Implements Model.IWizardScreen.SetPreviousScreen
            'NetSim always starts on usage mode
            previousScreen = screens.GetInstance(Of UsageModeViewModel)()
        End Sub

        ''' <summary>
        ''' Determines if back button is enabled
        ''' </summary>
        Public Function CanGoBack() As Boolean Implements Model.IWizardScreen.CanGoBack
            Return True
        End Function

#End Region

#Region "Fields"

        Private mWizardProcessor As ActivationWizardProcessor
        Private mUserCredentialsViewModel As UserCredentialsViewModel
        Private mConfigureProxyHandler As IConfigureProxyHandler
        Private mConfigureProxySettingsCommand As ICommand

#End Region

    End Class
End Namespace
