Imports NetSim.Activation.UI.Model
Imports NetSim.Activation.UI.Common

Namespace ViewModel
    ''' <summary>
    ''' Wizard screen where the user picks online or offline activation. The choice is stored on the
    ''' shared wizard processor, not in this class.
    ''' </summary>
    Public Class ActivationModeViewModel
        Inherits ViewModelBase
        Implements IWizardScreen

#Region "Constructors"

        Public Sub New(ByVal wizardProcessor As ActivationWizardProcessor)
            ThrowIf.Argument.IsNull(wizardProcessor, "wizardProcessor")
            mWizardProcessor = wizardProcessor
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Writes to the processor, so other screens sharing it (InitialCredentialsViewModel also
        ''' exposes this value) see the same mode.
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

#Region "Methods"

        ''' <summary>
        ''' Determines if the wizard screen can continue
        ''' </summary>
        Public Function CanContinue() As Boolean Implements Model.IWizardScreen.CanContinue
            ' Always True, because a mode value is always selected.
            Return True
        End Function

        ''' <summary>
        ''' Sets the next screen based on user selected activation mode
        ''' </summary>
        ''' <param name="screens">The list of screens</param>
        ''' <param name="nextScreen">The next screen to navigate to</param>
        Public Sub SetNextScreen(ByVal screens As System.Collections.Generic.IEnumerable(Of Model.IWizardScreen), ByRef nextScreen As Model.IWizardScreen) Implements Model.IWizardScreen.SetNextScreen
            ' Online goes straight to key entry. Any other mode goes to the offline request
            ' screen.
            If mWizardProcessor.ActivationMode = Model.ActivationMode.Online Then
                nextScreen = screens.GetInstance(Of ActivateKeysViewModel)()
            Else
                nextScreen = screens.GetInstance(Of ActivationRequestViewModel)()
            End If
        End Sub

        ''' <summary>
        ''' Sets the next screen based on user selected activation mode
        ''' </summary>
        ''' <param name="screens">The list of screens</param>
        ''' <param name="previousScreen">The screen to navigate to when going back</param>
        Public Sub SetPreviousScreen(ByVal screens As System.Collections.Generic.IEnumerable(Of Model.IWizardScreen), ByRef previousScreen As Model.IWizardScreen) Implements Model.IWizardScreen.SetPreviousScreen
            ' Back always returns to the credentials screen, whichever mode is chosen.
            previousScreen = screens.GetInstance(Of InitialCredentialsViewModel)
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

#End Region

    End Class
End Namespace
