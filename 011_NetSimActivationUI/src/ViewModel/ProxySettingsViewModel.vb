Imports NetSim.Activation.UI.Common
Imports NetSim.Activation.UI.Model
Imports System.Windows.Input

Namespace ViewModel
    ''' <summary>
    ''' Screen asking whether a proxy is needed. The proxy settings themselves are edited in the
    ''' window that the handler opens.
    ''' </summary>
    Public Class ProxySettingsViewModel
        Inherits ViewModelBase
        Implements IWizardScreen

#Region "Constructors"

        ''' <summary>
        ''' The handler is optional. Without one, the configure command does nothing.
        ''' </summary>
        Public Sub New(Optional pConfigureProxyHandler As IConfigureProxyHandler = Nothing)
            mConfigureProxyHandler = pConfigureProxyHandler
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Kept only in this view model. Navigation does not read it.
        ''' </summary>
        Public Property IsProxyRequired() As ProxyRequiredEnum
            Get
                Return mIsProxyRequired
            End Get
            Set(value As ProxyRequiredEnum)
                If value <> mIsProxyRequired Then
                    mIsProxyRequired = value
                    NotifyPropertyChanged("IsProxyRequired")
                End If
            End Set
        End Property

#End Region

#Region "Commands"

        Public ReadOnly Property ConfigureProxySettingsCommand As ICommand
            Get
                If mConfigureProxySettingsCommand Is Nothing Then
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
            Return True
        End Function

        ''' <summary>
        ''' Sets the next screen based on user proxy requirements
        ''' </summary>
        ''' <param name="screens">The list of screens</param>
        ''' <param name="nextScreen">The next screen to navigate to</param>
        Public Sub SetNextScreen(ByVal screens As System.Collections.Generic.IEnumerable(Of Model.IWizardScreen), ByRef nextScreen As Model.IWizardScreen) Implements Model.IWizardScreen.SetNextScreen
            ' Always goes to key entry, whatever IsProxyRequired holds.
            nextScreen = screens.GetInstance(Of ActivateKeysViewModel)()
        End Sub

        ''' <summary>
        ''' Sets the next screen based on user proxy requirements
        ''' </summary>
        ''' <param name="screens">The list of screens</param>
        ''' <param name="previousScreen">The screen to navigate to when going back</param>
        Public Sub SetPreviousScreen(ByVal screens As System.Collections.Generic.IEnumerable(Of Model.IWizardScreen), ByRef previousScreen As Model.IWizardScreen) Implements Model.IWizardScreen.SetPreviousScreen
            ' Back always returns to the mode selection screen.
            previousScreen = screens.GetInstance(Of ActivationModeViewModel)
        End Sub

        ''' <summary>
        ''' Determines if back button is enabled
        ''' </summary>
        Public Function CanGoBack() As Boolean Implements Model.IWizardScreen.CanGoBack
            Return True
        End Function

#End Region

#Region "Fields"

        ''' <summary>
        ''' Starts at No until the user changes it.
        ''' </summary>
        Private mIsProxyRequired As ProxyRequiredEnum = ProxyRequiredEnum.No
        Private mConfigureProxyHandler As Model.IConfigureProxyHandler
        Private mConfigureProxySettingsCommand As ICommand

#End Region

    End Class
End Namespace
