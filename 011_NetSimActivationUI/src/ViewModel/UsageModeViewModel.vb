' Lets the user pick a usage mode in the activation wizard, reading and writing it straight
' through to the shared ActivationWizardProcessor so later screens see the same value. As a wizard
' screen it always allows continuing, moves on to the initial credentials screen, and offers no
' way back.
Imports NetSim.Activation.UI.Model

Namespace ViewModel

    Public Class UsageModeViewModel
        Inherits ViewModelBase
        Implements IWizardScreen

        Private mWizardProcessor As ActivationWizardProcessor

        Public Property UsageMode() As UsageMode
            Get
                Return mWizardProcessor.UsageMode
            End Get
            Set(ByVal value As UsageMode)
                ' Only a real change writes to the processor and raises PropertyChanged, so
                ' setting the same value again stays silent.
                If value <> mWizardProcessor.UsageMode Then
                    mWizardProcessor.UsageMode = value
                    NotifyPropertyChanged("UsageMode")
                End If

            End Set
        End Property

        Public Sub New(ByVal wizardProcessor As ActivationWizardProcessor)

            mWizardProcessor = wizardProcessor

        End Sub

        Public Function CanContinue() As Boolean Implements IWizardScreen.CanContinue

            Return True

        End Function

        Public Sub SetNextScreen(ByVal screens As IEnumerable(Of IWizardScreen), ByRef nextScreen As IWizardScreen) Implements IWizardScreen.SetNextScreen

            ' GetInstance picks the InitialCredentialsViewModel already in the screen list rather
            ' than creating a new one.
            nextScreen = screens.GetInstance(Of InitialCredentialsViewModel)()

        End Sub

        ''' <summary>
        ''' Left empty, so previousScreen keeps whatever the caller passed in, which matches
        ''' CanGoBack returning False.
        ''' </summary>
        Public Sub SetPreviousScreen(ByVal screens As IEnumerable(Of IWizardScreen), ByRef previousScreen As IWizardScreen) Implements IWizardScreen.SetPreviousScreen

        End Sub

        Public Function CanGoBack() As Boolean Implements IWizardScreen.CanGoBack

            Return False

        End Function

    End Class

End Namespace
