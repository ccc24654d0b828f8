' Picks a recorder view model for a test command by checking its runtime type in a fixed order,
' and wraps the command in the matching recorder returned as ICommandRecorder.
Imports NetSim.AutomatedRegressionTester.ViewModel

Namespace NetSim.AutomatedRegressionTester
''' <summary>
''' Gets the right recorder for a test command.
''' </summary>
Public Class CommandRecorderFactory
    ''' <summary>Gets the command recorder.</summary>
    ''' <param name="pCommand">The p command.</param>
    ''' <returns>The recorder for the command.</returns>
    Public Shared Function GetCommandRecorder(pCommand As BaseCommand) As ICommandRecorder

        ' Branches are tested top to bottom and the first match returns, so a subclass needs its
        ' check placed before any branch for a base class it derives from.
        If TypeOf pCommand Is PingCommand Then
            Return New RecordPingViewModel(CType(pCommand, PingCommand))
        ElseIf TypeOf pCommand Is ShowCommand Then
            Return New RecordShowViewModel(CType(pCommand, ShowCommand))
        ElseIf TypeOf pCommand Is TracerouteCommand AndAlso TypeOf pCommand IsNot TracertCommand Then
            ' TracertCommand inherits TracerouteCommand, so the exclusion in the condition keeps
            ' tracert commands out of this branch and sends them on to the final one.
            Return New RecordTracerouteViewModel(CType(pCommand, TracerouteCommand))
        ElseIf TypeOf pCommand Is SimpleCommand Then
            Return New RecordSimpleViewModel(CType(pCommand, SimpleCommand))
        ElseIf TypeOf pCommand Is PauseCommand Then
            Return New RecordPauseViewModel(CType(pCommand, PauseCommand))
        ElseIf TypeOf pCommand Is IpconfigCommand Then
            Return New RecordIpconfigViewModel(CType(pCommand, IpconfigCommand))
        ElseIf TypeOf pCommand Is CtrlShift6XCommand Then
            Return New RecordCtrlShift6XViewModel(CType(pCommand, CtrlShift6XCommand))
        ElseIf TypeOf pCommand Is NoteCommand Then
            Return New RecordNoteViewModel(CType(pCommand, NoteCommand))

        ElseIf TypeOf pCommand Is InstantDebugCommand Then
            Return New RecordInstantDebugCommandViewModel(CType(pCommand, InstantDebugCommand))

        ElseIf TypeOf pCommand Is DelayedDebugCommand Then
            Return New RecordDelayedDebugCommandViewModel(CType(pCommand, DelayedDebugCommand))

        Else
            ' Only TracertCommand is meant to arrive here; any other unmatched type makes this
            ' CType throw InvalidCastException, while Nothing converts to Nothing.
            Return New RecordTracertViewModel(CType(pCommand, TracertCommand))
        End If

    End Function
End Class
End Namespace
