''' <summary>
''' Receives keyboard input and pasted text from console tabs, keyed by tab index.
''' </summary>
Public Interface IConsoleEventHandler

    ''' <summary>
    ''' Handles keys pressed in a tab
    ''' </summary>
    ''' <param name="pIndex">the index of the tab (basically, the console it corresponds to)</param>
    ''' <param name="sender">the rich text box that fired the event</param>
    ''' <param name="e">the args </param>
    ''' <remarks></remarks>
    Sub TextInReceived(ByVal pIndex As Integer, ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)

    ''' <summary>
    ''' pIndex selects the console tab as in TextInReceived; pText is the configuration to paste.
    ''' </summary>
    Sub PasteConfig(ByVal pIndex As Integer, ByVal pText As String)

End Interface
