Namespace NetSim.AutomatedRegressionTester.ViewModel
    ''' <summary>
    ''' A view model for the 'Ping' command, with a destination, an expected result, retries and a
    ''' time limit.
    ''' </summary>
    Public Class RecordPingViewModel
        Inherits RecordRepeatableCommandViewModel
        Implements ICommandRecorder

#Region "Member Variables"

        ''' <summary>
        ''' Ping command used to generate command in view.
        ''' </summary>
        Private mCommand As PingCommand
        ''' <summary>
        ''' Index of the device to which the ping command is given.
        ''' </summary>
        Private mDeviceIndex As String
        ''' <summary>
        ''' Destination of the ping command given to the device.
        ''' </summary>
        Private mDestination As String
        ''' <summary>
        ''' Collection of possible results of the ping command.
        ''' </summary>
        Private mPossibleResults As List(Of String)
        ''' <summary>
        ''' Expected result of the ping command.
        ''' </summary>
        Private mExpectedResult As String

#End Region

#Region "Properties"

        ''' <summary>
        ''' Index of the device to which this command is given.
        ''' </summary>
        Public ReadOnly Property DeviceIndex() As String
            Get
                Return mDeviceIndex
            End Get
        End Property

        ''' <summary>
        ''' Destination of the ping command given to the device.
        ''' </summary>
        Public Property Destination() As String
            Get
                Return mDestination
            End Get
            Set(ByVal value As String)
                ' A change is raised only when the value really differs, so setting the same
                ' destination again does nothing.
                If value <> mDestination Then
                    mDestination = value
                    NotifyPropertyChanged("Destination")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Collection of the possible results of the ping command.
        ''' </summary>
        Public ReadOnly Property PossibleResults() As List(Of String)
            Get
                Return mPossibleResults
            End Get
        End Property

        ''' <summary>
        ''' Expected result of the ping command.
        ''' </summary>
        Public Property ExpectedResult() As String
            Get
                Return mExpectedResult
            End Get
            Set(ByVal value As String)
                If value <> mExpectedResult Then
                    mExpectedResult = value
                    NotifyPropertyChanged("ExpectedResult")
                End If
            End Set
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Creates a new instance of the ping view model with the specified ping command.
        ''' </summary>
        ''' <param name="pCommand">Command of ping used.</param>
        Public Sub New(ByVal pCommand As PingCommand)
            mCommand = pCommand

            mDeviceIndex = pCommand.DeviceID.ToString
            mDestination = pCommand.PingDestination
            ' The base constructor has already put in the defaults "3" and "15"; these lines
            ' replace them with the command's own values.
            Me.RetryAttempts = pCommand.PingRetries.ToString
            Me.SecondsToConverge = pCommand.SecondsToConverge.ToString
            ' This sets the expected result to "Success"; the next line puts back the command's
            ' own expected result, unless it has none yet (a new ping).
            InitializeValuesToDefault()
            If pCommand.ExpectedResult <> PingCommand.PingResultType.None Then mExpectedResult = pCommand.ExpectedResult.ToString
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Initializes all the values to the default value.
        ''' </summary>
        Private Sub InitializeValuesToDefault()
            ' These strings must match the Case labels in GetCommandRecord exactly. A new entry
            ' needs a new case there too.
            mPossibleResults = New List(Of String)
            mPossibleResults.Add("Unreachable")
            mPossibleResults.Add("Success")
            mPossibleResults.Add("Failure")
            mPossibleResults.Add("Unrecognized")

            mExpectedResult = "Success"
        End Sub

        ''' <summary>
        ''' Returns whether or not the destination is valid.
        ''' </summary>
        ''' <returns>True if the destination is valid; false otherwise.</returns>
        Private Function IsDestinationValid() As Boolean
            ' Only emptiness is checked; the address is not parsed.
            Return Not String.IsNullOrEmpty(mDestination)
        End Function

        ''' <summary>
        ''' Returns the command execution chain yielded from this view model.
        ''' </summary>
        ''' <returns>The filled Ping command.</returns>
        ''' <exception cref="Exception">If the command is not valid.</exception>
        Public Function GetCommandRecord() As BaseCommand Implements ICommandRecorder.GetCommandRecord
            ' An invalid record throws rather than returning Nothing.
            If Me.IsValidCommand() Then
                Dim answer As New PingCommand(CInt(Me.mDeviceIndex), Me.mDestination)
                answer.PingRetries = CInt(Me.RetryAttempts)
                answer.SecondsToConverge = CInt(Me.SecondsToConverge)
                ' There is no Case Else. Any other text leaves ExpectedResult as the PingCommand
                ' constructor set it.
                Select Case mExpectedResult
                    Case "Unreachable"
                        answer.ExpectedResult = PingCommand.PingResultType.Unreachable
                        Exit Select
                    Case "Success"
                        answer.ExpectedResult = PingCommand.PingResultType.Success
                        Exit Select
                    Case "Failure"
                        answer.ExpectedResult = PingCommand.PingResultType.Failure
                        Exit Select
                    Case "Unrecognized"
                        answer.ExpectedResult = PingCommand.PingResultType.Unrecognized
                        Exit Select
                End Select

                Return answer
            Else
                Throw New Exception("Command record is not valid.")
            End If
        End Function

        ''' <summary>
        ''' Returns whether or not the Command Record of this viewmodel represents a valid command.
        ''' </summary>
        ''' <returns>True if the command data is valid; false otherwise.</returns>
        Public Function IsValidCommand() As Boolean Implements ICommandRecorder.IsValidCommand
            ' AndAlso stops at the first failing check, so the time limit is checked before the
            ' destination.
            Return Me.IsSecondsToConvergeValid AndAlso Me.IsDestinationValid()
        End Function

#End Region

    End Class
End Namespace
