#Region "Search Command information"
''' <summary>
''' Represents a collection of command captions, and a collection of arrays of commands.
''' This is only used as a convenience method to store text in collections so they are easier to iterate over
''' </summary>
''' <remarks></remarks>
Friend Structure CommandList
    ''' <summary>
    ''' A collection of strings representing captions
    ''' </summary>
    ''' <remarks></remarks>
    Public Captions As ArrayList
    ''' <summary>
    ''' A collection of arrays, where each array is a collection of command caption strings
    ''' The Nth array here (of command captions) is commands to be run when the user selects the Nth caption
    ''' </summary>
    ''' <remarks></remarks>
    Public Commands As ArrayList
End Structure

''' <summary>
''' contains information about a specific searched for file, and what commands should be appended to its context menu
''' </summary>
''' <remarks></remarks>
Friend Structure SearchFileType
    ''' <summary>
    ''' A collection of commands that should appear on this files context menu
    ''' </summary>
    ''' <remarks></remarks>
    Public Commands As CommandList
    ''' <summary>
    ''' File extension this information applies to
    ''' </summary>
    ''' <remarks></remarks>
    Public Extension As String
    ''' <summary>
    ''' Nice name of file extension this information applies to (the proper name that normally appears in the "Opens with" section of win 7 conext menus
    ''' </summary>
    ''' <remarks></remarks>
    Public ProperName As String
    ''' <summary>
    ''' Fully qualified name of the file type this entry applies to.
    ''' </summary>
    ''' <remarks></remarks>
    Public FullName As String
    ''' <summary>
    ''' defines the content type of this file. Wpf treeview can use this string to determine how to render its icon
    ''' </summary>
    ''' <remarks></remarks>
    Public ContentType As String
    ''' <summary>
    ''' The icon for files of this type
    ''' </summary>
    ''' <remarks></remarks>
    Public IconPath As String
    ''' <summary>
    ''' The index of the icon in the file specified by the IconPath
    ''' </summary>
    ''' <remarks></remarks>
    Public IconIndex As Short
End Structure
#End Region
