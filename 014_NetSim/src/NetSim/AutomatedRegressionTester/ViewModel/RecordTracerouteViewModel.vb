Namespace NetSim.AutomatedRegressionTester.ViewModel
    ''' <summary>
    ''' A view model for the 'Traceroute' command: a destination and the hops expected on the way,
    ''' typed as one comma-separated line, e.g. "10.0.0.1, 10.0.1.1".
    ''' </summary>
    Public Class RecordTracerouteViewModel
        Inherits ViewModelBase
        Implements ICommandRecorder

#Region "Member Variables"

        Protected mCommand As TracerouteCommand
        Protected mDeviceIndex As String
        Private mDestination As String
        Private mHops As String

#End Region

#Region "Properties"

        Public ReadOnly Property DeviceIndex() As String
            Get
                Return mDeviceIndex
            End Get
        End Property

        Public Property Destination() As String
            Get
                Return mDestination
            End Get
            Set(ByVal value As String)
                mDestination = value
                NotifyPropertyChanged("Destination")
            End Set
        End Property

        Public Property Hops() As String
            Get
                Return mHops
            End Get
            Set(ByVal value As String)
                mHops = value
                NotifyPropertyChanged("Hops")
            End Set
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' A new command from the script window has no hop list (Nothing).
        ''' </summary>
        Public Sub New(ByVal pCommand As TracerouteCommand)
            Me.mCommand = pCommand
            Me.mDeviceIndex = pCommand.DeviceID.ToString
            Me.mDestination = pCommand.Destination
            If pCommand.Hops IsNot Nothing Then
                Me.mHops = String.Join(", ", pCommand.Hops)
            End If
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' The hops as a list, empty entries dropped and each entry trimmed.
        ''' </summary>
        Protected Function GetHopList() As List(Of String)
            Return (From hop In mHops.Split(","c) Where hop.Trim().Length > 0 Select hop.Trim()).ToList()
        End Function

        ''' <summary>
        ''' Retries and time to converge are not edited here; the command keeps its own.
        ''' </summary>
        Public Overridable Function GetCommandRecord() As BaseCommand Implements ICommandRecorder.GetCommandRecord
            If Me.IsValidCommand() Then
                Dim command As New TracerouteCommand(CInt(mDeviceIndex), mDestination, GetHopList())
                command.MaxRetries = mCommand.MaxRetries
                command.SecondsToConverge = mCommand.SecondsToConverge
                Return command
            Else
                Throw New Exception("Command record is not valid.")
            End If
        End Function

        ''' <summary>
        ''' A traceroute without hops can never pass, so at least one hop is required.
        ''' </summary>
        Public Function IsValidCommand() As Boolean Implements ICommandRecorder.IsValidCommand
            Return Not String.IsNullOrEmpty(mDestination) AndAlso Not String.IsNullOrEmpty(mHops) AndAlso GetHopList().Count > 0
        End Function

#End Region

    End Class
End Namespace
