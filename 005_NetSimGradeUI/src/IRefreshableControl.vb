''' <summary>
''' Represents a WPF UserControl that can have its display updated through use of the
''' Refresh method
''' </summary>
Public Interface IRefreshableControl
    ''' <summary>
    ''' Causes the Control to redisplay itself given the supplied display-specific settings from the user
    ''' </summary>
    ''' <param name="displaySettings">The settings related to how the information in the Control should be displayed</param>
    Sub Refresh(displaySettings As NetSim.Grade.UI.DisplayParameters)
End Interface
