' Collects the parameters of an extended ping one answer at a time and exposes each through a
' read-only property. The constructor sets defaults, so a blank answer usually keeps the bracketed
' value shown in the prompt. ExecuteInput uses the inherited step number to choose which field the
' input fills, and jumps past the extended prompts when they are declined. It raises
' WizardCompleted once the base class reports it is finished. A source given as an interface name
' is checked by whichever handler listens to InterfaceNameChecked.
Namespace nsEngine
    Public Class ExtendedPing
        Inherits ConfigurationWizardBase

#Region "Enums"
        ''' <summary>
        ''' Records which kind of source was given at the source prompt; Blank means none was given.
        ''' </summary>
        Public Enum SourceTypeEnum
            Blank
            Address
            [Interface]
        End Enum
#End Region

#Region "Fields"
        Private mProtocol As String
        Private mTargetIPAddress As IIPAddress
        Private mRepeatCount As Integer
        Private mDatagramSize As Integer
        Private mTimeoutInSeconds As Integer

        'Extended Commands
        Private mExtendedCommands As Boolean
        Private mSourceAddress As IIPAddress
        Private mSourceInterface As String
        ''' <summary>
        ''' Decides whether mSourceAddress or mSourceInterface holds the source; ExecuteInput sets
        ''' only the one that matches this value.
        ''' </summary>
        Private mSourceType As SourceTypeEnum
        Private mTypeOfService As String
        Private mSetDFBitInHeader As Boolean
        Private mValidateReplyData As Boolean
        Private mDataPattern As String
        Private mIPHeaderOptions As IPHeaderOptionsEnum
        Private mSweepRangeOfSizes As Boolean
#End Region

#Region "Properties"
        Public ReadOnly Property Protocol() As String
            Get
                Return mProtocol
            End Get
        End Property
        Public ReadOnly Property TargetIPAddress() As nsEngine.IIPAddress
            Get
                Return mTargetIPAddress
            End Get
        End Property
        Public ReadOnly Property RepeatCount() As Integer
            Get
                Return mRepeatCount
            End Get
        End Property
        Public ReadOnly Property DatagramSize() As Integer
            Get
                Return mDatagramSize
            End Get
        End Property
        Public ReadOnly Property TimeoutInSeconds() As Integer
            Get
                Return mTimeoutInSeconds
            End Get
        End Property
        Public ReadOnly Property SourceAddress() As nsEngine.IIPAddress
            Get
                Return mSourceAddress
            End Get
        End Property
        Public ReadOnly Property SourceInterface() As String
            Get
                Return mSourceInterface
            End Get
        End Property
        Public ReadOnly Property SourceType() As SourceTypeEnum
            Get
                Return mSourceType
            End Get
        End Property
        Public ReadOnly Property TypeOfService() As String
            Get
                Return mTypeOfService
            End Get
        End Property
        Public ReadOnly Property SetDFBitInHeader() As Boolean
            Get
                Return mSetDFBitInHeader
            End Get
        End Property
        Public ReadOnly Property ValidateReplyData() As Boolean
            Get
                Return mValidateReplyData
            End Get
        End Property
        Public ReadOnly Property DataPattern() As String
            Get
                Return mDataPattern
            End Get
        End Property
        Public ReadOnly Property IPHeaderOptions() As IPHeaderOptionsEnum
            Get
                Return mIPHeaderOptions
            End Get
        End Property
        Public ReadOnly Property SweepRangeOfSizes() As Boolean
            Get
                Return mSweepRangeOfSizes
            End Get
        End Property
#End Region

#Region "Events"
        Public Event WizardCompleted(ByVal sender As ExtendedPing)
        Public Event InterfaceNameChecked(ByVal sender As Object, ByVal e As InterfaceNameCheckEventArgs)
        Public Event OutputReceived(ByVal sender As Object, ByVal e As OutputReceivedEventArgs)
#End Region

#Region "Ctor"
        Public Sub New()
            MyBase.New()
            ' Thirteen prompts, indices 0 to 12, one per step; the extended section uses indices 6
            ' to 11.
            ReDim mPrompts(12)
            mPrompts(0) = "Protocol [ip]: "
            mPrompts(1) = "Target IP address: "
            mPrompts(2) = "Repeat count [5]: "
            mPrompts(3) = "Datagram size [100]: "
            mPrompts(4) = "Timeout in seconds [2]: "
            mPrompts(5) = "Extended commands [n]: "
            mPrompts(6) = "Source address or interface: "
            mPrompts(7) = "Type of service [0]: "
            mPrompts(8) = "Set DF bit in IP header? [no]: "
            mPrompts(9) = "Validate reply data? [no]: "
            mPrompts(10) = "Data pattern [0xABCD]: "
            mPrompts(11) = "Loose, Strict, Record, Timestamp, Verbose[none]: "
            mPrompts(12) = "Sweep range of sizes [n]: "
            ' Defaults are applied after the prompts, so the properties hold usable values even
            ' for prompts that are skipped or answered blank.
            InitializeValuesToDefault()
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' Returns true when the extended commands were answered with yes.
        ''' </summary>
        Public Function IsExtendedConfigurations() As Boolean
            Return mExtendedCommands
        End Function

        ''' <summary>
        ''' Returns the comma-delimited string of the values specified for the short-hand version of the command.
        ''' </summary>
        <Obsolete("Please use the specific fields going forward. This is only here for backwards-compatibility.")> _
        Public Function ToCommands() As String
            Dim result As String

            ' The target address must be set, since its ToString is called. With all defaults the
            ' text is "IP", the target text, then 5, 100 and 2, each separated by a comma and a
            ' space.
            result = String.Format("{0}, {1}, {2}, {3}, {4}", mProtocol, mTargetIPAddress.ToString, mRepeatCount, mDatagramSize, mTimeoutInSeconds)
            ' The source is appended only when extended commands were accepted and a source was
            ' given. It uses the address text or the interface name, according to mSourceType.
            If mExtendedCommands AndAlso mSourceType <> SourceTypeEnum.Blank Then
                result &= ", " & If(mSourceType = SourceTypeEnum.Address, mSourceAddress.ToString(), mSourceInterface)
            End If
            Return result
        End Function

        Private Sub InitializeValuesToDefault()
            mProtocol = "IP"
            mRepeatCount = 5
            mDatagramSize = 100
            mTimeoutInSeconds = 2
            mExtendedCommands = False
            mSourceType = SourceTypeEnum.Blank
            mTypeOfService = "0"
            mSetDFBitInHeader = False
            mValidateReplyData = False
            mDataPattern = "0xABCD"
            mIPHeaderOptions = IPHeaderOptionsEnum.Verbose
            mSweepRangeOfSizes = False
        End Sub

        Public Overrides Sub ExecuteInput(ByVal pInput As String)
            Dim result As String = String.Empty
            ' The prompt and the raw input are echoed before any validation, so the typed line
            ' appears even when it is rejected.
            RaiseEvent OutputReceived(Me, New OutputReceivedEventArgs(Me.CurrentPrompt & pInput))
            Select Case MyBase.mStepNumber
                Case 0
                    If (Not String.IsNullOrEmpty(pInput)) Then
                        mProtocol = pInput
                    End If
                Case 1
                    ' The IPv6 check is tried only when the input contains a colon; otherwise the
                    ' input must pass the IPv4 check. There is no default target, and a failed
                    ' check repeats the prompt.
                    If (pInput.Contains(":") AndAlso IPv6Address.IsValidAddress(pInput)) Then
                        mTargetIPAddress = New IPv6Address(pInput)
                    ElseIf (IPv4Address.IsValidAddress(pInput)) Then
                        mTargetIPAddress = New IPv4Address(pInput)
                    Else
                        result = "% Bad IP address"
                    End If
                Case 2
                    ' A blank answer keeps the default from InitializeValuesToDefault. Only
                    ' non-blank input is range-checked and then converted with CInt.
                    If Not String.IsNullOrEmpty(pInput) Then
                        If Common.IsNumericRange(pInput, 1, Int32.MaxValue) Then
                            mRepeatCount = CInt(pInput)
                        Else
                            result = "% A decimal number between 1 and 2147483647."
                        End If
                    End If
                Case 3
                    If Not String.IsNullOrEmpty(pInput) Then
                        If Common.IsNumericRange(pInput, 36, 18024) Then
                            mDatagramSize = CInt(pInput)
                        Else
                            result = "% A decimal number between 36 and 18024."
                        End If
                    End If
                Case 4
                    If Not String.IsNullOrEmpty(pInput) Then
                        If Common.IsNumericRange(pInput, 0, 3600) Then
                            mTimeoutInSeconds = CInt(pInput)
                        Else
                            result = "% A decimal number between 0 and 3600."
                        End If
                    End If
                Case 5
                    ' Any answer other than yes, including a blank line, declines the extended
                    ' section. Setting the step to 11 makes the shared increment below land on 12.
                    ' So after "n" the next prompt is the sweep-range question, and steps 6 to 11
                    ' keep their defaults.
                    If Common.IsYesAnswer(pInput) Then
                        mExtendedCommands = True
                    Else
                        mStepNumber = 11
                    End If
                Case 6
                    ' A blank source leaves mSourceType at Blank. Otherwise an IP address is tried
                    ' first, and failing that the text is offered to InterfaceNameChecked
                    ' listeners. The event args start with Validated False, so the name is
                    ' rejected unless a handler sets it to True.
                    If Not String.IsNullOrEmpty(pInput) Then
                        Dim args As InterfaceNameCheckEventArgs
                        If (pInput.Contains(":") AndAlso IPv6Address.IsValidAddress(pInput)) Then
                            mSourceAddress = New IPv6Address(pInput)
                            mSourceType = SourceTypeEnum.Address
                        ElseIf (IPv4Address.IsValidAddress(pInput)) Then
                            mSourceAddress = New IPv4Address(pInput)
                            mSourceType = SourceTypeEnum.Address
                        Else
                            args = New InterfaceNameCheckEventArgs(pInput)
                            RaiseEvent InterfaceNameChecked(Me, args)
                            If (args.Validated) Then
                                mSourceInterface = pInput
                                mSourceType = SourceTypeEnum.Interface
                            Else
                                result = "% Invalid source. Must use IP address or full interface name without spaces (e.g. Serial0/1)"
                            End If
                        End If
                    End If
                Case 7
                    If Not String.IsNullOrEmpty(pInput) Then
                        mTypeOfService = pInput
                    End If
                Case 8
                    ' Unlike step 5, this yes/no prompt rejects answers that are neither yes nor
                    ' no and repeats the step; a blank keeps the current value.
                    If Not String.IsNullOrEmpty(pInput) Then
                        If Common.IsYesAnswer(pInput) Then
                            mSetDFBitInHeader = True
                        ElseIf Common.IsNoAnswer(pInput) Then
                            mSetDFBitInHeader = False
                        Else
                            result = "% Please answer 'yes' or 'no'."
                        End If
                    End If
                Case 9
                    If Not String.IsNullOrEmpty(pInput) Then
                        If Common.IsYesAnswer(pInput) Then
                            mValidateReplyData = True
                        ElseIf Common.IsNoAnswer(pInput) Then
                            mValidateReplyData = False
                        Else
                            result = "% Please answer 'yes' or 'no'."
                        End If
                    End If
                Case 10
                    If Not String.IsNullOrEmpty(pInput) Then
                        ' The pattern is stored exactly as typed, with no format check.
                        mDataPattern = pInput
                    End If
                Case 11
                    mIPHeaderOptions = IPHeaderOptionsEnum.Verbose
                Case 12
                    ' Only a yes answer turns sweeping on. Any other input, blank included, leaves
                    ' it False and still completes the step.
                    If Common.IsYesAnswer(pInput) Then
                        mSweepRangeOfSizes = True
                    End If
            End Select
            ' An empty result means the step succeeded: the step advances, and WizardCompleted is
            ' raised when the base class reports the wizard finished. Otherwise only the error
            ' text is output. The step number is unchanged, so the next input answers the same
            ' prompt again.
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
End Namespace
