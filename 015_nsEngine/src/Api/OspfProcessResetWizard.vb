' Asks one yes/no question about resetting an OSPF process and records the answer. The caller
' reads ResetConfirmed, Version and ProcessId after WizardCompleted fires. Each ExecuteInput call
' first echoes the prompt plus the input through OutputReceived. It then interprets the answer and
' either advances the step or outputs an error while staying on the same step.
Namespace Api
    ''' <summary>
    ''' Defines a wizard for interactively resetting an OSPF process.
    ''' </summary>
    Friend Class OspfProcessResetWizard
        Inherits nsEngine.ConfigurationWizardBase

#Region "Fields"
        Private mConfirm As Boolean
        Private mOspfVersion As nsEngine.OspfProtocol.eOspfVersion
        Private mProcessID As Integer
#End Region

#Region "Properties"
        ''' <summary>
        ''' Returns True if the configuration wizard was answered with "yes".
        ''' </summary>
        Public ReadOnly Property ResetConfirmed() As Boolean
            Get
                Return mConfirm
            End Get
        End Property

        ''' <summary>
        ''' Returns the version of OSPF being configured.
        ''' </summary>
        Public ReadOnly Property Version() As nsEngine.OspfProtocol.eOspfVersion
            Get
                Return mOspfVersion
            End Get
        End Property

        ''' <summary>
        ''' Returns the process ID.
        ''' </summary>
        Public ReadOnly Property ProcessId() As Integer
            Get
                Return mProcessID
            End Get
        End Property

#End Region

#Region "Events"
        Public Delegate Sub OspfWizardCompletedHandler(ByVal sender As Object)
        Public Delegate Sub OspfOutputReceivedHandler(ByVal sender As Object, ByVal e As nsEngine.OutputReceivedEventArgs)

        ''' <summary>
        ''' Raised when the wizard is completed.
        ''' </summary>
        Public Event WizardCompleted As OspfWizardCompletedHandler

        ''' <summary>
        ''' Rasised when output can be received from the wizard.
        ''' </summary>
        Public Event OutputReceived As OspfOutputReceivedHandler
#End Region

#Region "Ctor"
        ''' <summary>
        ''' Version and process ID are only stored, and the process ID is -1 when omitted. The
        ''' single prompt shows [no], which matches the blank-answer default in ExecuteInput.
        ''' </summary>
        Public Sub New(ByVal pVersion As nsEngine.OspfProtocol.eOspfVersion, Optional ByVal pProcessID As Integer = -1)
            ReDim mPrompts(0)
            mPrompts(0) = "Reset OSPF process? [no] "
            mOspfVersion = pVersion
            mProcessID = pProcessID
        End Sub
#End Region

#Region "Methods"

        Public Overrides Sub ExecuteInput(ByVal pInput As String)
            Dim pResult As String

            RaiseEvent OutputReceived(Me, New nsEngine.OutputReceivedEventArgs(Me.CurrentPrompt & pInput))

            Select Case MyBase.mStepNumber
                Case 0
                    ' A blank line and a no answer both reach the Else branch, so an empty line
                    ' confirms nothing. Only a yes answer sets mConfirm, and any other text such
                    ' as "maybe" leaves pResult set to the error.
                    If (Not String.IsNullOrEmpty(pInput) AndAlso Not nsEngine.Common.IsNoAnswer(pInput)) Then
                        If (nsEngine.Common.IsYesAnswer(pInput)) Then
                            mConfirm = True
                        Else
                            pResult = "% Please answer 'yes' or 'no'."
                        End If
                    Else
                        mConfirm = False
                    End If
            End Select

            ' pResult stays Nothing unless an error was set. On success the step advances and,
            ' after the only prompt, WizardCompleted is raised. On error the step number is
            ' unchanged, so the next input answers the same prompt.
            If String.IsNullOrEmpty(pResult) Then
                MyBase.mStepNumber += 1
                If MyBase.IsFinished Then
                    RaiseEvent WizardCompleted(Me)
                End If
            Else
                RaiseEvent OutputReceived(Me, New nsEngine.OutputReceivedEventArgs(pResult))
            End If
        End Sub

#End Region

    End Class
End Namespace
