Imports System.Windows.Media
Imports NetSim.Grade.Result

''' <summary>
''' Displaying parameters settings
''' </summary>
Public Class DisplayParameters

#Region "Constructors"
    ''' <summary>
    ''' Constructs a new instance of the DisplayParameters class for use in 
    ''' displaying results
    ''' </summary>
    Sub New()
        ' Defaults highlight both kinds of difference and show both, so a viewer built without
        ' explicit settings marks every difference.
        Me.HighlightExtra = True
        Me.HighlightMissing = True
        ' Light tones keep the black text readable; the unified viewer keeps only the RGB part
        ' of these colors, so any alpha set here is dropped there.
        Me.HighlightExtraColor = Colors.LightBlue
        Me.HighlightMissingColor = Colors.LightPink
        Me.DisplayMode = DisplayParameters.DisplayModeEnum.MissingAndExtra
    End Sub
#End Region

#Region "DisplaySetting"
    ''' <summary>
    ''' Gets/sets the color used to highlight extra results
    ''' </summary>
    ''' <remarks>Represents color used to highlight extra results</remarks>
    Public Property HighlightExtraColor As Color

    ''' <summary>
    ''' Gets/sets the color used to highlight missing results
    ''' </summary>
    ''' <remarks>Represets Color used to highlight missing results</remarks>
    Public Property HighlightMissingColor As Color

    ''' <summary>
    ''' Gets/sets whether extra results should be highlighted or not
    ''' </summary>
    ''' <remarks>represents whether extra results should be highligted or not</remarks>
    Public Property HighlightExtra As Boolean

    ''' <summary>
    ''' Gets/sets whether missing results should be highlighted or not
    ''' </summary>
    ''' <remarks>Represents whether missing results should be highligted or not</remarks>
    Public Property HighlightMissing As Boolean

    ''' <summary>
    ''' Gets/sets the mode to display the results
    ''' </summary>
    ''' <remarks>Represents display missing or extra results or both</remarks>
    Public Property DisplayMode As DisplayParameters.DisplayModeEnum
#End Region

    ''' <summary>
    ''' Enumeration to specify the results that should be shown
    ''' </summary>
    Public Enum DisplayModeEnum
        ''' <summary>
        ''' The unified viewer writes only missing lines for OnlyMissing, only extra lines for
        ''' OnlyExtra and every line for MissingAndExtra.
        ''' </summary>
        OnlyMissing = 0
        OnlyExtra = 1
        MissingAndExtra = 2
    End Enum
End Class
