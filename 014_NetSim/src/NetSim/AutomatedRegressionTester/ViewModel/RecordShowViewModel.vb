Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports NetSim.AutomatedRegressionTester.Common

Namespace NetSim.AutomatedRegressionTester.ViewModel
    ''' <summary>
    ''' A view model for the 'Show' command: the show text, its matches, retries and time limit.
    ''' </summary>
    ''' <remarks>Modeled after 'RecordIpconfigViewModel.vb'.</remarks>
    Public Class RecordShowViewModel
        Inherits RecordRepeatableCommandViewModel
        Implements ICommandRecorder

#Region "Member Variables"

        Private mCommand As ShowCommand
        Private mDeviceIndex As String
        Private mMatchPairs As ObservableCollection(Of IMatchProvider)
        Private mSelectedMatch As IMatchProvider
        ''' <summary>
        ''' What follows "show", e.g. "ip route".
        ''' </summary>
        Private mText As String

#End Region

#Region "Properties"

        Public ReadOnly Property DeviceIndex() As String
            Get
                Return mDeviceIndex
            End Get
        End Property

        Public Property Text() As String
            Get
                Return mText
            End Get
            Set(ByVal value As String)
                mText = value
                NotifyPropertyChanged("Text")
            End Set
        End Property

        Public ReadOnly Property MatchPairs As ObservableCollection(Of IMatchProvider)
            Get
                Return mMatchPairs
            End Get
        End Property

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

        Public Sub New(ByVal pCommand As ShowCommand)
            Me.mCommand = pCommand
            Me.mText = pCommand.Text
            Me.RetryAttempts = pCommand.Retries.ToString
            Me.SecondsToConverge = pCommand.SecondsToConverge.ToString
            Me.mDeviceIndex = pCommand.DeviceID.ToString

            Me.mMatchPairs = New ObservableCollection(Of IMatchProvider)
            For Each match As MatchPair In pCommand.Matches
                Me.mMatchPairs.Add(New ShowMatchViewModel(match))
            Next
        End Sub

#End Region

#Region "Command Properties"

        Private mAddMatchCommand As ICommand
        Public ReadOnly Property AddMatchCommand() As ICommand
            Get
                If mAddMatchCommand Is Nothing Then
                    mAddMatchCommand = New CommandBase(AddressOf ExecuteAddMatchCommand)
                End If
                Return mAddMatchCommand
            End Get
        End Property

        Private Sub ExecuteAddMatchCommand(ByVal parameters As Object)
            Dim viewModel As New ShowMatchViewModel(New MatchPair())
            Me.MatchPairs.Add(viewModel)
            Me.SelectedMatch = viewModel
        End Sub

        Private mDeleteMatchCommand As ICommand
        Public ReadOnly Property DeleteMatchCommand() As ICommand
            Get
                If mDeleteMatchCommand Is Nothing Then
                    mDeleteMatchCommand = New CommandBase(AddressOf ExecuteDeleteMatchCommand, AddressOf CanExecuteDeleteMatchCommand)
                End If
                Return mDeleteMatchCommand
            End Get
        End Property

        Private Sub ExecuteDeleteMatchCommand(ByVal parameters As Object)
            Me.MatchPairs.Remove(Me.SelectedMatch)
            Me.SelectedMatch = Nothing
        End Sub

        Private Function CanExecuteDeleteMatchCommand(ByVal parameters As Object) As Boolean
            Return mSelectedMatch IsNot Nothing
        End Function

#End Region

#Region "Methods"

        Public Function GetCommandRecord() As BaseCommand Implements ICommandRecorder.GetCommandRecord
            If Me.IsValidCommand() Then
                Dim pairs As New List(Of MatchPair)
                For Each pair As IMatchProvider In Me.mMatchPairs
                    pairs.Add(pair.GetMatch())
                Next

                Dim command As New ShowCommand(CInt(mDeviceIndex), mText, pairs)
                command.SecondsToConverge = CInt(Me.SecondsToConverge)
                command.Retries = CInt(Me.RetryAttempts)

                Return command
            Else
                Throw New Exception("Command record is not valid.")
            End If
        End Function

        ''' <summary>
        ''' The show text must not be empty; an empty list of matches is allowed.
        ''' </summary>
        Public Function IsValidCommand() As Boolean Implements ICommandRecorder.IsValidCommand
            Return Me.IsSecondsToConvergeValid() AndAlso Not String.IsNullOrEmpty(mText)
        End Function

#End Region

    End Class
End Namespace
