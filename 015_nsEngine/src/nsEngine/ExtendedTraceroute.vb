' Collects extended traceroute parameters step by step into fields read through properties, with
' defaults set by the constructor. ExecuteInput echoes each prompt and answer and validates the
' answer for the current step. It then advances or repeats the step, raising WizardCompleted at
' the end. The maximum TTL step checks against the minimum TTL stored one step earlier, so the
' steps must run in order. OutputReceivedEventArgs, defined alongside, carries the echo and error
' text that these wizards send through OutputReceived.
Namespace nsEngine
    Public Class ExtendedTraceroute
        Inherits ConfigurationWizardBase

#Region "Fields"
        Private mProtocol As String
        Private mTargetIPAddress As IIPAddress
        ''' <summary>
        ''' Stays Nothing unless a valid address is given at the source prompt; in that case
        ''' ToCommands writes an empty field.
        ''' </summary>
        Private mSourceIPAddress As IIPAddress
        Private mNumericDisplay As Boolean
        Private mTimeoutInSeconds As Integer
        Private mProbeCount As Integer
        Private mMinimumTtl As Integer
        Private mMaximumTtl As Integer
        Private mPortNumber As Integer
        Private mIPHeaderOptions As IPHeaderOptionsEnum
#End Region

#Region "Properties"
        Public ReadOnly Property Protocol() As String
            Get
                Return mProtocol
            End Get
        End Property

        Public ReadOnly Property TargetIPAddress() As IIPAddress
            Get
                Return mTargetIPAddress
            End Get
        End Property

        Public ReadOnly Property SourceIPAddress() As IIPAddress
            Get
                Return mSourceIPAddress
            End Get
        End Property

        Public ReadOnly Property NumericDisplay() As Boolean
            Get
                Return mNumericDisplay
            End Get
        End Property

        Public ReadOnly Property TimeoutInSeconds() As Integer
            Get
                Return mTimeoutInSeconds
            End Get
        End Property

        Public ReadOnly Property ProbeCount() As Integer
            Get
                Return mProbeCount
            End Get
        End Property

        Public ReadOnly Property MaximumTtl() As Integer
            Get
                Return mMaximumTtl
            End Get
        End Property
        Public ReadOnly Property MinimumTtl() As Integer
            Get
                Return mMinimumTtl
            End Get
        End Property

        Public ReadOnly Property PortNumber() As Integer
            Get
                Return mPortNumber
            End Get
        End Property
        Public ReadOnly Property IPHeaderOptions() As IPHeaderOptionsEnum
            Get
                Return mIPHeaderOptions
            End Get
        End Property
#End Region

#Region "Events"
        Public Event WizardCompleted(ByVal sender As ExtendedTraceroute)
        Public Event OutputReceived(ByVal sender As Object, ByVal e As OutputReceivedEventArgs)
#End Region

#Region "Ctor/Dtor"
        Public Sub New()
            ' Ten prompts, indices 0 to 9, matched to the Case values in ExecuteInput.
            ReDim mPrompts(9)
            mPrompts(0) = "Protocol [ip]: "
            mPrompts(1) = "Target IP address: "
            mPrompts(2) = "Source IP address: "
            mPrompts(3) = "Numeric display [n]: "
            mPrompts(4) = "Timeout in seconds [3]: "
            mPrompts(5) = "Probe count [3]: "
            mPrompts(6) = "Minimum Time to Live [1]: "
            mPrompts(7) = "Maximum Time to Live [30]: "
            mPrompts(8) = "Port Number [33434]: "
            mPrompts(9) = "Loose, Strict, Record, Timestamp, Verbose[none]: "
            InitializeFieldsToDefault()
        End Sub
#End Region

#Region "Methods"
        <Obsolete("Please use the specific fields going forward. This is only here for backwards-compatibility.")> _
        Public Function ToCommands() As String
            Dim result As String
            ' Emits eight comma-separated values in prompt order, ending with the maximum TTL;
            ' port number and header options are not included. The target must be set. A missing
            ' source becomes an empty field, and numeric display becomes y or n.
            result = String.Format("{0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}", _
                                   mProtocol, mTargetIPAddress.ToString, If(mSourceIPAddress Is Nothing, "", mSourceIPAddress.ToString), _
                                   If(mNumericDisplay, "y", "n"), mTimeoutInSeconds, mProbeCount, _
                                   mMinimumTtl, mMaximumTtl)
            Return result
        End Function

        Private Sub InitializeFieldsToDefault()
            mProtocol = "IP"
            mNumericDisplay = False
            mTimeoutInSeconds = 3
            mProbeCount = 3
            mMinimumTtl = 1
            mMaximumTtl = 30
            mPortNumber = 33434
            mIPHeaderOptions = IPHeaderOptionsEnum.Verbose
        End Sub

        Public Overrides Sub ExecuteInput(ByVal pInput As String)
            Dim result As String = String.Empty
            RaiseEvent OutputReceived(Me, New OutputReceivedEventArgs(Me.CurrentPrompt & pInput))
            Select Case MyBase.mStepNumber
                Case 0
                    If (Not String.IsNullOrEmpty(pInput)) Then
                        mProtocol = pInput
                    End If
                Case 1
                    ' A colon routes the input to the IPv6 check, and anything else must be a
                    ' valid IPv4 address. Any failure repeats the prompt.
                    If (pInput.Contains(":") AndAlso IPv6Address.IsValidAddress(pInput)) Then
                        mTargetIPAddress = New IPv6Address(pInput)
                    ElseIf (IPv4Address.IsValidAddress(pInput)) Then
                        mTargetIPAddress = New IPv4Address(pInput)
                    Else
                        result = "% Bad IP address"
                    End If
                Case 2
                    ' Unlike the target, the source step never sets an error. Input that is
                    ' neither IPv6 nor IPv4 is ignored and the wizard moves on, leaving the source
                    ' as it was.
                    If (pInput.Contains(":") AndAlso IPv6Address.IsValidAddress(pInput)) Then
                        mSourceIPAddress = New IPv6Address(pInput)
                    ElseIf (IPv4Address.IsValidAddress(pInput)) Then
                        mSourceIPAddress = New IPv4Address(pInput)
                    End If
                Case 3
                    ' Only a yes answer enables numeric display; any other input leaves the
                    ' current value.
                    If (Common.IsYesAnswer(pInput)) Then
                        mNumericDisplay = True
                    End If
                Case 4
                    ' Blank answers keep the defaults from InitializeFieldsToDefault. A non-blank
                    ' answer must fall in the stated range, or the step repeats and the message
                    ' names that range.
                    If Not String.IsNullOrEmpty(pInput) Then
                        If Common.IsNumericRange(pInput, 0, 3600) Then
                            mTimeoutInSeconds = CInt(pInput)
                        Else
                            result = "% A decimal number between 0 and 3600."
                        End If
                    End If
                Case 5
                    If Not String.IsNullOrEmpty(pInput) Then
                        If Common.IsNumericRange(pInput, 1, 65535) Then
                            mProbeCount = CInt(pInput)
                        Else
                            result = "% A decimal number between 1 and 65535."
                        End If
                    End If
                Case 6
                    If Not String.IsNullOrEmpty(pInput) Then
                        If Common.IsNumericRange(pInput, 0, 255) Then
                            mMinimumTtl = CInt(pInput)
                        Else
                            result = "% A decimal number between 0 and 255."
                        End If
                    End If
                Case 7
                    If Not String.IsNullOrEmpty(pInput) Then
                        ' The lower bound is the minimum TTL from step 6, and the message is built
                        ' from it. Example: with minimum 10, entering 5 is rejected with "between
                        ' 10 and 255".
                        If Common.IsNumericRange(pInput, mMinimumTtl, 255) Then
                            mMaximumTtl = CInt(pInput)
                        Else
                            result = String.Format("% A decimal number between {0} and 255.", mMinimumTtl)
                        End If
                    ElseIf mMaximumTtl < mMinimumTtl Then
                        result = String.Format("% A decimal number between {0} and 255.", mMinimumTtl)
                    End If
                Case 8
                    If Not String.IsNullOrEmpty(pInput) Then
                        If Common.IsNumericRange(pInput, 1, 65535) Then
                            mPortNumber = CInt(pInput)
                        Else
                            result = "% A decimal number between 1 and 65535."
                        End If
                    End If
                Case 9
                    mIPHeaderOptions = IPHeaderOptionsEnum.Verbose
            End Select
            ' On success the step is incremented and WizardCompleted is raised once IsFinished. On
            ' error the message is output and the step is left as is.
            If String.IsNullOrEmpty(result) Then
                MyBase.mStepNumber += 1
                If MyBase.IsFinished Then
                    RaiseEvent WizardCompleted(Me)
                End If
            Else
                RaiseEvent OutputReceived(Me, New OutputReceivedEventArgs(result))
            End If
        End Sub
#End Region

    End Class
    ''' <summary>
    ''' Event data holding one line of text to show: either an echoed prompt with its answer, or an
    ''' error message.
    ''' </summary>
    Public Class OutputReceivedEventArgs
        Inherits EventArgs

#Region "Fields"
        Private _Output As String
#End Region

#Region "Properties"
        Public Property Output() As String
            Get
                Return _Output
            End Get
            Set(ByVal Value As String)
                _Output = Value
            End Set
        End Property
#End Region

#Region "Ctor"
        Public Sub New(ByVal output As String)
            MyBase.New()
            Me.Output = output
        End Sub
#End Region

    End Class

End Namespace
