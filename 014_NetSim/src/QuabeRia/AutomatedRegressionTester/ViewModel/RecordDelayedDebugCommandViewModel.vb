' Edits a DelayedDebugCommand, covering the device, a list of match pairs and the number of
' seconds to wait, then builds a new command from those values. The constructor wraps each
' MatchPair of the incoming command in a ShowMatchViewModel and stores these in an observable
' collection. The add and delete commands change that collection, with SelectedMatch marking the
' entry to remove. GetCommandRecord collects each entry's pair through GetMatch and accepts the
' record only when SecondsToConverge lies between 1 and 120. The protected fields, the protected
' range check and the Overridable GetCommandRecord let a derived recorder reuse this state.
Imports QuabeRia.AutomatedRegressionTester.Common
Imports System.Collections.ObjectModel
Imports System.Windows.Input

Namespace QuabeRia.AutomatedRegressionTester.ViewModel

    ''' <summary>
    ''' A ViewModel for SendDebugCommand that delayts returning output of a specific command .
    ''' </summary>
    Public Class RecordDelayedDebugCommandViewModel

        Inherits ViewModelBase

        Implements ICommandRecorder

        ' -----------------------------------------------------------------
        ' Protected Members
        ' -----------------------------------------------------------------
#Region "Protected Members"

        ''' <summary>
        ''' Kept from the constructor; GetCommandRecord builds a new DelayedDebugCommand rather than
        ''' changing this one.
        ''' </summary>
        Private _Command As DelayedDebugCommand
        Protected _DeviceIndex As Integer
        ''' <summary>
        ''' Holds IMatchProvider views rather than MatchPair values, so edits made through each view
        ''' are read back with GetMatch when the record is built. Being observable, bound lists
        ''' follow each Add and Remove.
        ''' </summary>
        Protected _MatchPairs As ObservableCollection(Of IMatchProvider)
        Protected _SelectedMatch As IMatchProvider
        Protected _SecondsToConverge As Integer
        Private _AddMatchCommand As ICommand
        Private _DeleteMatchCommand As ICommand

#End Region

        ' -----------------------------------------------------------------
        ' Public Properties
        ' -----------------------------------------------------------------
#Region "Public Properties"

        Public ReadOnly Property DeviceIndex() As Integer
            Get
                Return _DeviceIndex
            End Get
        End Property

        Public ReadOnly Property MatchPairs() As ObservableCollection(Of IMatchProvider)
            Get
                Return _MatchPairs
            End Get
        End Property

        ''' <summary>
        ''' Marks the entry that DeleteMatchCommand removes and whose presence enables it.
        ''' </summary>
        Public Property SelectedMatch() As IMatchProvider
            Get
                Return _SelectedMatch
            End Get
            Set(ByVal value As IMatchProvider)
                _SelectedMatch = value
                NotifyPropertyChanged("SelectedMatch")
            End Set
        End Property

        Public Property SecondsToConverge() As Integer
            Get
                Return _SecondsToConverge
            End Get
            Set(ByVal value As Integer)
                _SecondsToConverge = value
                NotifyPropertyChanged("SecondsToConverge")
            End Set
        End Property

#End Region

        ' -----------------------------------------------------------------
        ' Construction
        ' -----------------------------------------------------------------
#Region "Construction"

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Public Sub New(ByVal pCommand As DelayedDebugCommand)
            _Command = pCommand
            ' Values are copied out, so edits change only this view model until GetCommandRecord
            ' builds a new command.
            _SecondsToConverge = pCommand.SecondsToConverge
            _DeviceIndex = pCommand.DeviceID

            _MatchPairs = New ObservableCollection(Of IMatchProvider)
            ' Wraps each existing pair, so the list starts with the command's matches in their
            ' original order.
            For Each pair As MatchPair In pCommand.Matches
                _MatchPairs.Add(New ShowMatchViewModel(pair))
            Next
        End Sub

#End Region

        ' -----------------------------------------------------------------
        ' Public Methods
        ' -----------------------------------------------------------------
#Region "Public Methods"

        Public ReadOnly Property AddMatchCommand() As ICommand
            Get
                If _AddMatchCommand Is Nothing Then
                    _AddMatchCommand = New CommandBase(AddressOf ExecuteAddMatchCommand)
                End If
                Return _AddMatchCommand
            End Get
        End Property

        Private Sub ExecuteAddMatchCommand(ByVal parameters As Object)
            ' A new empty pair is appended and selected at once, so it is ready to edit and can be
            ' deleted straight away.
            Dim pair As New MatchPair
            Dim addMatchView As New ShowMatchViewModel(pair)
            MatchPairs.Add(addMatchView)
            SelectedMatch = addMatchView
        End Sub

        Public ReadOnly Property DeleteMatchCommand() As ICommand
            Get
                If _DeleteMatchCommand Is Nothing Then
                    _DeleteMatchCommand = New CommandBase(AddressOf ExecuteDeleteMatchCommand, AddressOf CanExecuteDeleteMatchCommand)
                End If
                Return _DeleteMatchCommand
            End Get
        End Property

        Private Sub ExecuteDeleteMatchCommand(ByVal parameters As Object)
            ' Removes the selected entry, then clears the selection, so delete is disabled again
            ' until another entry is chosen.
            MatchPairs.Remove(SelectedMatch)
            SelectedMatch = Nothing
        End Sub

        ''' <summary>
        ''' Deletion is possible only while an entry is selected.
        ''' </summary>
        Private Function CanExecuteDeleteMatchCommand(ByVal parameters As Object) As Boolean
            If _SelectedMatch Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Function

        Protected Function IsSecondsToConvergeValid() As Boolean
            ' The range test decides the result: 1 through 120 pass, while 0, negative values and
            ' 121 or more fail.
            If IsNumeric(_SecondsToConverge) AndAlso _SecondsToConverge > 0 AndAlso _SecondsToConverge < 121 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Reads each view's current pair in collection order, so Matches follows the displayed
        ''' order. An empty list is accepted, because only the seconds are checked.
        ''' </summary>
        Public Overridable Function GetCommandRecord() As BaseCommand Implements ICommandRecorder.GetCommandRecord
            If IsValidCommand() Then
                Dim listOfMatchPairs = New List(Of MatchPair)

                For Each matchPairView As IMatchProvider In _MatchPairs
                    listOfMatchPairs.Add(matchPairView.GetMatch)
                Next

                Dim mCommand As New DelayedDebugCommand
                mCommand.DeviceID = _DeviceIndex
                mCommand.Matches = listOfMatchPairs
                mCommand.SecondsToConverge = _SecondsToConverge
                Return mCommand
            Else
                ' Reached when the seconds fall outside 1 to 120; callers should check
                ' IsValidCommand before asking for the record.
                Throw New Exception("Command record is not valid.")
            End If
        End Function

        Public Function IsValidCommand() As Boolean Implements ICommandRecorder.IsValidCommand
            ' Only the seconds value decides validity; the device and the match pairs are not
            ' checked.
            Return IsSecondsToConvergeValid()
        End Function

#End Region

    End Class

End Namespace
