Namespace NetSim.AutomatedRegressionTester.ViewModel
    ''' <summary>
    ''' A view model for the 'Note' command. A note is valid only when its text is not empty.
    ''' </summary>
    Public Class RecordNoteViewModel
        Inherits ViewModelBase
        Implements ICommandRecorder

#Region "Member Variables"

        ''' <summary>
        ''' Note command used to generate command in view.
        ''' </summary>
        Private mCommand As NoteCommand
        ''' <summary>
        ''' Index of the device to which the note command is given.
        ''' </summary>
        Private mDeviceIndex As String
        ''' <summary>
        ''' Text displayed in the text box.
        ''' </summary>
        Private mText As String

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
        ''' Test displayed in the text box.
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

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Creates a new instance of the note view model with the specified note command.
        ''' </summary>
        ''' <param name="pCommand">Command of note used.</param>
        Public Sub New(ByVal pCommand As NoteCommand)
            ' The command is kept, but GetCommandRecord builds a new NoteCommand from the fields
            ' below.
            Me.mCommand = pCommand

            Me.mDeviceIndex = pCommand.DeviceID.ToString
            ' The text is copied as it is, so a command with empty text starts out invalid.
            Me.mText = pCommand.Text
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Returns the command execution chain yielded from this view model.
        ''' </summary>
        ''' <returns>The filled Note command.</returns>
        ''' <exception cref="Exception">If the command is not valid.</exception>
        Public Function GetCommandRecord() As BaseCommand Implements ICommandRecorder.GetCommandRecord
            ' An invalid record throws rather than returning Nothing.
            If Me.IsValidCommand() Then
                ' DeviceIndex came from DeviceID.ToString, so CInt turns it back into the same
                ' number.
                Return New NoteCommand(CInt(Me.mDeviceIndex), Me.mText)
            Else
                Throw New Exception("Command record is not valid.")
            End If
        End Function

        ''' <summary>
        ''' Returns whether or not the Command Record of this viewmodel represents a valid command.
        ''' </summary>
        ''' <returns>True if the command data is valid; false otherwise.</returns>
        Public Function IsValidCommand() As Boolean Implements ICommandRecorder.IsValidCommand
            ' Both Nothing and "" count as invalid. Text made only of spaces is accepted.
            Return Not String.IsNullOrEmpty(Me.mText)
        End Function

#End Region

    End Class
End Namespace
