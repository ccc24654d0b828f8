' Lets the user edit the text of a CtrlShift6XCommand for its device, then builds a fresh command
' from the edited values. The constructor keeps the device ID as a string and seeds Text with a
' fixed default, so the recorder is valid from the start. Changes to Text raise PropertyChanged
' for binding. GetCommandRecord creates a new command from the device index and text, and it
' throws when the text is empty.
Imports QuabeRia.AutomatedRegressionTester.Common

Namespace QuabeRia.AutomatedRegressionTester.ViewModel

    ''' <summary>
    ''' A ViewModel for a CtrlShift6XCommand.
    ''' </summary>
    Public Class RecordCtrlShift6XViewModel

        Inherits ViewModelBase

        Implements ICommandRecorder

        ' -----------------------------------------------------------------
        ' Private Members
        ' -----------------------------------------------------------------
#Region "Private Members"

        Private mCommand As CtrlShift6XCommand
        ''' <summary>
        ''' Holds the command's DeviceID as text; for example, 3 is held as "3" and turned back into
        ''' 3 by CInt when the record is built. It has no setter, so it keeps the constructor's
        ''' value.
        ''' </summary>
        Private mDeviceIndex As String
        Private mText As String

#End Region

        ' -----------------------------------------------------------------
        ' Public Properties
        ' -----------------------------------------------------------------
#Region "Public Properties"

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

#End Region

        ' ------------------------------------------------------------------
        ' Construction/Initialization
        ' ------------------------------------------------------------------
#Region "Construction"

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Public Sub New(ByVal pCommand As CtrlShift6XCommand)
            mCommand = pCommand
            mDeviceIndex = pCommand.DeviceID.ToString()
            ' The incoming command's own text is not read, so editing starts from this default,
            ' and IsValidCommand is true at once.
            mText = "Ctrl+Shift+6 X"
        End Sub

#End Region

        ' -----------------------------------------------------------------
        ' Public Members
        ' -----------------------------------------------------------------
#Region "Public Members"

        Public Function GetCommandRecord() As BaseCommand Implements ICommandRecorder.GetCommandRecord
            If IsValidCommand() Then
                ' Creates a new command instead of updating mCommand, so the command passed to the
                ' constructor is not changed here.
                Return New CtrlShift6XCommand(CInt(mDeviceIndex), mText)
            Else
                Throw New Exception("Command record is not valid.")
            End If
        End Function

        Public Function IsValidCommand() As Boolean Implements ICommandRecorder.IsValidCommand
            ' Only Nothing or "" fails; a text made only of spaces still counts as valid.
            If String.IsNullOrEmpty(mText) Then
                Return False
            End If
            Return True
        End Function

#End Region

    End Class

End Namespace
