Namespace NetworkDesigner.CommandPattern

    ''' <summary>
    ''' Calling execute with no argument performs the action; passing True asks for it to be
    ''' reverted.
    ''' </summary>
    Public Interface Command
        'Implements the execution of an action
        Sub execute(Optional _Revert As Boolean = False)
    End Interface

End Namespace
