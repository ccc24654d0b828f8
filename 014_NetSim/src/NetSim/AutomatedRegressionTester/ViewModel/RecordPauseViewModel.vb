Namespace NetSim.AutomatedRegressionTester.ViewModel
    ''' <summary>
    ''' A view model for the 'Pause' command. Its text can only be changed to whole-number text.
    ''' </summary>
    Public Class RecordPauseViewModel
        Inherits ViewModelBase
        Implements ICommandRecorder

#Region "Member Variables"

        ''' <summary>
        ''' Pause command used to generate command in view.
        ''' </summary>
        Private mCommand As PauseCommand
        ''' <summary>
        ''' Index of the device to which the pause command is given.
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
                ' Whole numbers such as "30" or "-5" are accepted. Text such as "12a" or "1.5" is
                ' rejected and the old value is kept.
                If System.Text.RegularExpressions.Regex.IsMatch(value, "^-?\d+$") Then
                    mText = value
                Else
                    mText = mText
                End If
                ' The change is raised even when input is rejected, so the bound box reads the
                ' kept value back and drops the typed text.
                NotifyPropertyChanged("Text")
            End Set
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Creates a new instance of the pause view model with the specified pause command.
        ''' </summary>
        ''' <param name="pCommand">Command of pause used.</param>
        Public Sub New(ByVal pCommand As PauseCommand)
            Me.mCommand = pCommand

            Me.mDeviceIndex = pCommand.DeviceID.ToString
            ' This writes the field directly and skips the number check, so the command's own text
            ' is used as it is.
            Me.mText = pCommand.Text
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Returns the command execution chain yielded from this view model.
        ''' </summary>
        ''' <returns>The filled Pause command.</returns>
        ''' <exception cref="Exception">If the command is not valid.</exception>
        Public Function GetCommandRecord() As BaseCommand Implements ICommandRecorder.GetCommandRecord
            If Me.IsValidCommand() Then
                ' The text is passed on as a string. Only the device index is converted.
                Return New PauseCommand(CInt(Me.mDeviceIndex), Me.mText)
            Else
                Throw New Exception("Command record is not valid.")
            End If
        End Function

        ''' <summary>
        ''' Returns whether or not the Command Record of this viewmodel represents a valid command.
        ''' </summary>
        ''' <returns>True if the command data is valid; false otherwise.</returns>
        Public Function IsValidCommand() As Boolean Implements ICommandRecorder.IsValidCommand
            ' Only emptiness is checked here. Whether the text is a number is left to the Text
            ' setter.
            Return Not String.IsNullOrEmpty(Me.mText)
        End Function

#End Region

    End Class
End Namespace
