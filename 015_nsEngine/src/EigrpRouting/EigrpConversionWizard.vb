' Runs a single yes/no confirmation before an EIGRP configuration is converted from an AS number
' to a name. The constructor builds the one prompt, worded for IPv4 or IPv6. ExecuteInput echoes
' each answer, records the decision in mDoConversion, advances mStepNumber and raises Completed
' once IsFinished reports the end. Callers then read IsConfirmed, FromAs and ToName.
Namespace EigrpRouting
Class EigrpConversionWizard : Inherits nsEngine.ConfigurationWizardBase

    Dim mOldAsId As Integer
    Dim mNewName As String
    Dim mDoConversion As Boolean
    Dim mAddressFamily As nsEngine.Common.ChecksumMode

    Public Event Completed As CompletedHandler

    Public Event OutputReceived As OutputReceivedHandler

    Public ReadOnly Property IsConfirmed As Boolean
        Get
            Return mDoConversion
        End Get
    End Property

    Public ReadOnly Property FromAs As Integer
        Get
            Return mOldAsId
        End Get
    End Property

    Public ReadOnly Property ToName As String
        Get
            Return mNewName
        End Get
    End Property

    Public Sub New(ByVal pFromAs As Integer, ByVal pToName As String, ByVal addressFamily As nsEngine.Common.ChecksumMode)
        mOldAsId = pFromAs
        mNewName = pToName
        mAddressFamily = addressFamily
        ' Exactly one prompt, so step 0 is the only step ExecuteInput handles.
        ReDim mPrompts(0)

        If mAddressFamily = nsEngine.Common.ChecksumMode.IPv4 Then
            mPrompts(0) = String.Format("Configuration will be converted from router eigrp {0} to router eigrp {1}.", mOldAsId, mNewName) & vbCrLf & "Are you sure you want to proceed? [yes/no]: "
        Else
            mPrompts(0) = String.Format("Configuration will be converted from ipv6 router eigrp {0} to router eigrp {1}.", mOldAsId, mNewName) & vbCrLf & "Are you sure you want to proceed? [yes/no]: "
        End If

    End Sub

    Public Overrides Sub ExecuteInput(ByVal pInput As String)
        RaiseEvent OutputReceived(Me, New nsEngine.OutputReceivedEventArgs(CurrentPrompt & pInput))

        Dim NewError As String = Nothing

        Select Case mStepNumber
            Case 0
                ' An empty answer counts as no; an answer that is neither yes nor no leaves the
                ' step unchanged, so the same prompt is asked again.
                If String.IsNullOrEmpty(pInput) OrElse nsEngine.Common.IsNoAnswer(pInput) Then
                    mDoConversion = False
                ElseIf nsEngine.Common.IsYesAnswer(pInput) Then
                    mDoConversion = True
                Else
                    NewError = "% Please answer 'yes' or 'no'."
                End If
        End Select

        If String.IsNullOrEmpty(NewError) Then
            mStepNumber = mStepNumber + 1

            ' Completed is raised only after a valid answer, and only once the step count reaches
            ' the end.
            If IsFinished Then RaiseEvent Completed(Me)
        Else
            RaiseEvent OutputReceived(Me, New nsEngine.OutputReceivedEventArgs(NewError))
        End If
    End Sub

    Public Delegate Sub CompletedHandler(ByVal sender As Object)

    Public Delegate Sub OutputReceivedHandler(ByVal sender As Object, ByVal e As nsEngine.OutputReceivedEventArgs)
End Class
End Namespace
