' Runs a text-mode, question-by-question setup dialog for a router or switch device type, collects
' the answers and turns them into a configuration command script. The host passes each typed line
' to ExecuteInput. ExecuteInput echoes the line after CurrentPrompt, checks it against the current
' step and records it. It then either re-asks with an error message or moves mStepNumber to the
' next step, printing any text held in mPreMessages for that step. All output goes through the
' ISetupWizardEventHandler callback, which also supplies the host name, interface names and
' interface summary. The interfaces step loops over SetupWizardInterface records with its own
' sub-step counter, and the finish step shows GetCreatedConfiguration's script before
' WizardCompleted ends the dialog.
#Region "Imports"

Imports System.Text

#End Region

Namespace nsEngine
''' <summary>
''' Keeps every answer in fields and uses the base class's mStepNumber and mPrompts as the cursor
''' and question table; the caller keeps calling ExecuteInput until WizardCompleted fires, then
''' reads FinishSelection.
''' </summary>
Public Class SetupWizard
    Inherits ConfigurationWizardBase


#Region "Members"

    ''' <summary>
    ''' Step numbers are both indices into mPrompts and keys into mPreMessages; when a step sets no
    ''' explicit next step the wizard adds one, so this numeric order is the default question order
    ''' and renumbering changes the flow.
    ''' </summary>
    Private Const INITIAL_STEP As Integer = 0
    Private Const BASIC_STEP As Integer = 1
    Private Const SUMMARY_STEP As Integer = 2
    Private Const MANAGEMENT_STEP As Integer = 3
    Private Const HOSTNAME_STEP As Integer = 4
    Private Const SECRET_STEP As Integer = 5
    Private Const PASSWORD_STEP As Integer = 6
    Private Const VTYPASSWORD_STEP As Integer = 7
    Private Const SNMP_STEP As Integer = 8
    Private Const IP_STEP As Integer = 9
    Private Const BRIDGING_STEP As Integer = 10
    Private Const CLNS_STEP As Integer = 11
    Private Const INTERFACES_STEP As Integer = 12
    Private Const CLUSTER_STEP As Integer = 13
    Private Const FINISH_STEP As Integer = 14
    Private Const RELOAD_STEP As Integer = 15

    'Device Type
    Private mDeviceType As SetupWizardDeviceTypeEnum
    ' Callback function
    Private mCallback As ISetupWizardEventHandler

    ''' <summary>
    ''' When True the summary question is skipped, SNMP leads to the management-interface question
    ''' and then straight to interfaces, and the interface list holds only mManagementInterface.
    ''' </summary>
    Private mConfigureBasic As Boolean          'Store the answer to basic step; True for yes, False for no
    Private mEnableSecret As String             'Enable secret
    Private mEnablePassword As String           'Enable password
    Private mHostname As String                 'Hostname
    Private mVirtualTerminalPassword As String  'virtual terminal password
    Private mConfigureSnmp As Boolean           'SNMP configuration
    Private mConfigureBridging As Boolean       'Bridging configuration
    Private mConfigureIP As Boolean             'IP configuration
    Private mConfigureAsCluster As Boolean      'Cluster configuration
    Private mManagementInterface As String      'basic setup mgmt interface (e.g. vlan1, ethernet0, etc.)


    'Text messages that we will show before some prompts.
    Private mPreMessages As Dictionary(Of Integer, String)

    ' Store our last selection, for exit purposes and parser.
    Private mFinishSelection As SetupWizardFinishEnum

    'Interfaces/Vlans that we will ask for attributes
    Private mInterfaces As List(Of SetupWizardInterface)

    ''' <summary>
    ''' Position in mInterfaces during the interfaces step; reaching mInterfaces.Count ends that
    ''' step.
    ''' </summary>
    Private mCurrentInterfaceIndex As Integer
    ''' <summary>
    ''' Which of the five sub-prompts (0 to 4) is being asked for the current interface; after
    ''' sub-step 4 the index moves to the next interface and this returns to 0.
    ''' </summary>
    Private mInterfaceSubStep As Integer
    Private mInterfaceSubPrompts() As String


#End Region ' Members


#Region "Constructors"


    ''' <summary>
    ''' The callback is stored before InitializePrompts runs because the prompt texts read
    ''' IsFirstRun and Hostname from it, and the header is written at once, so the callback must
    ''' already accept output while it is being passed in.
    ''' </summary>
    Public Sub New(ByVal pDeviceType As SetupWizardDeviceTypeEnum, ByVal pCallback As ISetupWizardEventHandler)
        mDeviceType = pDeviceType

        ' A missing callback is rejected here, since every prompt, message and lookup goes through
        ' it.
        If (pCallback Is Nothing) Then
            Throw New System.ArgumentNullException("pCallback")
        End If
        ' Set our callback property
        mCallback = pCallback
        ' Initialize our prompts array
        InitializePrompts()
        ' Initialize our pre-messages
        InitializePrePromptMessages()
        ' Show the header message
        mCallback.OutputReceived(Me, New OutputReceivedEventArgs(vbCrLf & vbCrLf & "         --- System Configuration Dialog ---" & vbCrLf))
    End Sub


#End Region ' Constructors


#Region "Methods"

    Private Sub InitializePrompts()
        ' ReDim 15 gives indices 0 to 15, one slot per step constant; a 'no' at INITIAL_STEP jumps
        ' to mPrompts.Length, which is 16 and lies past every prompt.
        ReDim mPrompts(15)

        ' Initialize prompts
        If mCallback.IsFirstRun = True Then
            mPrompts(INITIAL_STEP) = "Would you like to enter the initial configuration dialog? [yes/no]: "
        Else
            mPrompts(INITIAL_STEP) = "Continue with configuration dialog? [yes/no]: "
        End If
        mPrompts(BASIC_STEP) = "Would you like to enter basic management setup? [yes/no]: "
        mPrompts(SUMMARY_STEP) = "First, would you like to see the current interface summary? [yes]: "
        mPrompts(MANAGEMENT_STEP) = "management network from the above interface summary: "
        ' The bracketed default host name is captured once here; an empty answer later re-reads
        ' mCallback.Hostname at that moment.
        mPrompts(HOSTNAME_STEP) = String.Format("  Enter host name [{0}]: ", mCallback.Hostname)
        mPrompts(SECRET_STEP) = "  Enter enable secret: "
        mPrompts(PASSWORD_STEP) = "  Enter enable password: "
        mPrompts(VTYPASSWORD_STEP) = "  Enter virtual terminal password: "
        mPrompts(SNMP_STEP) = "  Configure SNMP Network Management? [no]: "
        mPrompts(IP_STEP) = "  Configure IP? [no]: "
        mPrompts(BRIDGING_STEP) = "  Configure bridging? [no]: "
        mPrompts(CLNS_STEP) = "  Configure CLNS? [no]: "
        ' While on the interfaces step CurrentPrompt returns entries from mInterfaceSubPrompts
        ' instead of this one.
        mPrompts(INTERFACES_STEP) = "Do you want to configure {0} interface? [yes/no]: "
        mPrompts(CLUSTER_STEP) = "Would you like to enable as a cluster command switch? [yes/no]: "
        ' The bracketed 2 matches the finish handler, which treats an empty answer the same as
        ' '2'.
        mPrompts(FINISH_STEP) = "Enter your selection [2]: "
        mPrompts(RELOAD_STEP) = "Proceed with reload? [confirm]"
        'InitializeInterfaceSubPrompts
        ReDim mInterfaceSubPrompts(4)
        ' Entries 0 and 3 carry a {0} placeholder that CurrentPrompt fills with the interface name
        ' and the current mask; the other entries are returned unchanged.
        mInterfaceSubPrompts(0) = "Do you want to configure {0} interface? [no]: "
        mInterfaceSubPrompts(1) = "  Configure IP on this interface? [no]: "
        mInterfaceSubPrompts(2) = "    IP address for this interface: "
        mInterfaceSubPrompts(3) = "    Subnet mask for this interface [{0}]: "
        mInterfaceSubPrompts(4) = "  Configure IP unnumbered on this interface? [no]: "
    End Sub


    ''' <summary>
    ''' Each entry is printed once when the wizard arrives at that step, just before its prompt.
    ''' MANAGEMENT_STEP's text is an unfinished sentence that its prompt completes, and
    ''' FINISH_STEP's {0} is filled with the created script.
    ''' </summary>
    Private Sub InitializePrePromptMessages()
        ' Pre-initialize prompts
        mPreMessages = New Dictionary(Of Integer, String)
        mPreMessages.Add(BASIC_STEP, _
                 vbCrLf & _
                 "At any point you may enter a question mark '?' for help." & vbCrLf & _
                 "Use ctrl-c to abort configuration dialog at any prompt." & vbCrLf & _
                 "Default settings are in square brackets '[]'." & vbCrLf & _
                 vbCrLf & vbCrLf & _
                 "Basic management setup configures only enough connectivity" & vbCrLf & _
                 "for management of the system, extended setup will ask you" & vbCrLf & _
                 "to configure each interface on the system." & vbCrLf & _
                 vbCrLf)
        mPreMessages.Add(HOSTNAME_STEP, _
                 "Configuring global parameters:" & vbCrLf)
        mPreMessages.Add(SECRET_STEP, _
                 vbCrLf & _
                 "  The enable secret is a password used to protect access to" & vbCrLf & _
                 "  privileged EXEC and configuration modes. This password, after" & vbCrLf & _
                 "  entered, becomes encrypted in the configuration.")
        mPreMessages.Add(PASSWORD_STEP, _
                 vbCrLf & _
                 "  The enable password is used when you do not specify an" & vbCrLf & _
                 "  enable secret password, with some older software versions, and" & vbCrLf & _
                 "  some boot images.")
        mPreMessages.Add(VTYPASSWORD_STEP, _
                 vbCrLf & _
                 "  The virtual terminal password is used to protect" & vbCrLf & _
                 "  access to the router over a network interface.")
        ' Ends without a line break so the management prompt continues the sentence; ExecuteInput
        ' reprints it after an invalid interface name for the same reason.
        mPreMessages.Add(MANAGEMENT_STEP, _
                 vbCrLf & _
                 "Enter interface name used to connect to the")
        mPreMessages.Add(INTERFACES_STEP, _
                 vbCrLf & _
                 "Configuring interface parameters:" & vbCrLf & vbCrLf)
        ' The three listed choices map to the answers '0', '1' and '2' in ExecuteInput's
        ' FINISH_STEP case.
        mPreMessages.Add(FINISH_STEP, _
                 vbCrLf & _
                 "The following configuration command script was created:" & vbCrLf & vbCrLf & _
                 "{0}" & vbCrLf & vbCrLf & _
                 "[0] Go to the IOS command prompt without saving this config." & vbCrLf & _
                 "[1] Return back to the setup without saving this config." & vbCrLf & _
                 "[2] Save this configuration to nvram and exit." & vbCrLf)
        ' Shown after choosing to save, ahead of the reload confirmation prompt.
        mPreMessages.Add(RELOAD_STEP, "Building configuration..." & vbCrLf & _
                 "[OK]")

    End Sub

    ''' <summary>
    ''' Builds the command script from the stored answers, one command per line ending in vbCrLf and
    ''' closing with 'end'. With pEncryptPasswordDisplay True the secret line shows a fixed literal
    ''' instead of mEnableSecret, which is how the finish summary displays it; the enable and vty
    ''' passwords are written as entered in both modes.
    ''' </summary>
    Public Function GetCreatedConfiguration(Optional ByVal pEncryptPasswordDisplay As Boolean = False) As String
        Dim sb As New System.Text.StringBuilder
        Dim i As SetupWizardInterface

        sb.Append("hostname " & mHostname & vbCrLf)
        If pEncryptPasswordDisplay = True Then
            sb.Append("enable secret 5 " & "$sdf$6978yhg$jnb76sd" & vbCrLf)
        Else
            sb.Append("enable secret 5 " & mEnableSecret & vbCrLf)
        End If
        sb.Append("enable password " & mEnablePassword & vbCrLf)

        sb.Append("line vty 0 15" & vbCrLf)
        sb.Append("login" & vbCrLf)
        sb.Append("password " & mVirtualTerminalPassword & vbCrLf)

        If Not mConfigureSnmp Then sb.Append("no snmp-server" & vbCrLf)


        ' IP routing: a switch with IP configured gets 'ip-routing', a router with IP configured
        ' gets no line, and either type without IP gets 'no ip-routing'.
        If mConfigureIP = True And mDeviceType = SetupWizardDeviceTypeEnum.Switch Then
            sb.Append("!" & vbCrLf & "ip-routing" & vbCrLf)
        ElseIf mConfigureIP = False Then
            sb.Append("!" & vbCrLf & "no ip-routing" & vbCrLf)
        End If

        ' Only switches write the bridge line, and only when bridging was declined or left at its
        ' default.
        If mDeviceType = SetupWizardDeviceTypeEnum.Switch AndAlso mConfigureBridging = False Then
            sb.Append("no bridge 1" & vbCrLf)
        End If

        ' mInterfaces is created only when the wizard enters the interfaces step, so this loop
        ' needs that step to have been reached; each interface gets a separator and a header line.
        For Each i In mInterfaces
            sb.Append("!" & vbCrLf)
            sb.Append("interface " & i.Name & vbCrLf)
            ' Routers get shutdown and address lines on every interface; switches get them only
            ' for names whose first character equals 'V', so 'Vlan1' gets them while
            ' 'FastEthernet0/1' gets only its header.
            If (mDeviceType = SetupWizardDeviceTypeEnum.Router) OrElse (mDeviceType = SetupWizardDeviceTypeEnum.Switch And Left(i.Name, 1) = "V") Then
                ' Interfaces declined at sub-step 0 stay disabled and are shut down.
                If i.Enabled = False Then sb.Append("shutdown" & vbCrLf)
                If i.ConfigureIP Then
                    ' ConfigureIP becomes True only after a yes at sub-step 1, and the following
                    ' sub-steps reject an empty address and, for IPv6, an empty mask, so IP and
                    ' Mask are both set for any interface that got past them.
                    sb.Append(String.Format("ip address {0} {1}", i.IP.ToString_Renamed, i.Mask.ToString_Renamed) & vbCrLf)
                Else
                    sb.Append("no ip address" & vbCrLf)
                End If
            End If
        Next i

        sb.Append("!" & vbCrLf & "end")

        Return sb.ToString
    End Function


    ''' <summary>
    ''' Builds the interface list each time the wizard enters the interfaces step, replacing any
    ''' earlier list. Basic setup configures only the management interface chosen earlier; otherwise
    ''' every name the callback returns is asked about, in the callback's order.
    ''' </summary>
    Private Sub InitializeInterfaceSubSteps()
        Dim intList As List(Of String)
        Dim j As String

        mInterfaces = New List(Of SetupWizardInterface)

        If mConfigureBasic Then
            mInterfaces.Add(New SetupWizardInterface(mManagementInterface))
        Else
            intList = mCallback.GetInterfaceNameList

            For Each j In intList
                mInterfaces.Add(New SetupWizardInterface(j))
            Next
        End If

    End Sub


    ''' <summary>
    ''' Used by the finish and reload steps for early exits; each caller sets mFinishSelection first
    ''' and returns right after, so no step-advance logic runs.
    ''' </summary>
    Private Sub ExitSetupWizard()
        ' We are done, show a closing message and stop the setup.
        mCallback.OutputReceived(Me, New OutputReceivedEventArgs("% You can enter the setup, by typing setup at IOS command prompt"))
        RaiseEvent WizardCompleted(Me)
    End Sub


    ''' <summary>
    ''' Prints the classful summary line after a mask is accepted or defaulted. Subnet bits are the
    ''' mask's Slash minus the Slash of the address's classful mask, so a classful mask of 8 with an
    ''' entered Slash of 24 is reported as 16 subnet bits, mask /24.
    ''' </summary>
    Private Sub OutputInterfaceIPInfo(ByVal pInterface As SetupWizardInterface)
        With pInterface
            mCallback.OutputReceived(Me, New OutputReceivedEventArgs _
                  (String.Format("    Class {0} network is {1}, {2} subnet bits; mask is /{3}", _
                  ip_routines.Return_Class(.IP.ToString_Renamed), _
                  ip_routines.get_classful_network(.IP.ToString_Renamed), _
                  (.Mask.Slash - ip_routines.Return_Subnet_Slash(ip_routines.get_classful_mask(.IP.ToString_Renamed))).ToString, .Mask.Slash.ToString)))
        End With
    End Sub


    ''' <summary>
    ''' During the interfaces step the prompt comes from the sub-prompt table for the current
    ''' interface; every other step uses the base class's prompt.
    ''' </summary>
    Public Overrides ReadOnly Property CurrentPrompt() As String
        Get
            If mStepNumber = INTERFACES_STEP Then
                If mInterfaceSubStep = 0 Then
                    Return String.Format(mInterfaceSubPrompts(mInterfaceSubStep), mInterfaces.Item(mCurrentInterfaceIndex).Name)
                ElseIf mInterfaceSubStep = 3 Then
                    ' Mask is Nothing after an IPv6 address, so the brackets are empty; after an
                    ' IPv4 address they show its default class mask.
                    Return String.Format(mInterfaceSubPrompts(mInterfaceSubStep), If(mInterfaces.Item(mCurrentInterfaceIndex).Mask Is Nothing, String.Empty, mInterfaces.Item(mCurrentInterfaceIndex).Mask.ToString_Renamed))
                Else
                    Return mInterfaceSubPrompts(mInterfaceSubStep)
                End If
            Else
                Return MyBase.CurrentPrompt
            End If
        End Get
    End Property

    ''' <summary>
    ''' Handles one line of input for the current step. Each case records the answer, sets nextstep
    ''' to jump elsewhere, or sets message. A non-empty message is printed and leaves the step
    ''' unchanged, so the same prompt is asked again.
    ''' </summary>
    Public Overrides Sub ExecuteInput(ByVal pInput As String)
        Dim message As String = String.Empty
        ' -1 means no jump: the step simply advances by one.
        Dim nextstep As Integer = -1

        ' Overwrite CurrentPrompt, for new line
        mCallback.OutputReceived(Me, New OutputReceivedEventArgs(Me.CurrentPrompt & pInput))

        'If the input is invalid, output error message and ask the question again
        Select Case mStepNumber
            Case INITIAL_STEP
                If Common.IsNoAnswer(pInput) = True Then
                    ' A 'no' sets the step to mPrompts.Length, and the common advance below adds
                    ' one more, leaving the wizard beyond its last prompt.
                    mStepNumber = mPrompts.Length
                ElseIf Common.IsYesAnswer(pInput) = False Then
                    message = "% Please answer 'yes' or 'no'."
                End If
            Case BASIC_STEP
                ' Yes skips the summary and management questions at this point, because the
                ' management interface is asked later, after SNMP; no falls through to the summary
                ' step.
                If Common.IsYesAnswer(pInput) = True Then
                    mConfigureBasic = True
                    nextstep = HOSTNAME_STEP
                ElseIf Common.IsNoAnswer(pInput) = False Then
                    message = "% Please answer 'yes' or 'no'."
                End If
            Case SUMMARY_STEP
                ' Yes or an empty answer shows the summary, 'no' skips it and anything else is an
                ' error; every valid answer leads to the host name step.
                If Common.IsYesAnswer(pInput) = False AndAlso Not String.IsNullOrEmpty(pInput) Then
                    If Common.IsNoAnswer(pInput) = False Then
                        message = "% Please answer 'yes' or 'no'."
                    End If
                Else
                    mCallback.OutputReceived(Me, New OutputReceivedEventArgs(mCallback.GetInterfaceSummary))
                End If
                nextstep = HOSTNAME_STEP
            Case MANAGEMENT_STEP
                ' Both branches lead to INTERFACES_STEP, but the jump takes effect only when the
                ' name was accepted and no message is set.
                If mCallback.IsInterfaceNameValid(pInput) Then
                    mManagementInterface = pInput
                    nextstep = INTERFACES_STEP
                Else
                    message = "Invalid interface"
                End If
                nextstep = INTERFACES_STEP
            Case HOSTNAME_STEP
                ' An empty host name keeps the callback's current name.
                If Not String.IsNullOrEmpty(pInput) Then
                    mHostname = pInput
                Else
                    mHostname = mCallback.Hostname
                End If
            Case SECRET_STEP
                ' Secrets and passwords have no default; empty input is rejected and re-asked.
                If Not String.IsNullOrEmpty(pInput) Then
                    mEnableSecret = pInput
                Else
                    message = "% No defaulting allowed"
                End If
            Case PASSWORD_STEP
                If Not String.IsNullOrEmpty(pInput) Then
                    ' The enable password must differ from the stored secret; typing the same text
                    ' as the secret re-asks this question.
                    If pInput <> mEnableSecret Then
                        mEnablePassword = pInput
                    Else
                        message = "% Please choose a password different than the enable secret."
                    End If
                Else
                    message = "% No defaulting allowed"
                End If
            Case VTYPASSWORD_STEP
                If Not String.IsNullOrEmpty(pInput) Then
                    mVirtualTerminalPassword = pInput
                Else
                    message = "% No defaulting allowed"
                End If
            Case SNMP_STEP
                ' Empty input means the bracketed default 'no', so the flag keeps its initial
                ' False.
                If Not String.IsNullOrEmpty(pInput) Then
                    If Common.IsYesAnswer(pInput) = True Then
                        mConfigureSnmp = True
                    ElseIf Common.IsNoAnswer(pInput) = False Then
                        message = "% Please answer 'yes' or 'no'."
                    End If
                End If
                ' The summary is printed and the jump chosen even when the answer was invalid; the
                ' jump is then ignored because message is set, so each retry in basic mode prints
                ' the summary again.
                If mConfigureBasic Then
                    Dim sb As String = vbCrLf & "Current interface summary" & vbCrLf & vbCrLf
                    sb &= mCallback.GetInterfaceSummary & vbCrLf
                    mCallback.OutputReceived(Me, New OutputReceivedEventArgs(sb))
                    nextstep = MANAGEMENT_STEP
                Else
                    ' A switch jumps to IP_STEP, which is also SNMP_STEP plus one, so a router
                    ' reaches the same step through the default advance.
                    If mDeviceType = SetupWizardDeviceTypeEnum.Switch Then
                        nextstep = IP_STEP
                    End If
                End If
            Case IP_STEP
                ' As with SNMP, empty input keeps the default 'no'.
                If Not String.IsNullOrEmpty(pInput) Then
                    If Common.IsYesAnswer(pInput) = True Then
                        mConfigureIP = True
                    ElseIf Common.IsNoAnswer(pInput) = False Then
                        message = "% Please answer 'yes' or 'no'."
                    End If
                End If
            Case BRIDGING_STEP
                If Not String.IsNullOrEmpty(pInput) Then
                    If Common.IsYesAnswer(pInput) = True Then
                        mConfigureBridging = True
                    ElseIf Common.IsNoAnswer(pInput) = False Then
                        message = "% Please answer 'yes' or 'no'."
                    End If
                End If
            ' Answers here are handled per sub-step. Setting mInterfaceSubStep to 4 makes the
            ' advance code below treat the interface as finished and move to the next one without
            ' asking the unnumbered question.
            Case INTERFACES_STEP
                Select Case mInterfaceSubStep
                    Case 0
                        ' An empty answer or 'no' leaves the interface disabled.
                        If Common.IsNoAnswer(pInput) = False AndAlso Not String.IsNullOrEmpty(pInput) Then
                            If Common.IsYesAnswer(pInput) = True Then
                                mInterfaces.Item(mCurrentInterfaceIndex).Enabled = True
                            Else
                                message = "% Please answer 'yes' or 'no'."
                            End If
                        Else
                            mInterfaceSubStep = 4  '<-- Skip to the end
                        End If
                    Case 1
                        If Common.IsNoAnswer(pInput) = False AndAlso Not String.IsNullOrEmpty(pInput) Then
                            If Common.IsYesAnswer(pInput) = True Then
                                mInterfaces.Item(mCurrentInterfaceIndex).ConfigureIP = True
                            Else
                                message = "% Please answer 'yes' or 'no'."
                            End If
                        Else
                            mInterfaceSubStep = 4  '<-- Skip to the end
                        End If
                    Case 2
                        ' Input containing a colon is tried as IPv6 first; anything failing that
                        ' falls to the IPv4 check. Only IPv4 gets a default mask, derived from its
                        ' address class, which the next prompt then offers in brackets.
                        If pInput.Contains(":") AndAlso IPv6Address.IsValidAddress(pInput) Then
                            ' Set IP address
                            mInterfaces.Item(mCurrentInterfaceIndex).IP = New IPv6Address(pInput)
                        ElseIf IPv4Address.IsValidAddress(pInput) Then
                            ' Set IP address
                            mInterfaces.Item(mCurrentInterfaceIndex).IP = New IPv4Address(pInput)
                            ' ...and assign default class mask
                            mInterfaces.Item(mCurrentInterfaceIndex).Mask = New IPv4Mask(CInt(ip_routines.Return_Subnet_Slash(ip_routines.get_classful_mask(mInterfaces.Item(mCurrentInterfaceIndex).IP.ToString_Renamed))))
                        Else
                            message = "% Bad IP address"
                        End If
                    Case 3
                        ' A typed mask is read as an IPv6 prefix length only for an IPv6 address
                        ' with numeric input; otherwise it goes through
                        ' ip_routines.Return_Subnet_Slash and must pass IPv4Mask.IsValidMask. An
                        ' empty answer keeps the IPv4 default mask.
                        If Not String.IsNullOrEmpty(pInput) Then
                            ' Set our subnet mask
                            If TypeOf mInterfaces.Item(mCurrentInterfaceIndex).IP Is IPv6Address AndAlso IsNumeric(pInput) AndAlso IPv6Mask.IsValidMask(CInt(pInput)) Then
                                mInterfaces.Item(mCurrentInterfaceIndex).Mask = New IPv6Mask(CInt(pInput))
                                OutputInterfaceIPInfo(mInterfaces.Item(mCurrentInterfaceIndex))
                            ElseIf IPv4Mask.IsValidMask(ip_routines.Return_Subnet_Slash(pInput)) Then
                                mInterfaces.Item(mCurrentInterfaceIndex).Mask = New IPv4Mask(ip_routines.Return_Subnet_Slash(pInput))
                                OutputInterfaceIPInfo(mInterfaces.Item(mCurrentInterfaceIndex))
                            Else
                                message = "% Bad subnet mask"
                            End If
                        ElseIf mInterfaces.Item(mCurrentInterfaceIndex).Mask Is Nothing Then
                            ' An IPv6 address has no class mask to default to.
                            message = "% Bad subnet mask"
                        Else
                            ' Default to class mask.
                            OutputInterfaceIPInfo(mInterfaces.Item(mCurrentInterfaceIndex))
                        End If
                    ' Yes sets unnumbered, an empty answer or 'no' clears it, and anything else is
                    ' re-asked; a valid answer here moves on to the next interface.
                    Case 4
                        If Common.IsYesAnswer(pInput) = True Then
                            mInterfaces.Item(mCurrentInterfaceIndex).ConfigureIPUnnumbered = True
                        ElseIf Common.IsNoAnswer(pInput) = False AndAlso Not String.IsNullOrEmpty(pInput) Then
                            message = "% Please answer 'yes' or 'no'."
                        Else
                            mInterfaces.Item(mCurrentInterfaceIndex).ConfigureIPUnnumbered = False
                        End If
                End Select
            Case CLUSTER_STEP
                ' Empty input keeps the default of not enabling cluster mode.
                If Not String.IsNullOrEmpty(pInput) Then
                    If Common.IsYesAnswer(pInput) Then
                        mConfigureAsCluster = True
                    ElseIf Common.IsNoAnswer(pInput) = False Then
                        message = "% Please answer 'yes' or 'no'."
                    End If
                End If
            Case FINISH_STEP
                ' '0' and '1' end the wizard at once through ExitSetupWizard and return before the
                ' step-advance code; only the recorded FinishSelection tells the caller which was
                ' chosen.
                If pInput = "0" Then
                    mFinishSelection = SetupWizardFinishEnum.ExitWithoutSave
                    ' Exit without saving.
                    ExitSetupWizard()
                    Exit Sub
                ElseIf pInput = "1" Then
                    ' Exit without saving and start from begining.
                    mFinishSelection = SetupWizardFinishEnum.RestartWithoutSave
                    ExitSetupWizard()
                    Exit Sub
                ElseIf pInput <> "2" AndAlso Not String.IsNullOrEmpty(pInput) Then
                    message = "% Bad answer"
                Else
                    mFinishSelection = SetupWizardFinishEnum.SaveAndExit
                    ' Force save.
                End If
            Case RELOAD_STEP
                ' An empty answer or 'confirm' proceeds; any other text exits without saving and
                ' overwrites the SaveAndExit chosen at the finish step.
                If Not String.IsNullOrEmpty(pInput) Then
                    If pInput <> "confirm" Then
                        mFinishSelection = SetupWizardFinishEnum.ExitWithoutSave
                        ExitSetupWizard()
                        Exit Sub
                    End If
                End If
        End Select

        ' Everything is fine, go to next step.
        If String.IsNullOrEmpty(message) Then
            ' On the interfaces step the cursor moves within mInterfaces rather than mStepNumber:
            ' sub-step 4 wraps to the next interface and sub-step 0, the others go to the next
            ' sub-step.
            If mStepNumber = INTERFACES_STEP Then
                'We need to check each interface
                If mInterfaceSubStep = 4 Then
                    mInterfaceSubStep = 0
                    mCurrentInterfaceIndex += 1
                Else
                    mInterfaceSubStep += 1
                End If
                ' After the last interface mStepNumber leaves INTERFACES_STEP, so the block below
                ' applies the jump chosen next: switches go to the cluster question, routers
                ' straight to the finish step. With two interfaces, finishing the second sets the
                ' index to 2 and ends the loop; while interfaces remain, mStepNumber stays put and
                ' that block is skipped.
                If mCurrentInterfaceIndex >= mInterfaces.Count Then
                    'We have checked all interfaces, exit subloop
                    mStepNumber += 1
                End If
                If mDeviceType = SetupWizardDeviceTypeEnum.Switch Then
                    nextstep = CLUSTER_STEP
                Else
                    nextstep = FINISH_STEP
                End If
            End If
            If mStepNumber <> INTERFACES_STEP Then
                If nextstep <> -1 Then
                    mStepNumber = nextstep
                Else
                    mStepNumber += 1
                End If

                ' Entering the interfaces step, by jump or by advance, builds the interface list
                ' before its first prompt reads it.
                If mStepNumber = INTERFACES_STEP Then
                    InitializeInterfaceSubSteps()
                End If

                If mPreMessages.ContainsKey(mStepNumber) Then
                    ' The finish text embeds the script with the secret masked.
                    If mStepNumber = FINISH_STEP Then
                        mCallback.OutputReceived(Me, New OutputReceivedEventArgs(String.Format(mPreMessages.Item(mStepNumber), GetCreatedConfiguration(True))))
                    Else
                        mCallback.OutputReceived(Me, New OutputReceivedEventArgs(mPreMessages.Item(mStepNumber)))
                    End If
                End If
                ' After an ordinary advance the base class's IsFinished decides whether the dialog
                ' has ended; the early exits raise the event through ExitSetupWizard instead.
                If Me.IsFinished = True Then
                    RaiseEvent WizardCompleted(Me)
                End If
            End If
        Else
            mCallback.OutputReceived(Me, New OutputReceivedEventArgs(message))
            ' The management pre-message is reprinted after an error because its prompt alone is
            ' an incomplete sentence.
            If mStepNumber = MANAGEMENT_STEP Then
                mCallback.OutputReceived(Me, New OutputReceivedEventArgs(mPreMessages.Item(mStepNumber)))
            End If
        End If

    End Sub


#End Region


#Region "Events"


    ''' <summary>
    ''' Raised when the wizard ends, either after a normal advance or through ExitSetupWizard; a
    ''' handler can read FinishSelection to learn the outcome.
    ''' </summary>
    Public Event WizardCompleted(ByVal sender As SetupWizard)


#End Region


#Region "Properties"


    ''' <summary>
    ''' Stays at ExitWithoutSave, the enum's zero value, until a finish or reload answer sets it.
    ''' </summary>
    Public ReadOnly Property FinishSelection() As SetupWizardFinishEnum
        Get
            Return mFinishSelection
        End Get
    End Property

#End Region


    ''' <summary>
    ''' Holds the per-interface answers collected during the interfaces step, which
    ''' GetCreatedConfiguration reads back.
    ''' </summary>
    Private Class SetupWizardInterface

#Region "Members"

        Private _Name As String
        Private _ConfigureIP As Boolean
        Private _IP As IIPAddress
        Private _Mask As IIPSubnetMask
        Private _ConfigureIPUnnumbered As Boolean
        Private _OperateInFullDuplex As Boolean
        Private _Use100BaseTx As Boolean
        Private _Enabled As Boolean

#End Region ' Members

#Region "Properties"

        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
            End Set
        End Property

        Public Property ConfigureIP() As Boolean
            Get
                Return _ConfigureIP
            End Get
            Set(value As Boolean)
                _ConfigureIP = value
            End Set
        End Property

        Public Property IP() As IIPAddress
            Get
                Return _IP
            End Get
            Set(value As IIPAddress)
                _IP = value
            End Set
        End Property

        Public Property Mask() As IIPSubnetMask
            Get
                Return _Mask
            End Get
            Set(value As IIPSubnetMask)
                _Mask = value
            End Set
        End Property

        Public Property ConfigureIPUnnumbered() As Boolean
            Get
                Return _ConfigureIPUnnumbered
            End Get
            Set(value As Boolean)
                _ConfigureIPUnnumbered = value
            End Set
        End Property

        Public Property OperateInFullDuplex() As Boolean
            Get
                Return _OperateInFullDuplex
            End Get
            Set(value As Boolean)
                _OperateInFullDuplex = value
            End Set
        End Property

        Public Property Use100BaseTx() As Boolean
            Get
                Return _Use100BaseTx
            End Get
            Set(value As Boolean)
                _Use100BaseTx = value
            End Set
        End Property

        Public Property Enabled() As Boolean
            Get
                Return _Enabled
            End Get
            Set(value As Boolean)
                _Enabled = value
            End Set
        End Property
#End Region ' Properties

#Region "Constructors"


        ''' <summary>
        ''' New interfaces start disabled with no IP and not unnumbered, so a declined interface
        ''' yields 'shutdown' and 'no ip address' wherever those lines are written.
        ''' </summary>
        Public Sub New(ByVal pName As String)
            Me.Name = pName
            Me.ConfigureIP = False
            Me.ConfigureIPUnnumbered = False
            Me.OperateInFullDuplex = False
            Me.Use100BaseTx = True
            Me.Enabled = False
        End Sub


#End Region

    End Class

    ''' <summary>
    ''' The device type changes the jump after SNMP, the step after the interfaces, and which
    ''' ip-routing, bridge and interface lines are written.
    ''' </summary>
    Public Enum SetupWizardDeviceTypeEnum
        Router = 0
        [Switch] = 1
    End Enum

    ''' <summary>
    ''' The numeric values match the '0', '1' and '2' choices printed at the finish step.
    ''' </summary>
    Public Enum SetupWizardFinishEnum
        ExitWithoutSave = 0
        RestartWithoutSave = 1
        SaveAndExit = 2
    End Enum
End Class
End Namespace
