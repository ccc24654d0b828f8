''' <summary>
''' A parent format model to represent the categories of result items.
''' </summary>
''' <remarks>It is used to pass the result items to the split pane view 
''' for the UI.</remarks>
Public Class ParentItemFormat
    ''' <summary>
    ''' The lowercase name is what the XAML binds with Path=text. The subclass type alone
    ''' selects the DataTemplate and so the highlight; BlankItem leaves text unset.
    ''' </summary>
    Public Property text() As String

End Class

''' <summary>
''' Represents the correct items in the result file
''' </summary>
''' <remarks>Inherits from ParentItemFormat</remarks>
Public Class CorrectItem
    Inherits ParentItemFormat
End Class

''' <summary>
''' Represnets missing item in result file
''' </summary>
''' <remarks>Inherits from ParentItemFormat</remarks>
Public Class MissingItem
    Inherits ParentItemFormat
End Class

''' <summary>
''' Represets extra item in result file
''' </summary>
''' <remarks>Inherits from ParentItemFormat</remarks>
Public Class ExtraItem
    Inherits ParentItemFormat
End Class

''' <summary>
''' Represents blank item in result file
''' </summary>
''' <remarks>Inherits from ParentItemFormat</remarks>
Public Class BlankItem
    Inherits ParentItemFormat
End Class
