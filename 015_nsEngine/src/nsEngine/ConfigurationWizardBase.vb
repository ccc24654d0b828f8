' Base for step-by-step prompt wizards: subclasses advance mStepNumber in ExecuteInput, and the
' wizard is finished once the step passes the last prompt.
Namespace nsEngine
Public MustInherit Class ConfigurationWizardBase

    Protected mStepNumber As Integer
    Protected mPrompts As String()
    Protected mSecurePrompt As Boolean

    Public Overridable ReadOnly Property CurrentPrompt() As String
        Get
            ' Valid only while IsFinished is False; once the step equals the prompt count, the
            ' index is out of range.
            Return mPrompts(mStepNumber)
        End Get
    End Property

    Public Overridable ReadOnly Property IsFinished() As Boolean
        Get
            Return (mStepNumber >= mPrompts.Length)
        End Get
    End Property

    Public Overridable ReadOnly Property IsSecurePrompt() As Boolean
        Get
            Return mSecurePrompt
        End Get
    End Property

    Public MustOverride Sub ExecuteInput(ByVal pInput As String)

End Class
End Namespace
