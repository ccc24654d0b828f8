' Collects the e-mail address and password for the wizard, storing both on the shared
' ActivationWizardProcessor rather than in this view model. Continuing is allowed once both hold
' text. SetNextScreen then validates the credentials and lets the user go on offline after a
' failed check. It then either activates demo mode on the spot or moves to the activation-mode
' screen. Going back returns to the usage-mode screen.
Imports NetSim.Activation.UI.Model
Imports System.Windows

Namespace ViewModel

    Public Class UserCredentialsViewModel
        Inherits ViewModelBase
        Implements IWizardScreen

        Private mWizardProcessor As ActivationWizardProcessor

        Public Property EmailAddress() As String
            Get
                Return mWizardProcessor.EmailAddress
            End Get
            Set(ByVal value As String)
                If value <> mWizardProcessor.EmailAddress Then
                    mWizardProcessor.EmailAddress = value
                    NotifyPropertyChanged("EmailAddress")
                End If
            End Set
        End Property

        ''' <summary>
        ''' The password stays inside a PasswordBox control held by the processor, so the view binds
        ''' the control itself instead of a string property.
        ''' </summary>
        Public ReadOnly Property PasswordBox() As Controls.PasswordBox
            Get
                Return mWizardProcessor.PasswordBox
            End Get
        End Property

        Public Sub New(ByVal wizardProcessor As ActivationWizardProcessor)

            ' A null processor is rejected here because every member reads through it.
            ThrowIf.Argument.IsNull(wizardProcessor, "wizardProcessor")
            mWizardProcessor = wizardProcessor

        End Sub

        Public Function CanContinue() As Boolean Implements IWizardScreen.CanContinue

            Return mWizardProcessor.EmailAddress IsNot Nothing AndAlso mWizardProcessor.PasswordBox IsNot Nothing AndAlso (mWizardProcessor.EmailAddress.Length <> 0 And mWizardProcessor.PasswordBox.Password.Length <> 0)

        End Function

        Public Sub SetNextScreen(ByVal screens As IEnumerable(Of IWizardScreen), ByRef nextScreen As IWizardScreen) Implements IWizardScreen.SetNextScreen

            Dim LContinue As Boolean = True
            If Not mWizardProcessor.IsValidCredentials() Then
                ' Cancel sets LContinue to False and leaves nextScreen unassigned, so the wizard
                ' stays here; OK carries on even though validation failed.
                If NetSimMessageBox.Show("Your credentials could not be validated.  If you are trying to activate offline, press OK to continue.  Otherwise, press Cancel to verify your e-mail address and password and try again.", "Error", MessageBoxButton.OKCancel, MessageBoxImage.Error) <> MessageBoxResult.OK Then
                    LContinue = False
                End If
            End If

            If LContinue Then

                If mWizardProcessor.UsageMode = UI.Model.UsageMode.Demo Then
                    ' Demo activation happens immediately and nextScreen is left unchanged.
                    mWizardProcessor.ActivateDemo()
                Else
                    nextScreen = screens.GetInstance(Of ActivationModeViewModel)
                End If

            End If

        End Sub

        Public Sub SetPreviousScreen(ByVal screens As IEnumerable(Of IWizardScreen), ByRef previousScreen As IWizardScreen) Implements IWizardScreen.SetPreviousScreen

            previousScreen = screens.GetInstance(Of UsageModeViewModel)()

        End Sub

        Public Function CanGoBack() As Boolean Implements IWizardScreen.CanGoBack

            Return True

        End Function

    End Class

End Namespace
