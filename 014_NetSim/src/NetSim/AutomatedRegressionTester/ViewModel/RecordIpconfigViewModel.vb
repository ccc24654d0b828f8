Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports NetSim.AutomatedRegressionTester.Common

Namespace NetSim.AutomatedRegressionTester.ViewModel
    ''' <summary>
    ''' A view model for the Ipconfig command.
    ''' </summary>
    ''' <remarks>Modeled after 'PingViewModel.vb'.</remarks>
    Public Class RecordIpconfigViewModel
        Inherits RecordRepeatableCommandViewModel
        Implements ICommandRecorder

#Region "Member Variables"

        ''' <summary>
        ''' Ipconfig command used to generate command in view.
        ''' </summary>
        Private mCommand As IpconfigCommand
        ''' <summary>
        ''' The index of the device to which this command is given.
        ''' </summary>
        Private mDeviceIndex As String
        ''' <summary>
        ''' A collection of the match pairs containining the MatchViewModel and MatchTypeViewModel. 
        ''' </summary>
        Private mMatchPairs As ObservableCollection(Of IMatchProvider)
        ''' <summary>
        ''' The current match pair that is selected.
        ''' </summary>
        Private mSelectedMatch As IMatchProvider
        ''' <summary>
        ''' The string displayed to the user in the text box.
        ''' </summary>
        Private mText As String

#End Region

#Region "Properties"

        ''' <summary>
        ''' The index of the device to which this command is given.
        ''' </summary>
        Public ReadOnly Property DeviceIndex() As String
            Get
                Return mDeviceIndex
            End Get
        End Property

        ''' <summary>
        ''' The string displayed to the user in the texxt box.
        ''' </summary>
        Public Property Text() As String
            Get
                Return mText
            End Get
            Set(ByVal value As String)
                mText = value
                NotifyPropertyChanged("Text")
            End Set
        End Property

        Private mIsChecked As Boolean
        ''' <summary>
        ''' Checking the box switches Text to "ipconfig /all"; unchecking it switches back to
        ''' "ipconfig". Text can also be set directly, so the two can disagree.
        ''' </summary>
        Public Property IsChecked() As Boolean
            Get
                Return mIsChecked
            End Get
            Set(ByVal value As Boolean)
                mIsChecked = value

                ' Text is set before IsChecked is announced, so the "Text" change reaches the view
                ' first.
                If mIsChecked Then
                    Me.Text = "ipconfig /all"
                Else
                    Me.Text = "ipconfig"
                End If

                NotifyPropertyChanged("IsChecked")
            End Set
        End Property

        ''' <summary>
        ''' A collection of the match pairs containining the MatchViewModel and MatchTypeViewModel.
        ''' </summary>
        Public ReadOnly Property MatchPairs As ObservableCollection(Of IMatchProvider)
            Get
                Return mMatchPairs
            End Get
        End Property

        ''' <summary>
        ''' The current match pair that is selected.
        ''' </summary>
        Public Property SelectedMatch() As IMatchProvider
            Get
                Return mSelectedMatch
            End Get
            Set(ByVal value As IMatchProvider)
                mSelectedMatch = value
                NotifyPropertyChanged("SelectedMatch")
            End Set
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Creates a new instance of the ipcongif view model with the specified ipconfig command.
        ''' </summary>
        ''' <param name="pCommand">Command of ipconfig used.</param>
        Public Sub New(ByVal pCommand As IpconfigCommand)
            Me.mCommand = pCommand

            ' The fields are written directly, so no change is raised. A recorded command keeps its
            ' text, and the checkbox starts checked to match "ipconfig /all"; a new one starts as
            ' "ipconfig".
            Me.mText = If(String.IsNullOrEmpty(pCommand.Text), "ipconfig", pCommand.Text)
            Me.mIsChecked = (Me.mText = "ipconfig /all")

            ' The base constructor has already set "3" and "15"; these calls replace them with the
            ' command's values. The setters raise a change only when the text differs.
            Me.RetryAttempts = pCommand.Retries.ToString
            Me.SecondsToConverge = pCommand.SecondsToConverge.ToString

            ' The device index is kept as text and turned back into a number by CInt when the
            ' record is built.
            Me.mDeviceIndex = pCommand.DeviceID.ToString

            Me.mMatchPairs = New ObservableCollection(Of IMatchProvider)
            ' Each stored match is wrapped for editing; GetMatch turns it back into a MatchPair
            ' when the record is built.
            For Each match As MatchPair In pCommand.Matches
                Me.mMatchPairs.Add(New ShowMatchViewModel(match))
            Next
        End Sub

#End Region

#Region "Command Properties"

        Private mAddMatchCommand As ICommand
        ''' <summary>
        ''' Gets the command to add a match.
        ''' </summary>
        Public ReadOnly Property AddMatchCommand() As ICommand
            Get
                ' The command is created once, on first use, so every binding gets the same
                ' instance.
                If mAddMatchCommand Is Nothing Then
                    mAddMatchCommand = New CommandBase(AddressOf ExecuteAddMatchCommand)
                End If
                Return mAddMatchCommand
            End Get
        End Property

        ''' <summary>
        ''' Adds a new match.
        ''' </summary>
        ''' <param name="parameters">Incoming parameters.</param>
        Private Sub ExecuteAddMatchCommand(ByVal parameters As Object)
            ' A blank pair is added and selected at once, so the user can fill it in straight
            ' away.
            Dim newMatchPair As New MatchPair()
            Dim viewModel As New ShowMatchViewModel(newMatchPair)

            Me.MatchPairs.Add(viewModel)

            Me.SelectedMatch = viewModel
        End Sub

        Private mDeleteMatchCommand As ICommand
        ''' <summary>
        ''' Gets the command to delete the selected match.
        ''' </summary>
        Public ReadOnly Property DeleteMatchCommand() As ICommand
            Get
                If mDeleteMatchCommand Is Nothing Then
                    mDeleteMatchCommand = New CommandBase(AddressOf ExecuteDeleteMatchCommand, AddressOf CanExecuteDeleteMatchCommand)
                End If
                Return mDeleteMatchCommand
            End Get
        End Property

        ''' <summary>
        ''' Deletes the selected match.
        ''' </summary>
        ''' <param name="parameters">Incoming parameters.</param>
        Private Sub ExecuteDeleteMatchCommand(ByVal parameters As Object)
            ' Clearing the selection after removal disables delete until another match is chosen.
            Me.MatchPairs.Remove(Me.SelectedMatch)
            Me.SelectedMatch = Nothing
        End Sub

        ''' <summary>
        ''' Gets a value indicating whether the delete matchcommand can be executed.
        ''' </summary>
        ''' <param name="parameters">Incoming parameters.</param>
        ''' <returns>True if can execute; otherwise false.</returns>
        Private Function CanExecuteDeleteMatchCommand(ByVal parameters As Object) As Boolean
            ' Delete is only enabled while a match is selected.
            Return mSelectedMatch IsNot Nothing
        End Function

#End Region

#Region "Methods"

        ''' <summary>
        ''' Returns the command execution chain yielded from this view model.
        ''' </summary>
        ''' <exception cref="Exception">If the command is not valid.</exception>
        Public Function GetCommandRecord() As BaseCommand Implements ICommandRecorder.GetCommandRecord
            ' Only the time limit is checked. Retries come from the fixed list of "1" to "3", and
            ' the text is always one of the two ipconfig forms unless Text is set directly.
            If Me.IsValidCommand() Then
                Dim pairs As New List(Of MatchPair)
                For Each pair As IMatchProvider In Me.mMatchPairs
                    pairs.Add(pair.GetMatch())
                Next

                ' The matches are copied into a new list, so later edits here do not change the
                ' returned command.
                Dim command As New IpconfigCommand(CInt(mDeviceIndex), mText, pairs)

                command.SecondsToConverge = CInt(Me.SecondsToConverge)
                command.Retries = CInt(Me.RetryAttempts)

                Return command
            Else
                Throw New Exception("Command record is not valid.")
            End If
        End Function

        ''' <summary>
        ''' Returns whether or not the Command Record of this viewmodel represents a valid command.
        ''' </summary>
        ''' <returns>True if the command data is valid; false otherwise.</returns>
        Public Function IsValidCommand() As Boolean Implements ICommandRecorder.IsValidCommand
            ' An empty list of matches is allowed.
            Return Me.IsSecondsToConvergeValid()
        End Function

#End Region

    End Class
End Namespace
