Namespace nsEngine
    ''' <summary>
    ''' Defines a wizard for interactively entering the information to copy in or out.
    ''' </summary>
    Public Class CopyTftp
        Inherits ConfigurationWizardBase

#Region "Enums"
        ''' <summary>
        ''' Direction of the copy either source or destination.
        ''' </summary>
        Public Enum CopyTftpDirectionEnum
            ''' <summary>
            ''' The filename is the source
            ''' </summary>
            Source
            ''' <summary>
            ''' The filename is the destination
            ''' </summary>
            Destination
        End Enum
#End Region

#Region "Fields"
        Private mCopyDirection As CopyTftpDirectionEnum
        Private mFilename As String
        Private mHostAddress As IIPAddress
        Private mHostname As String
        Private mHostType As nsEngine.HostTypeEnum

#End Region

#Region "Properties"
        ''' <summary>
        ''' Returns the name of the file for the source or the name of the to be created file when the direction is a destination file.
        ''' </summary>
        Public ReadOnly Property Filename() As String
            Get
                Return mFilename
            End Get
        End Property

        ''' <summary>
        ''' Returns the IP adress of the TFTP server.
        ''' </summary>
        Public ReadOnly Property HostAddress() As IIPAddress
            Get
                Return mHostAddress
            End Get
        End Property

        ''' <summary>
        ''' Returns the name of the TFTP server.
        ''' </summary>
        Public ReadOnly Property Hostname() As String
            Get
                Return mHostname
            End Get
        End Property

        Public ReadOnly Property HostType() As HostTypeEnum
            Get
                Return mHostType
            End Get
        End Property

        ''' <summary>
        ''' Returns the direction of the copy, either source or destination.
        ''' </summary>
        Public ReadOnly Property CopyDirection() As CopyTftpDirectionEnum
            Get
                Return mCopyDirection
            End Get
        End Property
#End Region

#Region "Events"
        ''' <summary>
        ''' Raised when the wizard is completed.
        ''' </summary>
        Public Event WizardCompleted(ByVal sender As CopyTftp)

        ''' <summary>
        ''' Rasised when output can be received from the wizard.
        ''' </summary>
        Public Event OutputReceived(ByVal sender As Object, ByVal e As OutputReceivedEventArgs)
#End Region

#Region "Ctor"
        ''' <summary>
        ''' Two prompts: the host first, then the file name. The file name default depends on the
        ''' direction.
        ''' </summary>
        Public Sub New(ByVal pDirection As CopyTftpDirectionEnum)
            MyBase.New()
            mCopyDirection = pDirection
            ReDim mPrompts(1)
            mPrompts(0) = "Address or name of remote host []? "
            If (mCopyDirection = CopyTftpDirectionEnum.Destination) Then
                mPrompts(1) = "Destination filename [temp.rtr]? "
                ' Only the destination direction has a default name. A blank answer at step 1
                ' keeps "temp.rtr".
                mFilename = "temp.rtr"
            Else
                mPrompts(1) = "Source filename []? "
            End If
        End Sub
#End Region

#Region "Methods"
        Public Overrides Sub ExecuteInput(ByVal pInput As String)
            Dim result As String = String.Empty
            RaiseEvent OutputReceived(Me, New OutputReceivedEventArgs(Me.CurrentPrompt & pInput))
            Select Case mStepNumber
                Case 0
                    ' The ":" check sends only colon-containing text to the IPv6 parser.
                    ' Everything else is tried as IPv4. Names are not resolved, so any non-address
                    ' input is rejected here.
                    If (pInput.Contains(":") AndAlso IPv6Address.IsValidAddress(pInput)) Then
                        mHostAddress = New IPv6Address(pInput)
                        mHostType = HostTypeEnum.Address
                    ElseIf (IPv4Address.IsValidAddress(pInput)) Then
                        mHostAddress = New IPv4Address(pInput)
                        mHostType = HostTypeEnum.Address
                    Else
                        result = "% Bad address or host name"
                    End If
                Case 1
                    ' A source file has no default, so a blank name is an error and step 1
                    ' repeats. For a destination, a blank answer keeps the default.
                    If (mCopyDirection = CopyTftpDirectionEnum.Source AndAlso String.IsNullOrEmpty(pInput)) Then
                        result = "% Error parsing filename"
                    Else
                        If Not String.IsNullOrEmpty(pInput) Then
                            mFilename = pInput
                        End If
                    End If
            End Select
            ' The step advances only on success. WizardCompleted is raised once the last prompt
            ' has been answered without error.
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
