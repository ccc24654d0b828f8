Namespace NetSim.AutomatedRegressionTester.ViewModel
    ''' <summary>
    ''' A view model for a simple command, a line sent to the device as it is. It is valid only
    ''' when its text is not empty.
    ''' </summary>
    Public Class RecordSimpleViewModel
        Inherits ViewModelBase
        Implements ICommandRecorder

#Region "Member Variables"

        Private mCommand As SimpleCommand
        Private mDeviceIndex As String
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

#End Region

#Region "Constructors"

        Public Sub New(ByVal pCommand As SimpleCommand)
            Me.mCommand = pCommand
            Me.mDeviceIndex = pCommand.DeviceID.ToString
            Me.mText = pCommand.Text
        End Sub

#End Region

#Region "Methods"

        Public Function GetCommandRecord() As BaseCommand Implements ICommandRecorder.GetCommandRecord
            If Me.IsValidCommand() Then
                Return New SimpleCommand(CInt(Me.mDeviceIndex), Me.mText)
            Else
                Throw New Exception("Command record is not valid.")
            End If
        End Function

        Public Function IsValidCommand() As Boolean Implements ICommandRecorder.IsValidCommand
            Return Not String.IsNullOrEmpty(Me.mText)
        End Function

#End Region

    End Class
End Namespace
