' Wraps an ICommandRecorder so a dialog can let the user edit one Plan command and then hand back
' the resulting BaseCommand. The recorder given to the constructor does the validation and builds
' the record, and this class forwards IsValidCommand and GetCommandRecord to it. AddCommand can
' run only while the recorder reports valid input. Running it just closes the workspace through
' CloseCommand, so the record is read separately through GetCommandRecord.
Imports QuabeRia.AutomatedRegressionTester.Common
Imports System.Windows.Input

Namespace QuabeRia.AutomatedRegressionTester.ViewModel

    ''' <summary>
    ''' ViewModel of the dialog for recording a Plan command.
    ''' </summary>
    Public Class RecordCommandViewModel

        Inherits WorkspaceViewModel

        ' -----------------------------------------------------------------
        ' Private Members
        ' -----------------------------------------------------------------
#Region "Private members"

        ''' <summary>
        ''' Set once in the constructor and never Nothing afterwards, so every validity check and
        ''' record request can call it directly.
        ''' </summary>
        Private mCommandRecorder As ICommandRecorder
        ''' <summary>
        ''' Created on the first read of AddCommand and returned on later reads, so bindings always
        ''' see the same instance.
        ''' </summary>
        Private mAddCommand As ICommand

#End Region

        ' -----------------------------------------------------------------
        ' Public Properties
        ' -----------------------------------------------------------------
#Region "Public Properties"

        Public ReadOnly Property Recorder() As ICommandRecorder
            Get
                Return mCommandRecorder
            End Get
        End Property
#End Region

        ' -----------------------------------------------------------------
        ' Construction
        ' -----------------------------------------------------------------
#Region "Construction"

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Public Sub New(ByVal commandRecorder As ICommandRecorder)
            ' Rejecting Nothing here lets CanExecuteAddCommand, GetCommandRecord and
            ' IsValidCommand use the recorder without their own null checks.
            If commandRecorder Is Nothing Then
                Throw New ArgumentNullException("commandRecorder")
            End If
            ' Recorder assigned by parent of this view model.
            mCommandRecorder = commandRecorder

            DisplayName = "Record Command"

        End Sub
#End Region

        ' -----------------------------------------------------------------
        ' Public Members
        ' -----------------------------------------------------------------
#Region "Public Members"

        Public ReadOnly Property AddCommand() As ICommand
            Get
                If mAddCommand Is Nothing Then
                    ' The CanExecute delegate asks the recorder, so anything bound to this command
                    ' stays disabled while the recorder's input is invalid.
                    mAddCommand = New CommandBase(AddressOf ExecuteAddCommand, AddressOf CanExecuteAddCommand)
                End If
                Return mAddCommand
            End Get
        End Property

        ''' <summary>
        ''' Builds no record itself; it only closes the workspace.
        ''' </summary>
        Private Sub ExecuteAddCommand(ByVal parameters As Object)
            ' Close the window if the user selects accept on the add command view
            CloseCommand.Execute(Nothing)
        End Sub

        Private Function CanExecuteAddCommand(ByVal parameters As Object) As Boolean
            Return mCommandRecorder.IsValidCommand
        End Function

        ''' <summary>
        ''' Gets the command record from its inner ViewModel.
        ''' </summary>
        Public Function GetCommandRecord() As BaseCommand
            ' Forwarded unchanged; both recorders in this document throw when their input is
            ' invalid, so check IsValidCommand first.
            Return mCommandRecorder.GetCommandRecord
        End Function

        Public Function IsValidCommand() As Boolean
            Return mCommandRecorder.IsValidCommand
        End Function

#End Region

    End Class

End Namespace
