Namespace NetSim.AutomatedRegressionTester.ViewModel
    ''' <summary>
    ''' A view model for the 'Instant Debug' command.
    ''' </summary>
    ''' <remarks>Modeled after 'PingViewModel.vb'.</remarks>
    Public Class RecordInstantDebugCommandViewModel
        Inherits RecordDelayedDebugCommandViewModel

#Region "Properties"

        ''' <summary>
        ''' The message to be displayed.
        ''' </summary>
        Public Property Text As String

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Creates a new instance of the instant debug view model.
        ''' </summary>
        ''' <param name="command">Command of instant debug used.</param>
        Public Sub New(command As InstantDebugCommand)
            ' The base constructor takes the command, so the device, time limit and matches are
            ' set up there.
            MyBase.New(command)
            Me.Text = command.Text
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Returns the command execution chain yielded from this view model.
        ''' </summary>
        ''' <returns>The filled InstantDebugCommand.</returns>
        ''' <exception cref="Exception">If the command is not valid.</exception>
        Public Overrides Function GetCommandRecord() As BaseCommand
            ' An invalid record throws rather than returning Nothing, so callers must check
            ' IsValidCommand first or catch.
            If IsValidCommand() Then
                Dim pairs As New List(Of MatchPair)
                For Each pair As IMatchProvider In _MatchPairs
                    pairs.Add(pair.GetMatch())
                Next

                ' A new command is built on each call, so changes to the returned record never
                ' reach this view model.
                Dim answer As New InstantDebugCommand()

                answer.DeviceID = Me._DeviceIndex
                answer.Matches = pairs
                answer.SecondsToConverge = Me._SecondsToConverge
                answer.Text = Me.Text

                Return answer
            Else
                Throw New Exception("Command record is not valid.")
            End If
        End Function

#End Region

    End Class
End Namespace
