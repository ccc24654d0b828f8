' Credentials window that saves the e-mail and password entered through a user credentials view
' model. Both values are read from the wizard processor this window shares with that view model.
' When the primary license key is valid, the credentials must pass ValidateCredentials before they
' are saved and the window closes. Otherwise they are saved and the window closes without
' validation.
Imports NetSim.Activation.UI.Model
Imports NetSim.Activation.UI.Common
Imports System.Windows.Input
Imports System.Windows

Namespace ViewModel
    Public Class CredentialsWindowViewModel
        Inherits WorkspaceViewModel

        Public Sub New(ByVal activationManager As nsEngine.SystemManager, proxyHandler As NetSim.Activation.UI.Model.IConfigureProxyHandler)
            mActivationManager = activationManager
            ' The same processor is passed to the credentials view model, which is how
            ' SaveCommandExecuted sees the values the user typed.
            mWizardProcessor = New ActivationWizardProcessor(activationManager, proxyHandler, False)
        End Sub

        Public ReadOnly Property UserCredentialsDataContext As Object
            Get
                ' CanExecuteSave reads this field rather than the property, so the view model must
                ' be created through this property before the command is queried.
                If mUserCredentialsViewModel Is Nothing Then
                    mUserCredentialsViewModel = New UserCredentialsViewModel(mWizardProcessor)
                End If
                Return mUserCredentialsViewModel
            End Get
        End Property

        Public ReadOnly Property SaveCommand As ICommand
            Get
                If mSaveCommand Is Nothing Then
                    mSaveCommand = New CommandBase(AddressOf Me.SaveCommandExecuted, AddressOf Me.CanExecuteSave)
                End If
                Return mSaveCommand
            End Get
        End Property
        Private mSaveCommand As ICommand

        Private Sub SaveCommandExecuted(ByVal pParameters As Object)
            ' Validation against the service happens only when the primary license key is valid.
            If mActivationManager.IsPrimaryLicenseKeyValid() Then
                'validate credentials
                If mActivationManager.ValidateCredentials(mWizardProcessor.EmailAddress, mWizardProcessor.PasswordBox.Password) Then
                    'save credentials and close window
                    mActivationManager.SaveCredentials(mWizardProcessor.EmailAddress, mWizardProcessor.PasswordBox.Password)
                    ' The window closes only after a successful save; a failed validation leaves
                    ' it open so the user can correct the entries.
                    Me.CloseCommand.Execute(Nothing)
                Else
                    NetSimMessageBox.Show("Your credentials could not be validated. Please verify your " & _
                                            "e-mail address and password and try again.", _
                                            "Selnero NetSim", _
                                            MessageBoxButton.OK, _
                                            MessageBoxImage.None)
                End If
            Else
                'save credentials and close window
                mActivationManager.SaveCredentials(mWizardProcessor.EmailAddress, mWizardProcessor.PasswordBox.Password)
                ' With no valid primary key, the entered values are saved unchecked and the window
                ' closes.
                Me.CloseCommand.Execute(Nothing)
            End If
        End Sub

        Private Function CanExecuteSave(ByVal pParameters As Object) As Boolean
            ' The non-short-circuit And evaluates both sides. Save is enabled only when the e-mail
            ' and the password are both non-empty.
            Return Not String.IsNullOrEmpty(mUserCredentialsViewModel.EmailAddress) And _
                    Not String.IsNullOrEmpty(mUserCredentialsViewModel.PasswordBox.Password)
        End Function

        Private mUserCredentialsViewModel As UserCredentialsViewModel
        Private mWizardProcessor As ActivationWizardProcessor
        Private mActivationManager As nsEngine.SystemManager

    End Class
End Namespace
