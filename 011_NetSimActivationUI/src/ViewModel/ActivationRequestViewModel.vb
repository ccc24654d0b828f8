' Offline activation screen of the wizard. Its properties forward to the shared wizard processor,
' so the stage and request file path set here are visible to the other screens. At the LoadRequest
' stage, the path field and Browse button are enabled, and Next requires a path and passes it to
' the processor's LoadRequest. At any other stage, Next moves to the activate-keys screen. Back
' always returns to the activation mode screen.
Imports NetSim.Activation.UI.Model
Imports NetSim.Activation.UI.Common
Imports System.Windows.Input
Imports Microsoft.Win32

Namespace ViewModel
    Public Class ActivationRequestViewModel
        Inherits ViewModelBase
        Implements IWizardScreen

#Region "Constructors"

        Public Sub New(ByVal wizardProcessor As ActivationWizardProcessor)
            ' The processor must not be Nothing, because every property and method dereferences
            ' it.
            mWizardProcessor = wizardProcessor
        End Sub

#End Region

#Region "Properties"

        Public Property ManualActivationStage() As ManualActivationStage
            Get
                Return mWizardProcessor.ManualActivationStage
            End Get
            Set(value As ManualActivationStage)
                ' Stores the stage in the processor only when it changes, which avoids redundant
                ' notifications.
                If value <> mWizardProcessor.ManualActivationStage Then
                    mWizardProcessor.ManualActivationStage = value
                    NotifyPropertyChanged("ManualActivationStage")
                    ' IsPathFieldEnabled is computed from the stage, so it must be re-announced
                    ' whenever the stage changes.
                    NotifyPropertyChanged("IsPathFieldEnabled")
                End If
            End Set
        End Property

        Public Property RequestFilePath() As String
            Get
                Return mWizardProcessor.RequestFilePath
            End Get
            Set(value As String)
                ' The path lives in the processor, so the later LoadRequest call and CanContinue
                ' see the same value.
                If value <> mWizardProcessor.RequestFilePath Then
                    mWizardProcessor.RequestFilePath = value
                    NotifyPropertyChanged("RequestFilePath")
                End If
            End Set
        End Property

        Public ReadOnly Property IsPathFieldEnabled() As Boolean
            Get
                ' True only at the LoadRequest stage, the same test CanExecuteBrowseCommand uses.
                Return mWizardProcessor.ManualActivationStage = Model.ManualActivationStage.LoadRequest
            End Get
        End Property

#End Region

#Region "Commands"

        ''' <summary>
        ''' Returns a command that browses for the request file
        ''' </summary>
        Public ReadOnly Property BrowseCommand As ICommand
            Get
                If mBrowseCommand Is Nothing Then
                    mBrowseCommand = New CommandBase(AddressOf Me.ExecuteBrowseCommand, _
                                                    AddressOf Me.CanExecuteBrowseCommand)
                End If

                Return mBrowseCommand
            End Get
        End Property
        Private mBrowseCommand As ICommand

#End Region

#Region "Command Methods"

        Private Sub ExecuteBrowseCommand(ByVal parameters As Object)
            Dim fileDiaglog = New OpenFileDialog
            ' The display|pattern filter restricts the dialog to .zip files; DefaultExt adds "zip"
            ' when the user types a name without an extension.
            fileDiaglog.Filter = "Zip Files | *.zip"
            fileDiaglog.DefaultExt = "zip"

            ' ShowDialog returns a nullable Boolean, and the comparison is True only when the user
            ' confirmed a file. Cancelling leaves the current path unchanged.
            If fileDiaglog.ShowDialog = True Then
                ' Assigned through the property rather than the processor directly, so the binding
                ' is notified as well.
                RequestFilePath = fileDiaglog.FileName
            End If
        End Sub

        Private Function CanExecuteBrowseCommand(ByVal parameters As Object) As Boolean
            ' Browsing is allowed only at the LoadRequest stage.
            Return mWizardProcessor.ManualActivationStage = ManualActivationStage.LoadRequest
        End Function

#End Region

#Region "Methods"

        ''' <summary>
        ''' Determines if the wizard screen can continue
        ''' </summary>
        Public Function CanContinue() As Boolean Implements Model.IWizardScreen.CanContinue
            ' IIf evaluates both branches and returns Object, which is converted to Boolean here.
            ' At LoadRequest, an empty path gives False and any non-empty path gives True; every
            ' other stage gives True.
            Return IIf(mWizardProcessor.ManualActivationStage = ManualActivationStage.LoadRequest, _
                       Not String.IsNullOrEmpty(mWizardProcessor.RequestFilePath), True)
        End Function

        ''' <summary>
        ''' Sets the next screen based on user selected activation mode
        ''' </summary>
        ''' <param name="screens">The list of screens</param>
        ''' <param name="nextScreen">The next screen to navigate to</param>
        Public Sub SetNextScreen(ByVal screens As System.Collections.Generic.IEnumerable(Of Model.IWizardScreen), ByRef nextScreen As Model.IWizardScreen) Implements Model.IWizardScreen.SetNextScreen
            ' At LoadRequest, nextScreen is left as the caller passed it. Where the wizard goes
            ' then depends on that value and on what LoadRequest does.
            If mWizardProcessor.ManualActivationStage = ManualActivationStage.LoadRequest Then
                'load request
                mWizardProcessor.LoadRequest(RequestFilePath)
            Else
                'go to activation page
                nextScreen = screens.GetInstance(Of ActivateKeysViewModel)()
            End If
        End Sub

        ''' <summary>
        ''' Sets the next screen based on user selected activation mode
        ''' </summary>
        ''' <param name="screens">The list of screens</param>
        ''' <param name="previousScreen">The screen to navigate to when going back</param>
        Public Sub SetPreviousScreen(ByVal screens As System.Collections.Generic.IEnumerable(Of Model.IWizardScreen), ByRef previousScreen As Model.IWizardScreen) Implements Model.IWizardScreen.SetPreviousScreen
            ' Back ignores the stage and always returns to the activation mode screen.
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

        Private mWizardProcessor As ActivationWizardProcessor

#End Region

    End Class
End Namespace
